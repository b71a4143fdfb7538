/*
 * Holds the rectangle, text, two float settings and Font of one text item; the constructor sets
 * all five, and each has a plain getter and setter with no checks.
 */
using System;
using System.Drawing;

internal sealed class TextLayout2
{
    /// <summary>
    /// The empty default is always overwritten by the constructor, which stores displayText even
    /// when it is null.
    /// </summary>
    private string text = String.Empty;
    private RectangleF bounds;

    public TextLayout2(RectangleF rect, string displayText, float maxWidth, float textMargin, Font font)
    {
        this.bounds = rect;
        this.text = displayText;
        // The maxWidth argument is stored as padding and textMargin as spacing, so GetPadding
        // returns what was passed as maxWidth and GetSpacing what was passed as textMargin.
        this.padding = maxWidth;
        this.spacing = textMargin;
        this.font = font;
    }

    internal RectangleF GetBounds()
    {
        return this.bounds;
    }

    internal void SetBounds(RectangleF value)
    {
        this.bounds = value;
    }

    internal string GetText()
    {
        return this.text;
    }

    internal void SetText(string value)
    {
        this.text = value;
    }
    private float padding;

    internal float GetPadding()
    {
        return this.padding;
    }

    internal void SetPadding(float value)
    {
        this.padding = value;
    }
    private float spacing;

    internal float GetSpacing()
    {
        return this.spacing;
    }

    internal void SetSpacing(float value)
    {
        this.spacing = value;
    }
    private Font font;

    internal Font GetFont()
    {
        return this.font;
    }

    internal void SetFont(Font value)
    {
        this.font = value;
    }
}
