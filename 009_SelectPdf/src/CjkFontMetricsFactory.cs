/*
 * Builds a property bag of font descriptor values for one of seven fixed CJK families, with
 * CreateFontInfo choosing one setter per family. Each setter writes the bounding box first, then
 * calls SetCommonMetrics, which writes the name, the width-table base value and the spacing values
 * and then calls SetFlags. The setter then writes seven fixed numbers under decoded keys. Most
 * families share the same numbers and differ only in the box; the two Heisei families differ in
 * three of those entries.
 */
using System;

internal sealed class CjkFontMetricsFactory
{
	/// <summary>
	/// Always returns a new bag. A family not listed falls to default and the bag comes back empty,
	/// and SetFlags is never called for it, so its ArgumentException cannot be reached through this
	/// method. style is read only for HeiseiKakuGothicW5.
	/// </summary>
	internal static PropertyBag3 CreateFontInfo(FontFamilyKind family, FontStyle2 style, FontProperties2 font)
	{
		PropertyBag3 properties = new PropertyBag3();
		switch (family)
		{
		default:
			break;
		case FontFamilyKind.HanyangSystemsGothicMedium:
			SetHanyangGothicMetrics(properties, family, font);
			break;
		case FontFamilyKind.HanyangSystemsShinMyeongJoMedium:
			SetShinMyeongJoMetrics(properties, family, font);
			break;
		case FontFamilyKind.HeiseiKakuGothicW5:
			SetHeiseiKakuGothicMetrics(properties, style, family, font);
			break;
		case FontFamilyKind.HeiseiMinchoW3:
			SetHeiseiMinchoMetrics(properties, family, font);
			break;
		case FontFamilyKind.MonotypeHeiMedium:
			SetMonotypeHeiMetrics(properties, family, font);
			break;
		case FontFamilyKind.MonotypeSungLight:
			SetMonotypeSungMetrics(properties, family, font);
			break;
		case FontFamilyKind.SinoTypeSongLight:
			SetSinoTypeSongMetrics(properties, family, font);
			break;
		}
		return properties;
	}

	private static void SetMonotypeSungMetrics(PropertyBag3 properties, FontFamilyKind family, FontProperties2 font)
	{
		// Rectangle takes x, y, width and height, so this box runs from x -160 to 1015 (-160 +
		// 1175) and from y -249 to 888 (-249 + 1137).
		System.Drawing.Rectangle r = new System.Drawing.Rectangle(-160, -249, 1175, 1137);
		SetFontBBox(properties, r);
		SetCommonMetrics(properties, family, font);
		// A single NumericValue instance is stored under two keys, so both entries refer to the
		// same object.
		NumericValue o = new NumericValue(93);
		properties[StringResolver.Decode(-75597624)] = o;
		properties[StringResolver.Decode(-75597628)] = o;
		NumericValue o2 = new NumericValue(1000);
		properties[StringResolver.Decode(-75597616)] = o2;
		properties[StringResolver.Decode(-75597597)] = o2;
		// These three values (880, 616, 250) are shared by the Sung, ShinMyeongJo, SinoType, Hei
		// and Hanyang setters; the Heisei setters use 718, 500 and 250.
		properties[StringResolver.Decode(-75597582)] = new NumericValue(880);
		properties[StringResolver.Decode(-75597694)] = new NumericValue(616);
		properties[StringResolver.Decode(-75597668)] = new NumericValue(250);
	}

	private static void SetHeiseiKakuGothicMetrics(PropertyBag3 properties, FontStyle2 style, FontFamilyKind family, FontProperties2 font)
	{
		System.Drawing.Rectangle r = new System.Drawing.Rectangle(-92, -250, 1102, 1172);
		System.Drawing.Rectangle r2 = new System.Drawing.Rectangle(-92, -250, 1102, 1932);
		// Masking keeps only the Bold and Italic bits, so the taller box r2 (height 1932) is used
		// only for Italic without Bold. For example, Bold | Italic masks to Bold | Italic, which
		// is not equal to Italic, so r is used.
		if ((style & (FontStyle2.Bold | FontStyle2.Italic)) != FontStyle2.Italic)
		{
			SetFontBBox(properties, r);
		}
		else
		{
			SetFontBBox(properties, r2);
		}
		SetCommonMetrics(properties, family, font);
		NumericValue o = new NumericValue(93);
		properties[StringResolver.Decode(-75597624)] = o;
		properties[StringResolver.Decode(-75597628)] = o;
		NumericValue o2 = new NumericValue(1000);
		// Unlike the other setters, o2 fills only the second key here; the first key gets 689,
		// where HeiseiMinchoW3 uses 702.
		properties[StringResolver.Decode(-75597616)] = new NumericValue(689);
		properties[StringResolver.Decode(-75597597)] = o2;
		properties[StringResolver.Decode(-75597582)] = new NumericValue(718);
		properties[StringResolver.Decode(-75597694)] = new NumericValue(500);
		properties[StringResolver.Decode(-75597668)] = new NumericValue(250);
	}

	private static void SetShinMyeongJoMetrics(PropertyBag3 properties, FontFamilyKind family, FontProperties2 font)
	{
		System.Drawing.Rectangle r = new System.Drawing.Rectangle(0, -148, 1001, 1028);
		SetFontBBox(properties, r);
		SetCommonMetrics(properties, family, font);
		NumericValue o = new NumericValue(93);
		properties[StringResolver.Decode(-75597624)] = o;
		properties[StringResolver.Decode(-75597628)] = o;
		NumericValue o2 = new NumericValue(1000);
		properties[StringResolver.Decode(-75597616)] = o2;
		properties[StringResolver.Decode(-75597597)] = o2;
		properties[StringResolver.Decode(-75597582)] = new NumericValue(880);
		properties[StringResolver.Decode(-75597694)] = new NumericValue(616);
		properties[StringResolver.Decode(-75597668)] = new NumericValue(250);
	}

	private static void SetHeiseiMinchoMetrics(PropertyBag3 properties, FontFamilyKind family, FontProperties2 font)
	{
		System.Drawing.Rectangle r = new System.Drawing.Rectangle(-123, -257, 1124, 1167);
		SetFontBBox(properties, r);
		SetCommonMetrics(properties, family, font);
		NumericValue o = new NumericValue(93);
		properties[StringResolver.Decode(-75597624)] = o;
		properties[StringResolver.Decode(-75597628)] = o;
		NumericValue o2 = new NumericValue(1000);
		properties[StringResolver.Decode(-75597616)] = new NumericValue(702);
		properties[StringResolver.Decode(-75597597)] = o2;
		properties[StringResolver.Decode(-75597582)] = new NumericValue(718);
		properties[StringResolver.Decode(-75597694)] = new NumericValue(500);
		properties[StringResolver.Decode(-75597668)] = new NumericValue(250);
	}

	private static void SetSinoTypeSongMetrics(PropertyBag3 properties, FontFamilyKind family, FontProperties2 font)
	{
		System.Drawing.Rectangle r = new System.Drawing.Rectangle(-25, -254, 1025, 1134);
		SetFontBBox(properties, r);
		SetCommonMetrics(properties, family, font);
		NumericValue o = new NumericValue(93);
		properties[StringResolver.Decode(-75597624)] = o;
		properties[StringResolver.Decode(-75597628)] = o;
		NumericValue o2 = new NumericValue(1000);
		properties[StringResolver.Decode(-75597616)] = o2;
		properties[StringResolver.Decode(-75597597)] = o2;
		properties[StringResolver.Decode(-75597582)] = new NumericValue(880);
		properties[StringResolver.Decode(-75597694)] = new NumericValue(616);
		properties[StringResolver.Decode(-75597668)] = new NumericValue(250);
	}

	private static void SetMonotypeHeiMetrics(PropertyBag3 properties, FontFamilyKind family, FontProperties2 font)
	{
		System.Drawing.Rectangle r = new System.Drawing.Rectangle(-45, -250, 1060, 1137);
		SetFontBBox(properties, r);
		SetCommonMetrics(properties, family, font);
		NumericValue o = new NumericValue(93);
		properties[StringResolver.Decode(-75597624)] = o;
		properties[StringResolver.Decode(-75597628)] = o;
		NumericValue o2 = new NumericValue(1000);
		properties[StringResolver.Decode(-75597616)] = o2;
		properties[StringResolver.Decode(-75597597)] = o2;
		properties[StringResolver.Decode(-75597582)] = new NumericValue(880);
		properties[StringResolver.Decode(-75597694)] = new NumericValue(616);
		properties[StringResolver.Decode(-75597668)] = new NumericValue(250);
	}

	private static void SetHanyangGothicMetrics(PropertyBag3 properties, FontFamilyKind family, FontProperties2 font)
	{
		System.Drawing.Rectangle r = new System.Drawing.Rectangle(-6, -145, 1009, 1025);
		SetFontBBox(properties, r);
		SetCommonMetrics(properties, family, font);
		properties[StringResolver.Decode(-75605507)] = new NumericValue(4);
		NumericValue o = new NumericValue(93);
		properties[StringResolver.Decode(-75597624)] = o;
		properties[StringResolver.Decode(-75597628)] = o;
		NumericValue o2 = new NumericValue(1000);
		properties[StringResolver.Decode(-75597616)] = o2;
		properties[StringResolver.Decode(-75597597)] = o2;
		properties[StringResolver.Decode(-75597582)] = new NumericValue(880);
		properties[StringResolver.Decode(-75597694)] = new NumericValue(616);
		properties[StringResolver.Decode(-75597668)] = new NumericValue(250);
	}

	/// <summary>
	/// Writes the entries shared by every family. font's container must be a WidthTable: the
	/// as-cast yields null for any other type, and the GetBaseValue call then throws.
	/// </summary>
	private static void SetCommonMetrics(PropertyBag3 properties, FontFamilyKind family, FontProperties2 font)
	{
		properties[StringResolver.Decode(-75597650)] = new PdfName(font.fontStyleName);
		properties[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75518369));
		properties[StringResolver.Decode(-75597639)] = new NumericValue(0);
		// The width table's base value goes into the bag, so a table built as new WidthTable(1000)
		// writes 1000 here, whatever range entries it holds.
		properties[StringResolver.Decode(-75597745)] = new NumericValue((font.GetContainer() as WidthTable).GetBaseValue());
		properties[StringResolver.Decode(-75597742)] = new NumericValue(font.leftSpacingUnits);
		properties[StringResolver.Decode(-75597713)] = new NumericValue(font.rightSpacingUnits);
		// Called last so the flag entry follows the other common entries. If it throws, the
		// entries written before it stay in the bag.
		SetFlags(properties, family);
	}

	/// <summary>
	/// Gothic and Hei families get 4; Mincho, Sung, ShinMyeongJo and Song families get 6. Every
	/// family that CreateFontInfo dispatches is listed here, so only a direct call with some other
	/// value reaches the throw.
	/// </summary>
	private static void SetFlags(PropertyBag3 properties, FontFamilyKind family)
	{
		switch (family)
		{
		case FontFamilyKind.HeiseiKakuGothicW5:
		case FontFamilyKind.HanyangSystemsGothicMedium:
		case FontFamilyKind.MonotypeHeiMedium:
			properties[StringResolver.Decode(-75605507)] = new NumericValue(4);
			break;
		case FontFamilyKind.HeiseiMinchoW3:
		case FontFamilyKind.HanyangSystemsShinMyeongJoMedium:
		case FontFamilyKind.MonotypeSungLight:
		case FontFamilyKind.SinoTypeSongLight:
			properties[StringResolver.Decode(-75605507)] = new NumericValue(6);
			break;
		default:
			// The message is a decoded prefix followed by the enum name of the unsupported family.
			throw new ArgumentException(StringResolver.Decode(-75597027) + family.ToString(), StringResolver.Decode(-75597703));
		}
	}

	/// <summary>
	/// Converts the box through ObjectArray2.FromRectangle and stores it under one decoded key.
	/// Each setter calls this before SetCommonMetrics.
	/// </summary>
	private static void SetFontBBox(PropertyBag3 properties, System.Drawing.Rectangle box)
	{
		properties[StringResolver.Decode(-75597708)] = ObjectArray2.FromRectangle(box);
	}
}
