/*
 * Mutable holder that ties a PdfPage4 owner to a RectangleF area and a PageItem. Each has a plain
 * getter and setter, with no checks or side effects.
 */
using System.Drawing;

internal sealed class LayoutEntry2
{
    private PdfPage4 owner;

    private RectangleF bounds;

    private PageItem style;

    public PdfPage4 GetOwner()
    {
        return owner;
    }

    public void SetOwner(PdfPage4 value)
    {
        owner = value;
    }

    public RectangleF GetBounds()
    {
        return bounds;
    }

    public void SetBounds(RectangleF value)
    {
        bounds = value;
    }

    public PageItem GetStyle()
    {
        return style;
    }

    public void SetStyle(PageItem value)
    {
        style = value;
    }
}
