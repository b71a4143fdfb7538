/*
 * Keeps a rectangle alongside its own top coordinate and an enabled flag, with get and set access
 * to each.
 */
using System.Drawing;

internal sealed class RectangleHolder : LineItem
{
    /// <summary>
    /// Copied from the rectangle's Top once in the constructor; afterwards Top and bounds change
    /// independently, so SetBounds never updates it.
    /// </summary>
    private float top;
    private RectangleF bounds;
    private bool enabled;

    public RectangleHolder(RectangleF a, bool b)
    {
        top = a.Top;
        bounds = a;
        enabled = b;
    }

    public float Top
    {
        get
        {
            return top;
        }

        set
        {
            top = value;
        }
    }

    public float Height
    {
        get
        {
            return bounds.Height;
        }

        set
        {
            // Changes the height of the stored copy only.
            bounds.Height = value;
        }
    }

    public RectangleF GetBounds()
    {
        return bounds;
    }

    public void SetBounds(RectangleF a)
    {
        bounds = a;
    }

    public bool Enabled
    {
        get
        {
            return enabled;
        }

        set
        {
            enabled = value;
        }
    }
}
