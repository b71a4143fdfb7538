/*
 * Records one element's placement on a page: position, size, offsets, angle, zoom, bounds, depth
 * and visibility. Each is a plain field behind a get/set pair with no validation. The constructor
 * sets everything except index and visibility, which start at 0 and true. GetHost reaches the
 * owning layout through the owner's renderer, and HitTest checks whether a horizontal span
 * overlaps the node's x range.
 */
using System.Drawing;

internal sealed class LayoutNode
{
    private DrawingElement owner;
    private global::System.Int32 index;
    private global::System.Int32 depth;
    private global::System.Double x;
    private global::System.Double y;
    private global::System.Double width;
    private global::System.Double height;
    private global::System.Double offsetX;
    private global::System.Double offsetY;
    private global::System.Double angle;
    private global::System.Double zoom;
    private ILayoutMetrics style;
    /// <summary>
    /// Starts empty, but the constructor always overwrites it.
    /// </summary>
    private System.Drawing.RectangleF bounds = global::System.Drawing.RectangleF.Empty;
    private global::System.Boolean visible = true;

    public LayoutNode(DrawingElement element, ILayoutMetrics metrics, double nodeX, double nodeY, double nodeWidth, double nodeHeight, double nodeOffsetX, double nodeOffsetY, double nodeAngle, double nodeZoom, RectangleF nodeBounds, int nodeDepth)
    {
        this.owner = element;
        this.style = metrics;
        this.x = nodeX;
        this.y = nodeY;
        this.width = nodeWidth;
        this.height = nodeHeight;
        this.offsetX = nodeOffsetX;
        this.offsetY = nodeOffsetY;
        this.angle = nodeAngle;
        this.zoom = nodeZoom;
        this.bounds = nodeBounds;
        this.depth = nodeDepth;
    }

    public DrawingElement GetOwner()
    {
        return this.owner;
    }

    public void SetOwner(DrawingElement value)
    {
        this.owner = value;
    }

    public global::System.Int32 GetIndex()
    {
        return this.index;
    }

    public void SetIndex(global::System.Int32 value)
    {
        this.index = value;
    }

    public global::System.Int32 GetDepth()
    {
        return this.depth;
    }

    public void SetDepth(global::System.Int32 value)
    {
        this.depth = value;
    }

    public global::System.Double GetX()
    {
        return this.x;
    }

    public void SetX(global::System.Double value)
    {
        this.x = value;
    }

    public global::System.Double GetY()
    {
        return this.y;
    }

    public void SetY(global::System.Double value)
    {
        this.y = value;
    }

    public global::System.Double GetWidth()
    {
        return this.width;
    }

    public void SetWidth(global::System.Double value)
    {
        this.width = value;
    }

    public global::System.Double GetHeight()
    {
        return this.height;
    }

    public void SetHeight(global::System.Double value)
    {
        this.height = value;
    }

    public global::System.Double GetOffsetX()
    {
        return this.offsetX;
    }

    public void SetOffsetX(global::System.Double value)
    {
        this.offsetX = value;
    }

    public global::System.Double GetOffsetY()
    {
        return this.offsetY;
    }

    public void SetOffsetY(global::System.Double value)
    {
        this.offsetY = value;
    }

    public global::System.Double GetAngle()
    {
        return this.angle;
    }

    public void SetAngle(global::System.Double value)
    {
        this.angle = value;
    }

    public global::System.Double GetZoom()
    {
        return this.zoom;
    }

    public void SetZoom(global::System.Double value)
    {
        this.zoom = value;
    }

    public ILayoutMetrics GetStyle()
    {
        return this.style;
    }

    public void SetStyle(ILayoutMetrics value)
    {
        this.style = value;
    }

    public System.Drawing.RectangleF GetBounds()
    {
        return this.bounds;
    }

    public void SetBounds(System.Drawing.RectangleF value)
    {
        this.bounds = value;
    }

    /// <summary>
    /// Returns null when the renderer isn't a DocumentLayout, and throws NullReferenceException
    /// when owner is null.
    /// </summary>
    public DocumentLayout GetHost()
    {
        return owner.GetRenderer() as DocumentLayout;
    }

    public global::System.Boolean IsVisible()
    {
        return this.visible;
    }

    public void SetVisible(global::System.Boolean value)
    {
        this.visible = value;
    }

    /// <summary>
    /// Signed result: with x = 10, a position of 4 returns -6.
    /// </summary>
    public global::System.Double DistanceFromX(global::System.Double position)
    {
        return position - this.x;
    }

    /// <summary>
    /// Compares the span [position, position + length) with [x, x + width). With x = 10 and width =
    /// 20, start 5 with length 10 hits, while start 5 with length 5 ends exactly at 10 and misses,
    /// so touching edges don't count.
    /// </summary>
    public global::System.Boolean HitTest(global::System.Double position, global::System.Double length)
    {
        // The span starts inside the node.
        if (position >= this.x && position < this.x + this.width)
        {
            return true;
        }
        // The span ends strictly inside the node. An end exactly at x + width is caught by the
        // next test when the start lies left of x.
        if (position + length > this.x && position + length < this.x + this.width)
        {
            return true;
        }
        // The span covers the whole node.
        if (position < this.x && position + length >= this.x + this.width)
        {
            return true;
        }
        return false;
    }
}
