/*
 * Holds a color and a rectangle, set once by the internal constructor and exposed only through the
 * two getters.
 */
using System.Drawing;

internal sealed class Highlight
{
    private Color color;
    private RectangleF bounds;

    internal Highlight(Color color, RectangleF bounds)
    {
        this.color = color;
        this.bounds = bounds;
    }

    internal Color GetColor()
    {
        return this.color;
    }

    internal RectangleF GetBounds()
    {
        return this.bounds;
    }
}
