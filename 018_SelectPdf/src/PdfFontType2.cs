/// <summary>
/// Lists PDF font subtypes, with Unknown as the default zero value.
/// </summary>
internal enum PdfFontType2
{
	Unknown,
	Type0,
	Type1,
	MMType1,
	TrueType,
	Type3
}
