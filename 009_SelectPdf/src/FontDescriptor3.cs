/*
 * Represents one of the Asian built-in PDF fonts at a given size and style. The constructor
 * applies the style, then either reuses a cached font dictionary or builds a new one. A new
 * dictionary holds a single descendant font and an encoding name chosen by family. Text widths
 * come from a per-character table in the font properties, are summed, and are scaled from
 * thousandths of a unit by the font's scale.
 */
using System;

internal sealed class FontDescriptor3 : MeasuredText
{
    #region fields

    private FontFamilyKind _fontOrigin;
    #endregion

    #region constructor

    public FontDescriptor3(FontFamilyKind canvasFontOrigin, float size, FontStyle2 style) :
        base(size, style)
    {
        this._fontOrigin = canvasFontOrigin;
        // Style setup runs before FindOrCreateFont, which reads the style and base size to build
        // or reuse the font properties.
        InitializeFont();
        FindOrCreateFont();
    }

    #endregion

    #region methods
    public FontFamilyKind Family()
    {
        return this._fontOrigin;
    }

    /// <summary>
    /// Underline and strikeout bits are masked out, so descriptors of the same family that differ
    /// only in those decorations count as compatible. For example, Bold|Underline matches Bold.
    /// </summary>
    protected override bool IsCompatible(MeasuredText other)
    {
        FontDescriptor3 otherFont = other as FontDescriptor3;
        if (otherFont == null)
            return false;

        bool originEquals = this.Family() == otherFont.Family();

        bool styleEquals = (GetFont() & ~(FontStyle2.Underline | FontStyle2.Strikeout)) == (otherFont.GetFont() & ~(FontStyle2.Underline | FontStyle2.Strikeout));

        return originEquals && styleEquals;
    }
    protected internal override float MeasureChar(char charCode, Paragraph2 g)
    {
        // The table width is scaled by the font scale divided by 1000; for example, a width of 600
        // at scale 10 gives 6.
        float width = GetWidth(charCode, g);
        float fontSizeInMetricUnits = GetContainer().GetScale(g);
        return width * (0.001f * fontSizeInMetricUnits);
    }
    protected internal override float MeasureString(string text, Paragraph2 g)
    {
        if (text == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75622340));

        float textWidth = 0;

        for (int i = 0, length = text.Length; i < length; ++i)
        {
            char c = text[i];

            float charWidth = GetWidth(c, g);

            textWidth += charWidth;
        }
        float fontSizeInMetricUnits = GetContainer().GetScale(g);

        // Example: widths 500 and 1000 at scale 12 sum to 1500, which becomes 18 before
        // MeasureSpacing applies its spacing adjustment.
        textWidth *= (0.001f * fontSizeInMetricUnits);

        textWidth = MeasureSpacing(text, g, textWidth);

        return textWidth;
    }

    #region private methods

    private void FindOrCreateFont()
    {
        // The shared font cache lock serializes lookup and creation across descriptors; the thread
        // cache is consulted only when auto compression is on.
        lock (MeasuredText.fontCacheLock)
        {
            ILink fontToAdd = null;

            if (PdfDocument2.GetAutoCompress())
                fontToAdd = PdfDocument2.GetThreadCache().FindFont(this);

            PdfObject2 fontDictionary;
            if (fontToAdd == null)
            {
                FontProperties2 properties = CjkFontFactory.CreateFontInfo(_fontOrigin, GetFont(), GetBaseSize());
                SetContainer(properties);
                fontDictionary = CreateFontDictionary();
            }
            else
            {
                fontDictionary = fontToAdd.Target();
                FontProperties2 properties = ((MeasuredText)fontToAdd).GetContainer();
                // The cached properties are cloned before the size is changed, so the cached font
                // keeps its own size.
                properties = (FontProperties2)properties.Clone();
                properties.fontSize = GetBaseSize();
                SetContainer(properties);
            }
            ((ILink)this).Connect(fontDictionary);
        }
    }

    private PropertyBag3 CreateFontDictionary()
    {
        PropertyBag3 result = new PropertyBag3();

        result[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75596960));
        result[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75528626));
        result[StringResolver.Decode(-75528016)] = new PdfName(GetContainer().fontStyleName);
        result[StringResolver.Decode(-75528045)] = GetEncoding(_fontOrigin);
        result[StringResolver.Decode(-75518283)] = CreateDescendantFonts();

        return result;
    }

    private ObjectArray2 CreateDescendantFonts()
    {
        ObjectArray2 result = new ObjectArray2();
        FontSubstitutions descendantFont = new FontSubstitutions(_fontOrigin, GetFont(), GetContainer());
        result.Add(descendantFont);
        return result;
    }

    private static PdfName GetEncoding(FontFamilyKind fontOrigin)
    {
        string encodingString;

        // Families that share a script share one encoding name; any other family throws
        // ArgumentException, so creating a descriptor for it fails.
        switch (fontOrigin)
        {
            case FontFamilyKind.HanyangSystemsGothicMedium:
            case FontFamilyKind.HanyangSystemsShinMyeongJoMedium:
                encodingString = StringResolver.Decode(-75621941);
                break;
            case FontFamilyKind.HeiseiKakuGothicW5:
            case FontFamilyKind.HeiseiMinchoW3:
                encodingString = StringResolver.Decode(-75621922);
                break;
            case FontFamilyKind.MonotypeHeiMedium:
            case FontFamilyKind.MonotypeSungLight:
                encodingString = StringResolver.Decode(-75621918);
                break;
            case FontFamilyKind.SinoTypeSongLight:
                encodingString = StringResolver.Decode(-75621898);
                break;
            default:
                throw new ArgumentException(StringResolver.Decode(-75622011), StringResolver.Decode(-75621978));
        }

        return new PdfName(encodingString);
    }

    private void InitializeFont()
    {
        FontStyle2 style = GetFont();
        ApplyFont(style);
    }

    private float GetWidth(char c, Paragraph2 g)
    {
        int intCharacter = (int)c;
        intCharacter = (intCharacter < 0) ? 0 : intCharacter;

        // The character code is used directly as the index into the width table.
        return GetContainer().GetContainer()[intCharacter];
    }
    #endregion
    #endregion
}
