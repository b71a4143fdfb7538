/*
 * Translates each PdfFontType into the StandardFontFace member of the same name, one to one, with
 * Helvetica as the result for any value not listed.
 */
using SelectPdf;

internal sealed class FontMapper
{
    #region Public Static Methods

    /// <summary>
    /// The two enums are separate types linked only by this switch, so a new PdfFontType member
    /// needs its own case here or it maps to Helvetica. An out-of-range cast value also reaches the
    /// fallback.
    /// </summary>
    public static StandardFontFace ToStandardFont(PdfFontType pdfFontType)
    {
        switch (pdfFontType)
        {
            case PdfFontType.Courier:
                return StandardFontFace.Courier;
            case PdfFontType.CourierBold:
                return StandardFontFace.CourierBold;
            case PdfFontType.CourierBoldOblique:
                return StandardFontFace.CourierBoldOblique;
            case PdfFontType.CourierOblique:
                return StandardFontFace.CourierOblique;
            case PdfFontType.Helvetica:
                return StandardFontFace.Helvetica;
            case PdfFontType.HelveticaBold:
                return StandardFontFace.HelveticaBold;
            case PdfFontType.HelveticaOblique:
                return StandardFontFace.HelveticaOblique;
            case PdfFontType.HelvetivaBoldOblique:
                return StandardFontFace.HelvetivaBoldOblique;
            case PdfFontType.Symbol:
                return StandardFontFace.Symbol;
            case PdfFontType.TimesBold:
                return StandardFontFace.TimesBold;
            case PdfFontType.TimesBoldItalic:
                return StandardFontFace.TimesBoldItalic;
            case PdfFontType.TimesItalic:
                return StandardFontFace.TimesItalic;
            case PdfFontType.TimesRoman:
                return StandardFontFace.TimesRoman;
            case PdfFontType.ZapfDingbats:
                return StandardFontFace.ZapfDingbats;
        }

        return StandardFontFace.Helvetica;
    }

    #endregion
}
