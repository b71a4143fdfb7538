/*
 * Records one placed rectangle together with its source element, an index and left, top and pitch
 * values, all of which can be replaced through setters. It converts points into coordinates
 * relative to the rectangle's origin and tests overlap with another rectangle. It also reaches the
 * DocumentLayout renderer of its source element.
 */
using System.Drawing;

internal sealed class ViewportCell
{
    private DrawingElement source;
    private int index;
    private double leftEdge;
    private double topEdge;
    private double pitch;
    private RectangleF bounds = RectangleF.Empty;

    public ViewportCell(RectangleF bounds, DrawingElement source, double leftEdge, int index, double topEdge, double pitch)
    {
        this.bounds = bounds;
        this.source = source;
        this.index = index;
        this.leftEdge = leftEdge;
        this.topEdge = topEdge;
        this.pitch = pitch;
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

    public double GetLeftEdge()
    {
        return leftEdge;
    }

    public void SetLeftEdge(double value)
    {
        leftEdge = value;
    }

    public double GetTopEdge()
    {
        return topEdge;
    }

    public void SetTopEdge(double value)
    {
        topEdge = value;
    }

    public double GetPitch()
    {
        return pitch;
    }

    public void SetPitch(double value)
    {
        pitch = value;
    }

    public DrawingElement GetSource()
    {
        return source;
    }

    public void SetSource(DrawingElement value)
    {
        source = value;
    }

    public DocumentLayout GetOwnerFrame()
    {
        // Returns null when the renderer is not a DocumentLayout, and throws when no source is
        // set.
        return source.GetRenderer() as DocumentLayout;
    }

    public PointF ToLocal(double x, double y)
    {
        // Subtracts the rectangle's origin. Example: with bounds at (100, 50), the point (130, 80)
        // becomes (30, 30).
        return new PointF((float)(x - bounds.X), (float)(y - bounds.Y));
    }

    public PointF ToLocalPoint(PointF point)
    {
        return new PointF((float)(point.X - bounds.X), (float)(point.Y - bounds.Y));
    }

    public bool Intersects(double x, double y, double width, double height)
    {
        RectangleF rect = new RectangleF((float)x, (float)y, (float)width, (float)height);
        // A zero height, or a NaN height, which fails both comparisons, becomes 1. A zero width
        // becomes 1 only when the height was kept, so a rectangle with both zero is tested with
        // height 1 and width 0.
        if (!(rect.Height < 0f) && !(rect.Height > 0f))
        {
            rect.Height = 1f;
        }
        else if (!(rect.Width < 0f) && !(rect.Width > 0f))
        {
            rect.Width = 1f;
        }
        return rect.IntersectsWith(bounds);
    }
}
