/// <summary>
/// Keeps a rectangle as four edges and derives width, height, location and size from them,
/// converting to and from the System.Drawing rectangle and size types.
/// </summary>
internal struct BoundsRect {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int left;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int top;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int right;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int bottom;

    public BoundsRect(int l, int t, int r, int b) {
        left = l;
        top = t;
        right = r;
        bottom = b;
    }

    /// <summary>
    /// Left 10 and right 30 give width 20; right less than left gives a negative width.
    /// </summary>
    public int GetWidth() { return right - left; }
    public int GetHeight() { return bottom - top; }

    public System.Drawing.Point GetLocation()
    {
        return new System.Drawing.Point(left, top);
    }

    public System.Drawing.Size GetSize()
    {
        return new System.Drawing.Size(GetWidth(), GetHeight());
    }

    public override string ToString() {
        // Doubled braces print literal braces, giving text such as {Location={X=1,Y=2},
        // Size={Width=3,Height=4}}.
        return string.Format("{{Location={0}, Size={1}}}", GetLocation(), GetSize());
    }

    public static implicit operator System.Drawing.Rectangle(BoundsRect r) {
        // FromLTRB turns the edges into location plus width and height.
        return System.Drawing.Rectangle.FromLTRB(r.left, r.top, r.right, r.bottom);
    }

    public static implicit operator System.Drawing.RectangleF(BoundsRect r) {
        return System.Drawing.RectangleF.FromLTRB(r.left, r.top, r.right, r.bottom);
    }

    public static implicit operator System.Drawing.Size(BoundsRect r) {
        return new System.Drawing.Size(r.right - r.left, r.bottom - r.top);
    }

    /// <summary>
    /// Right and Bottom are X+Width and Y+Height, so converting back to Rectangle gives the same
    /// edges.
    /// </summary>
    public static explicit operator BoundsRect(System.Drawing.Rectangle r) {
        BoundsRect p = new BoundsRect();
        p.left = r.Left;
        p.right = r.Right;
        p.top = r.Top;
        p.bottom = r.Bottom;
        return p;
    }
}
