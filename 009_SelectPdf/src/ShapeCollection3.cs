/*
 * Holds a list of RenderState shapes together with a FillRule and an AffineTransform. It can build
 * a rectangular outline from bounds, clone itself shape by shape, and compute the axis-aligned box
 * around every stored point. The box covers each shape's start point, each line end and the three
 * points of each curve.
 */
using System.Collections.Generic;

internal sealed class ShapeCollection3
{
    private List<RenderState> shapes;
    private FillRule style;
    private AffineTransform theme;
    public ShapeCollection3()
    {
        // A new collection starts with an empty shape list, an identity transform and the default
        // FillRule.
        this.Shapes(new List<RenderState>());
        this.Theme(AffineTransform.Identity());
    }

    public List<RenderState> Shapes()
    {
        return this.shapes;
    }

    public void Shapes(List<RenderState> value)
    {
        this.shapes = value;
    }

    public FillRule Style()
    {
        return this.style;
    }

    public void Style(FillRule value)
    {
        this.style = value;
    }

    public AffineTransform Theme()
    {
        return this.theme;
    }

    public void Theme(AffineTransform value)
    {
        this.theme = value;
    }

    public bool IsEmpty()
    {
        // A null list and an empty list both count as empty.
        if (this.Shapes() == null)
        {
            return true;
        }
        return this.Shapes().Count == 0;
    }

    /// <summary>
    /// Builds one shape that starts at (Left, Top) and adds segments to (Right, Top), (Right,
    /// Bottom) and (Left, Bottom). The edge back to the start is not added as a segment. Example:
    /// bounds 0,0 to 10,5 give the points (0,0), (10,0), (10,5), (0,5).
    /// </summary>
    internal static ShapeCollection3 FromBounds(DoubleRect bounds)
    {
        ShapeCollection3 collection = new ShapeCollection3();
        RenderState shape = new RenderState();
        shape.SetStyle(new PointD(bounds.Left(), bounds.Top()));
        shape.SetIsEnabled(true);
        shape.SetIsLocked(true);
        LineSegment topEdge = new LineSegment();
        topEdge.SetState(new PointD(bounds.Right(), bounds.Top()));
        shape.GetItems().Add(topEdge);
        LineSegment rightEdge = new LineSegment();
        rightEdge.SetState(new PointD(bounds.Right(), bounds.Bottom()));
        shape.GetItems().Add(rightEdge);
        LineSegment bottomEdge = new LineSegment();
        bottomEdge.SetState(new PointD(bounds.Left(), bounds.Bottom()));
        shape.GetItems().Add(bottomEdge);
        collection.Shapes().Add(shape);
        return collection;
    }

    /// <summary>
    /// Widens the running box so it includes the point.
    /// </summary>
    private static void ExtendBounds(PointD point, ref double minX, ref double maxX, ref double minY, ref double maxY)
    {
        double x = point.GetX();
        minX = System.Math.Min(x, minX);
        maxX = System.Math.Max(point.GetX(), maxX);
        minY = System.Math.Min(point.GetY(), minY);
        maxY = System.Math.Max(point.GetY(), maxY);
    }

    public ShapeCollection3 Clone()
    {
        // Shapes are copied through RenderState.Clone, while the fill rule and transform are
        // assigned directly.
        ShapeCollection3 copy = new ShapeCollection3();
        copy.Style(this.Style());
        copy.Theme(this.Theme());
        foreach (RenderState shape in this.Shapes())
        {
            copy.Shapes().Add(shape.Clone());
        }
        return copy;
    }

    public DoubleRect GetBounds()
    {
        // Starting from infinities means an empty collection returns a box from (+∞, +∞) to (−∞,
        // −∞).
        double minX = double.PositiveInfinity;
        double minY = double.PositiveInfinity;
        double maxX = double.NegativeInfinity;
        double maxY = double.NegativeInfinity;
        foreach (RenderState shape in this.Shapes())
        {
            ExtendBounds(shape.GetStyle(), ref minX, ref maxX, ref minY, ref maxY);
            foreach (ExpressionNode node in shape.GetItems())
            {
                // Node types other than line segments and curves do not affect the box.
                if (node is LineSegment segment)
                {
                    ExtendBounds(segment.GetState(), ref minX, ref maxX, ref minY, ref maxY);
                }
                else if (node is BorderStyles curve)
                {
                    ExtendBounds(curve.Primary(), ref minX, ref maxX, ref minY, ref maxY);
                    ExtendBounds(curve.Secondary(), ref minX, ref maxX, ref minY, ref maxY);
                    ExtendBounds(curve.Tertiary(), ref minX, ref maxX, ref minY, ref maxY);
                }
            }
        }
        return new DoubleRect(new PointD(minX, minY), new PointD(maxX, maxY));
    }
}
