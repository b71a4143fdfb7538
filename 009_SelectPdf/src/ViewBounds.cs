/*
 * Holds a rectangle for a page region and tests other rectangles against it in both directions:
 * Contains asks whether a given area fits inside the stored bounds, and IsWithin asks whether the
 * stored bounds fit inside a given area.
 */
using System.Drawing;

internal sealed class ViewBounds
{
    private RectangleF bounds = RectangleF.Empty;

    public ViewBounds(RectangleF bounds)
    {
        this.bounds = bounds;
    }

    public RectangleF GetBounds()
    {
        return bounds;
    }

    public void SetBounds(RectangleF value)
    {
        bounds = value;
    }

    public bool Contains(double x, double y, double width, double height)
    {
        RectangleF result = new RectangleF((float)x, (float)y, (float)width, (float)height);
        // A zero height becomes 1 so a flat line still has extent; width is widened only when
        // height is nonzero, so a zero-by-zero area becomes 0 wide and 1 high.
        if (!(result.Height < 0f) && !(result.Height > 0f))
        {
            result.Height = 1f;
        }
        else if (!(result.Width < 0f) && !(result.Width > 0f))
        {
            result.Width = 1f;
        }
        // Edges compare inclusively, so an area that touches the bounds' edges still counts as
        // inside.
        if (bounds.Top <= result.Top && bounds.Left <= result.Left && bounds.Bottom >= result.Bottom && bounds.Right >= result.Right)
        {
            return true;
        }
        return false;
    }

    public bool IsWithin(double x, double y, double width, double height)
    {
        if (bounds.Top >= new RectangleF((float)x, (float)y, (float)width, (float)height).Top && bounds.Left >= new RectangleF((float)x, (float)y, (float)width, (float)height).Left && bounds.Bottom <= new RectangleF((float)x, (float)y, (float)width, (float)height).Bottom && bounds.Right <= new RectangleF((float)x, (float)y, (float)width, (float)height).Right)
        {
            return true;
        }
        return false;
    }
}
