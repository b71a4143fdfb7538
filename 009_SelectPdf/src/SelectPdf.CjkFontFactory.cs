/*
 * Builds metric descriptions for a fixed set of CJK PDF font families. Each family has a factory
 * that fills a width table on a 1000-unit scale, sets a positive leftSpacingUnits and a negative
 * rightSpacingUnits, derives line height from them and picks a style name from the bold and italic
 * flags. CreateFontInfo dispatches on the family, then sets the shared name, tracking and kerning
 * on whichever object comes back. No state is kept, so each call returns a new object.
 */
using System;

// CLASS: CjkFontFactory
sealed class CjkFontFactory
{
    /// <summary>
    /// Unsupported families throw ArgumentException before any object is built, so font is never
    /// null after the switch.
    /// </summary>
    public static FontProperties2 CreateFontInfo(FontFamilyKind familyType, FontStyle2 cssType, float size)
    {
        FontProperties2 font = null;
        switch (familyType)
        {
            case FontFamilyKind.HanyangSystemsGothicMedium:
                font = CreateFont_HanyangSystemsGothicMedium(familyType, cssType, size);
                break;
            case FontFamilyKind.HanyangSystemsShinMyeongJoMedium:
                font = CreateFont_HanyangSystemsShinMyeongJoMedium(familyType, cssType, size);
                break;
            case FontFamilyKind.HeiseiKakuGothicW5:
                font = CreateFont_HeiseiKakuGothicW5(familyType, cssType, size);
                break;
            case FontFamilyKind.HeiseiMinchoW3:
                font = CreateFont_HeiseiMinchoW3(familyType, cssType, size);
                break;
            case FontFamilyKind.MonotypeHeiMedium:
                font = CreateFont_MonotypeHeiMedium(familyType, cssType, size);
                break;
            case FontFamilyKind.MonotypeSungLight:
                font = CreateFont_MonotypeSungLight(familyType, cssType, size);
                break;
            case FontFamilyKind.SinoTypeSongLight:
                font = CreateFont_SinoTypeSongLight(familyType, cssType, size);
                break;
            default:
                throw new ArgumentException("Unsupported font family type: ", "familyType");
        }

        // fontName is the enum member's name; the per-family factories leave these three fields
        // untouched, so tracking and kerning are 1.52 for every family.
        font.fontName = familyType.ToString();
        font.tracking = 1.52f;
        font.kerning = 1.52f;

        return font;
    }

    static FontProperties2 CreateFont_HanyangSystemsGothicMedium(FontFamilyKind familyType, FontStyle2 cssType, float size)
    {
        FontProperties2 font = new FontProperties2();
        // Widths are given per 1000 units; every listed code range gets width 500, and codes
        // outside the ranges are left to WidthTable.
        WidthTable cFont = new WidthTable(1000);
        font.SetContainer(cFont);
        cFont.AddEntry(new Range(0x0001, 0x005f, 500));
        cFont.AddEntry(new Range(0x1F9E, 0x1FFE, 500));
        font.leftSpacingUnits = 880f;
        font.rightSpacingUnits = -120f;
        font.fontSize = size;
        // lineHeight is the difference of the two spacing values: 880 - (-120) = 1000 units.
        font.lineHeight = font.leftSpacingUnits - font.rightSpacingUnits;

        // The bold and italic flags pick one of four style names: both set gives the bold-italic
        // name, bold alone the bold name, italic alone the italic name, and neither the plain
        // name.
        if ((cssType & FontStyle2.Bold) != 0)
        {
            if ((cssType & FontStyle2.Italic) != 0)
            {
                font.fontStyleName = StringResolver.Decode(-75597764);
            }
            else
            {
                font.fontStyleName = StringResolver.Decode(-75597347);
            }
        }
        else if ((cssType & FontStyle2.Italic) != 0)
        {
            font.fontStyleName = StringResolver.Decode(-75597320);
        }
        else
        {
            font.fontStyleName = StringResolver.Decode(-75597435);
        }
        return font;
    }

    static FontProperties2 CreateFont_MonotypeHeiMedium(FontFamilyKind familyType, FontStyle2 cssType, float size)
    {
        FontProperties2 font = new FontProperties2();
        WidthTable cFont = new WidthTable(1000);
        font.SetContainer(cFont);
        // Uses the same width ranges and spacing as the factory below it, differing only in style
        // names.
        cFont.AddEntry(new Range(0x0001, 0x005f, 500));
        cFont.AddEntry(new Range(0x3550, 0x35AE, 500));
        font.leftSpacingUnits = 880f;
        font.rightSpacingUnits = -120f;
        font.fontSize = size;
        font.lineHeight = font.leftSpacingUnits - font.rightSpacingUnits;

        if ((cssType & FontStyle2.Bold) != 0)
        {
            if ((cssType & FontStyle2.Italic) != 0)
            {
                font.fontStyleName = StringResolver.Decode(-75597393);
            }
            else
            {
                font.fontStyleName = StringResolver.Decode(-75597496);
            }
        }
        else if ((cssType & FontStyle2.Italic) != 0)
        {
            font.fontStyleName = StringResolver.Decode(-75597485);
        }
        else
        {
            font.fontStyleName = StringResolver.Decode(-75597448);
        }
        return font;
    }

    static FontProperties2 CreateFont_MonotypeSungLight(FontFamilyKind familyType, FontStyle2 cssType, float size)
    {
        FontProperties2 font = new FontProperties2();
        WidthTable cFont = new WidthTable(1000);
        font.SetContainer(cFont);
        cFont.AddEntry(new Range(0x0001, 0x005f, 500));
        cFont.AddEntry(new Range(0x3550, 0x35AE, 500));
        font.leftSpacingUnits = 880f;
        font.rightSpacingUnits = -120f;
        font.fontSize = size;
        font.lineHeight = font.leftSpacingUnits - font.rightSpacingUnits;

        if ((cssType & FontStyle2.Bold) != 0)
        {
            if ((cssType & FontStyle2.Italic) != 0)
            {
                font.fontStyleName = StringResolver.Decode(-75597554);
            }
            else
            {
                font.fontStyleName = StringResolver.Decode(-75597525);
            }
        }
        else if ((cssType & FontStyle2.Italic) != 0)
        {
            font.fontStyleName = StringResolver.Decode(-75597518);
        }
        else
        {
            font.fontStyleName = StringResolver.Decode(-75598117);
        }
        return font;
    }

    static FontProperties2 CreateFont_SinoTypeSongLight(FontFamilyKind familyType, FontStyle2 cssType, float size)
    {
        FontProperties2 font = new FontProperties2();
        WidthTable cFont = new WidthTable(1000);
        font.SetContainer(cFont);
        cFont.AddEntry(new Range(0x0001, 0x005f, 500));
        cFont.AddEntry(new Range(0x032e, 0x03ab, 500));
        // Besides the two ranges, two single codes get width 500 through OffsetArraySpan entries
        // holding a one-element array.
        cFont.AddEntry(new OffsetArraySpan(0x1E20, new int[] { 500 }));
        cFont.AddEntry(new OffsetArraySpan(0x1E24, new int[] { 500 }));
        font.leftSpacingUnits = 880f;
        font.rightSpacingUnits = -120f;
        font.fontSize = size;
        font.lineHeight = font.leftSpacingUnits - font.rightSpacingUnits;

        if ((cssType & FontStyle2.Bold) != 0)
        {
            if ((cssType & FontStyle2.Italic) != 0)
            {
                font.fontStyleName = StringResolver.Decode(-75598103);
            }
            else
            {
                font.fontStyleName = StringResolver.Decode(-75598197);
            }
        }
        else if ((cssType & FontStyle2.Italic) != 0)
        {
            font.fontStyleName = StringResolver.Decode(-75598189);
        }
        else
        {
            font.fontStyleName = StringResolver.Decode(-75598151);
        }
        return font;
    }

    static FontProperties2 CreateFont_HeiseiMinchoW3(FontFamilyKind familyType, FontStyle2 cssType, float size)
    {
        FontProperties2 font = new FontProperties2();
        WidthTable cFont = new WidthTable(1000);
        font.SetContainer(cFont);
        cFont.AddEntry(new Range(0x0001, 0x005f, 500));
        cFont.AddEntry(new Range(0x00e7, 0x0278, 500));
        font.leftSpacingUnits = 857f;
        font.rightSpacingUnits = -143f;
        font.fontSize = size;
        // 857 - (-143) = 1000, the same line height as the 880/-120 families, with the split moved
        // toward the negative side.
        font.lineHeight = font.leftSpacingUnits - font.rightSpacingUnits;

        if ((cssType & FontStyle2.Bold) != 0)
        {
            if ((cssType & FontStyle2.Italic) != 0)
            {
                font.fontStyleName = StringResolver.Decode(-75598260);
            }
            else
            {
                font.fontStyleName = StringResolver.Decode(-75598226);
            }
        }
        else if ((cssType & FontStyle2.Italic) != 0)
        {
            font.fontStyleName = StringResolver.Decode(-75598218);
        }
        else
        {
            font.fontStyleName = StringResolver.Decode(-75598308);
        }
        return font;
    }

    static FontProperties2 CreateFont_HeiseiKakuGothicW5(FontFamilyKind familyType, FontStyle2 cssType, float size)
    {
        FontProperties2 font = new FontProperties2();
        WidthTable cFont = new WidthTable(1000);
        font.SetContainer(cFont);
        cFont.AddEntry(new Range(0x0001, 0x005f, 500));
        cFont.AddEntry(new Range(0x00e7, 0x0278, 500));
        font.leftSpacingUnits = 857f;
        font.rightSpacingUnits = -125f;
        font.fontSize = size;
        // 857 - (-125) gives a line height of 982 units, the only family here not at 1000.
        font.lineHeight = font.leftSpacingUnits - font.rightSpacingUnits;

        if ((cssType & FontStyle2.Bold) != 0)
        {
            if ((cssType & FontStyle2.Italic) != 0)
            {
                font.fontStyleName = StringResolver.Decode(-75598301);
            }
            else
            {
                font.fontStyleName = StringResolver.Decode(-75597888);
            }
        }
        else if ((cssType & FontStyle2.Italic) != 0)
        {
            font.fontStyleName = StringResolver.Decode(-75597841);
        }
        else
        {
            font.fontStyleName = StringResolver.Decode(-75597944);
        }
        return font;
    }

    static FontProperties2 CreateFont_HanyangSystemsShinMyeongJoMedium(FontFamilyKind familyType, FontStyle2 cssType, float size)
    {
        FontProperties2 font = new FontProperties2();
        WidthTable cFont = new WidthTable(1000);
        font.SetContainer(cFont);
        cFont.AddEntry(new Range(0x0001, 0x005f, 500));
        // Uses the same width ranges and spacing as the first factory in this class, differing
        // only in style names.
        cFont.AddEntry(new Range(0x1F9E, 0x1FFE, 500));
        font.leftSpacingUnits = 880f;
        font.rightSpacingUnits = -120f;
        font.fontSize = size;
        font.lineHeight = font.leftSpacingUnits - font.rightSpacingUnits;

        if ((cssType & FontStyle2.Bold) != 0)
        {
            if ((cssType & FontStyle2.Italic) != 0)
            {
                font.fontStyleName = StringResolver.Decode(-75597934);
            }
            else
            {
                font.fontStyleName = StringResolver.Decode(-75597898);
            }
        }
        else if ((cssType & FontStyle2.Italic) != 0)
        {
            font.fontStyleName = StringResolver.Decode(-75598000);
        }
        else
        {
            font.fontStyleName = StringResolver.Decode(-75597968);
        }
        return font;
    }
}
