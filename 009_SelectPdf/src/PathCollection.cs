using System.Collections.Generic;

/// <summary>
/// The brush field holds the StrokeInfo and the pen field holds the AffineMatrix2 returned as the
/// fill.
/// </summary>
internal sealed class PathCollection
{
    private List<ElementSet2> path;

    private StrokeInfo brush;

    private AffineMatrix2 pen;

    public PathCollection()
    {
        // A new collection has an empty path list, an identity matrix and a null stroke.
        this.SetPaths(new List<ElementSet2>());
        this.SetFill(AffineMatrix2.Identity());
    }

    public List<ElementSet2> GetPaths()
    {
        return this.path;
    }

    public void SetPaths(List<ElementSet2> v)
    {
        this.path = v;
    }

    public StrokeInfo GetStroke()
    {
        return this.brush;
    }

    public void SetStroke(StrokeInfo v)
    {
        this.brush = v;
    }

    public AffineMatrix2 GetFill()
    {
        return this.pen;
    }

    public void SetFill(AffineMatrix2 v)
    {
        this.pen = v;
    }

    public bool IsEmpty()
    {
        // A null path list counts as empty, just like a list with no entries.
        if (this.GetPaths() != null)
        {
            return this.GetPaths().Count == 0;
        }

        return true;
    }

    /// <summary>
    /// Builds one path that starts at (Left, Top) and adds line slots to the top-right,
    /// bottom-right and bottom-left corners. For left 0, top 0, right 10, bottom 5 the points are
    /// (0,0), (10,0), (10,5), (0,5); no slot leads back to the start.
    /// </summary>
    internal static PathCollection CreateRectangle(DoubleRect a)
    {
        var of = new ElementSet2();
        of.SetSettings(new PointD(a.Left(), a.Top()));
        of.SetIsLocked(true);
        of.SetIsVisible(true);

        SlotHolder topRight = new SlotHolder();
        topRight.SetSlot(new PointD(a.Right(), a.Top()));
        of.GetItems().Add(topRight);

        SlotHolder bottomRight = new SlotHolder();
        bottomRight.SetSlot(new PointD(a.Right(), a.Bottom()));
        of.GetItems().Add(bottomRight);

        SlotHolder bottomLeft = new SlotHolder();
        bottomLeft.SetSlot(new PointD(a.Left(), a.Bottom()));
        of.GetItems().Add(bottomLeft);

        PathCollection path = new PathCollection();
        path.GetPaths().Add(of);

        return path;
    }

    private static void ExpandBounds(PointD p, ref double x1, ref double x2, ref double y1, ref double y2)
    {
        x1 = System.Math.Min(p.GetX(), x1);
        x2 = System.Math.Max(p.GetX(), x2);
        y1 = System.Math.Min(p.GetY(), y1);
        y2 = System.Math.Max(p.GetY(), y2);
    }

    /// <summary>
    /// The stroke and matrix are assigned as they are; only the paths are cloned, one by one.
    /// </summary>
    public PathCollection Clone()
    {
        PathCollection c = new PathCollection();
        c.SetStroke(this.GetStroke());
        c.SetFill(this.GetFill());
        foreach (ElementSet2 i in this.GetPaths())
        {
            ElementSet2 path = i;
            c.GetPaths().Add(path.Clone());
        }

        return c;
    }

    /// <summary>
    /// A curve contributes its start, middle and end points, so the box can be larger than the
    /// drawn curve; item types other than lines and curves are ignored.
    /// </summary>
    public DoubleRect GetBounds()
    {
        double x1 = double.PositiveInfinity;
        double y1 = double.PositiveInfinity;
        double x2 = double.NegativeInfinity;
        double y2 = double.NegativeInfinity;
        foreach (ElementSet2 i in this.GetPaths())
        {
            ElementSet2 path = i;
            ExpandBounds(path.GetSettings(), ref x1, ref x2, ref y1, ref y2);
            foreach (PathItem item in path.GetItems())
            {
                if (item is SlotHolder line)
                {
                    ExpandBounds(line.GetSlot(), ref x1, ref x2, ref y1, ref y2);
                }
                else
                {
                    if (item is PointTriple curve)
                    {
                        ExpandBounds(curve.GetStartPoint(), ref x1, ref x2, ref y1, ref y2);
                        ExpandBounds(curve.GetMidPoint(), ref x1, ref x2, ref y1, ref y2);
                        ExpandBounds(curve.GetEndPoint(), ref x1, ref x2, ref y1, ref y2);
                    }
                }
            }
        }

        // With no paths, the result runs from positive infinity to negative infinity on both axes.
        return new DoubleRect(new PointD(x1, y1), new PointD(x2, y2));
    }
}
