/*
 * Holds the text, font, style, alignment, size, bounds and language of one text block. Each field
 * has a getter and a setter with no checks, so null strings and any size are stored as given.
 */
using System.Drawing;

internal sealed class TextBlockInfo
{
    private string text;

    private string fontName;

    private bool isBold;

    private bool isItalic;

    private string alignment;

    private int fontSize;

    /// <summary>
    /// RectangleF is a struct, so GetBounds returns a copy; changing that copy has no effect until
    /// it is passed back to SetBounds.
    /// </summary>
    private System.Drawing.RectangleF bounds;

    private string language;

    /// <summary>
    /// The only constructor sets every field at once, so each block starts fully specified,
    /// possibly with nulls.
    /// </summary>
    internal TextBlockInfo(string text, string fontName, bool isBold, bool isItalic, string alignment, int fontSize, System.Drawing.RectangleF bounds, string language)
    {
        this.text = text;
        this.fontName = fontName;
        this.isBold = isBold;
        this.isItalic = isItalic;
        this.alignment = alignment;
        this.fontSize = fontSize;
        this.bounds = bounds;
        this.language = language;
    }

    internal string GetLanguage()
    {
        return language;
    }

    internal void SetLanguage(string value)
    {
        language = value;
    }

    internal string GetText()
    {
        return text;
    }

    internal void SetText(string value)
    {
        text = value;
    }

    internal string GetFontName()
    {
        return fontName;
    }

    internal void SetFontName(string value)
    {
        fontName = value;
    }

    internal bool GetIsBold()
    {
        return isBold;
    }

    internal void SetIsBold(bool value)
    {
        isBold = value;
    }

    internal bool GetIsItalic()
    {
        return isItalic;
    }

    internal void SetIsItalic(bool value)
    {
        isItalic = value;
    }

    internal string GetAlignment()
    {
        return alignment;
    }

    internal void SetAlignment(string value)
    {
        alignment = value;
    }

    internal int GetFontSize()
    {
        return fontSize;
    }

    internal void SetFontSize(int value)
    {
        fontSize = value;
    }

    internal System.Drawing.RectangleF GetBounds()
    {
        return bounds;
    }

    internal void SetBounds(System.Drawing.RectangleF value)
    {
        bounds = value;
    }
}
