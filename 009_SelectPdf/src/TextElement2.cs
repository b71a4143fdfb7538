/*
 * Holds the measured properties of one piece of text: the string, its bounding rectangle, font
 * size, family and style, and a list of child run styles. Only the text and bounds getters are
 * public and every setter is internal, so the values are filled in inside the library and read
 * back by callers.
 */
using System.Collections.Generic;

/// <summary>
/// Represents the properties of a text element.
/// </summary>
public sealed class TextElement2
{
    private string text;
    /// <summary>
    /// RectangleF is a struct, so GetBounds hands out a copy and changing that copy leaves the
    /// element unchanged.
    /// </summary>
    private System.Drawing.RectangleF bounds;
    private float fontSize;
    private string fontFamily;
    private System.Drawing.FontStyle fontStyle;
    /// <summary>
    /// Created with the instance and never reassigned, so GetChildren never returns null.
    /// </summary>
    private List<TextRunStyle> children = new List<TextRunStyle>();

    /// <summary>
    /// Initializes a new instance of the <see cref="TextElement2"/> class.
    /// </summary>
    public TextElement2()
    {
    }

    /// <summary>
    /// Gets the text.
    /// </summary>
    public string GetText()
    {
        return this.text;
    }

    internal void SetText(string a)
    {
        this.text = a;
    }

    /// <summary>
    /// Gets the bounds such as width, height, x and y values.
    /// </summary>
    public System.Drawing.RectangleF GetBounds()
    {
        return this.bounds;
    }

    internal void SetBounds(System.Drawing.RectangleF a)
    {
        this.bounds = a;
    }

    /// <summary>
    /// Gets the font size.
    /// </summary>
    internal float GetFontSize()
    {
        return this.fontSize;
    }

    internal void SetFontSize(float a)
    {
        this.fontSize = a;
    }

    /// <summary>
    /// Gets the font family.
    /// </summary>
    internal string GetFontFamily()
    {
        return this.fontFamily;
    }

    internal void SetFontFamily(string a)
    {
        this.fontFamily = a;
    }

    /// <summary>
    /// Gets the font style such as Bold, Italic etc.
    /// </summary>
    internal System.Drawing.FontStyle GetFontStyle()
    {
        return this.fontStyle;
    }

    internal void SetFontStyle(System.Drawing.FontStyle a)
    {
        this.fontStyle = a;
    }

    /// <summary>
    /// Returns the live list, so callers that add runs change this element directly.
    /// </summary>
    internal List<TextRunStyle> GetChildren()
    {
        return this.children;
    }
}
