/*
 * Mutable holder that pairs a rectangle with text and an integer index, which defaults to 0 when
 * the constructor gets no third argument; each getter returns exactly what was last given to the
 * constructor or setter.
 */
using System.Drawing;

internal sealed class TextRegion3
{
    private RectangleF bounds;

    private string text;

    private int index;

    public TextRegion3(RectangleF bounds, string text, int index = 0)
    {
        this.bounds = bounds;
        this.text = text;
        this.index = index;
    }

    public string GetText()
    {
        return text;
    }

    public void SetText(string value)
    {
        text = value;
    }

    public RectangleF GetBounds()
    {
        return bounds;
    }

    public void SetBounds(RectangleF value)
    {
        bounds = value;
    }

    public int GetIndex()
    {
        return index;
    }

    public void SetIndex(int value)
    {
        index = value;
    }
}
