/*
 * Converts glyph outline coordinates from font units to scaled PDF units and rebuilds outlines as
 * path elements. ToUnits is the single scaling rule; ToPointF also negates Y, while ScalePoint
 * keeps the sign and truncates to integers. ScaleElement picks by the font's storage kind:
 * TrueType outlines are rebuilt here, one element set per point list, OpenType goes to the
 * placeholder, and other kinds leave the node unchanged.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>Helper for PDF coords measurement unit conversion and path to PDF path conversion.</summary>
internal sealed class PointConverter
{
    private readonly FontBase2 font;

    public PointConverter(FontBase2 font)
    {
        this.font = font;
    }

    public void ScaleNode(RenderSettings2 node, double resolution)
    {
        // The footer block's alfi value is truncated to int before scaling.
        node.SetOpacity(this.ScaleInt((int)this.font.GetFooterBlock().alfi(node.GetPriority()), resolution));
    }

    public double ScaleInt(int size, double resolution)
    {
        return this.ToUnits((double)size, resolution);
    }

    public double ToUnits(double size, double resolution)
    {
        // The two 72s cancel, so the result is size × resolution / njv(); for example, size 1024,
        // resolution 12 and njv() 2048 give 6.
        return size * 72d * resolution / (72d * this.font.__nb278072b68defe6c595c267d().njv());
    }

    public PointF ToPointF(Point src, double resolution)
    {
        double y;
        double x = this.ScaleInt(src.X, resolution);
        y = this.ScaleInt(src.Y, resolution);
        return new PointF((float) x, (float) -y);
    }

    public Point ScalePoint(Point src, double resolution)
    {
        double y;
        double x = this.ScaleInt(src.X, resolution);
        y = this.ScaleInt(src.Y, resolution);
        // The casts truncate toward zero, so 6.9 becomes 6 and -6.9 becomes -6; Y keeps its sign.
        return new Point((int) x, (int) y);
    }

    public void ScaleElement(RenderSettings2 annotationSetJoiner, double resolution)
    {
        PathKind currentDocPermLevel = this.font.GetStorageKind();
        if (currentDocPermLevel == PathKind.TrueType)
        {
            this.BuildTrueTypePaths(annotationSetJoiner, resolution);
        }
        else if (currentDocPermLevel == PathKind.OpenType)
        {
            this.ReadScaledTable(annotationSetJoiner, resolution);
        }
    }

    private ElementSet2 BuildElementSet(LayoutSlot[] segList, double resolution)
    {
        ElementSet2 currentPath = new ElementSet2();
        // segList needs at least one entry; its first point starts the element set.
        currentPath.SetSettings((PointD)this.ToPointF((Point)segList[0].Bounds(), resolution));
        for (int s = 1; s < segList.Length; s++)
        {
            LayoutSlot segment = segList[s];

            // IsOddLevel points are added alone. Other points are paired either with a following
            // IsOddLevel point, which is then skipped, or with the midpoint to the next point. The
            // modulo wraps the last point onto the first, closing the contour.
            if (segment.IsOddLevel())
            {
                //add new point to curve
                currentPath.GetItems().Add(CreateSlotHolder(this.ToPointF((Point)segment.Bounds(), resolution)));
            }
            else if (segList[(s + 1) % segList.Length].IsOddLevel())
            {
                //curve third point (also adds the middle point to complete the Bezier)
                currentPath.GetItems().Add(CreatePointPair(this.ToPointF((Point)segment.Bounds(), resolution), this.ToPointF((Point)segList[(s + 1) % segList.Length].Bounds(), resolution)));
                s++;
            }
            else
            {
                //curve first point (adds middle point of line segment)
                currentPath.GetItems().Add(CreatePointPair(this.ToPointF((Point)segment.Bounds(), resolution), this.ToPointF(MidPoint((Point)segment.Bounds(), (Point)segList[(s + 1) % segList.Length].Bounds()), resolution)));
            }
        }
        currentPath.SetIsLocked(true);
        currentPath.SetIsVisible(true);
        return currentPath;
    }

    private void ReadScaledTable(RenderSettings2 annotationSetJoiner, double resolution)
    {
        this.font.GetPlaceholder().ReadTableScaled(annotationSetJoiner, resolution);
    }

    private void BuildTrueTypePaths(RenderSettings2 annotationSetJoiner, double resolution)
    {
        // A fresh ItemList3 replaces any earlier style, so repeated calls do not pile up element
        // sets.
        annotationSetJoiner.SetStyle(new ItemList3());
        foreach (LayoutSlot[] segList in this.font.CreateEntry(annotationSetJoiner.GetPriority()).__n98ef45b8d6ccb8926656cbb6())
        {
            annotationSetJoiner.GetStyle().Add(this.BuildElementSet(segList, resolution));
        }
    }

    private static Point MidPoint(Point startPoint, Point endPoint)
    {
        // Integer division truncates, so (3,5) and (4,8) give (3,6); the midpoint is taken in font
        // units, before scaling.
        return new Point((startPoint.X + endPoint.X) / 2, (startPoint.Y + endPoint.Y) / 2);
    }

    private static SlotHolder CreateSlotHolder(PointF ptF)
    {
        SlotHolder temp = new SlotHolder();
        temp.SetSlot((PointD)ptF);
        return temp;
    }

    private static PointPair CreatePointPair(PointF strPt, PointF endPt)
    {
        PointPair temp = new PointPair();
        temp.Start((PointD)strPt);
        temp.End((PointD)endPt);
        return temp;
    }
}
