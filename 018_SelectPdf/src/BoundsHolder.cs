/*
 * Holds one changeable rectangle; since RectangleF is a struct, Bounds returns a copy, and changes
 * must go through the setter.
 */
using System.Drawing;

#nullable enable

internal sealed class BoundsHolder
{
    private RectangleF bounds;
    public BoundsHolder(System.Drawing.RectangleF bounds)
    {
        this.bounds = bounds;
    }

    public System.Drawing.RectangleF Bounds()
    {
        return this.bounds;
    }

    public void Bounds(System.Drawing.RectangleF value)
    {
        this.bounds = value;
    }
}
