/*
 * Keeps a rectangular region of a drawing together with a host element, an index, a zoom and two
 * pan offsets. It converts points into the region's local coordinates and tests rectangles against
 * it. Setters replace any field at any time, and the mapping methods read bounds on each call, so
 * a later SetBounds changes their results.
 */
using System.Drawing;

internal sealed class ViewportMapper
{
    private System.Drawing.RectangleF bounds = System.Drawing.RectangleF.Empty;
    private DrawingElement host;
    private int index;
    private double zoom;
    private double panX;
    private double panY;

    public ViewportMapper(System.Drawing.RectangleF bounds, DrawingElement host, double zoom, int index, double panX, double panY)
    {
        this.bounds = bounds;
        this.host = host;
        this.index = index;
        this.zoom = zoom;
        this.panX = panX;
        this.panY = panY;
    }

    public System.Drawing.RectangleF GetBounds()
    {
        return bounds;
    }
    public void SetBounds(System.Drawing.RectangleF value)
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
    public double GetZoom()
    {
        return zoom;
    }
    public void SetZoom(double value)
    {
        zoom = value;
    }
    public double GetPanX()
    {
        return panX;
    }
    public void SetPanX(double value)
    {
        panX = value;
    }
    public double GetPanY()
    {
        return panY;
    }
    public void SetPanY(double value)
    {
        panY = value;
    }
    public DrawingElement GetHost()
    {
        return host;
    }
    public void SetHost(DrawingElement value)
    {
        host = value;
    }
    public DocumentLayout GetHostView()
    {
        // Returns null when the host's renderer is not a DocumentLayout, and throws
        // NullReferenceException if host is null.
        return host.GetRenderer() as DocumentLayout;
    }

    /// <summary>
    /// Only subtracts the bounds origin and ignores zoom and pan; with bounds at (100, 50) the
    /// point (130, 70) maps to (30, 20).
    /// </summary>
    public System.Drawing.PointF ToLocalPoint(double x, double y)
    {
        return new System.Drawing.PointF((float)(x - bounds.X), (float)(y - bounds.Y));
    }
    public System.Drawing.PointF ToLocalPoint(PointF point)
    {
        return new System.Drawing.PointF(point.X - bounds.X, point.Y - bounds.Y);
    }

    public bool IntersectsBounds(double x, double y, double width, double height)
    {
        // Widens a zero height, or else a zero width, to 1 before the test; the negated
        // comparisons also match NaN, and when both are zero only the height changes.
        System.Drawing.RectangleF rect = new System.Drawing.RectangleF((float)x, (float)y, (float)width, (float)height);

        // Anyway to create a visible line
        if (!(rect.Height < 0 || rect.Height > 0))
            rect.Height = 1;
        else if (!(rect.Width < 0 || rect.Width > 0))
            rect.Width = 1;

        return rect.IntersectsWith(bounds);
    }
}
