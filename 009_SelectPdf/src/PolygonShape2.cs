/*
 * Holds a polygon's vertices in a list, computes the box around them and paints them onto a page
 * canvas. Every public constructor rejects a null array and copies it in through SetPoints.
 * GetPoints returns a new array on each call, and the count and bounds are both read from that
 * copy.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal sealed class PolygonShape2 : BaseTargetResolver
{
    /// <summary>
    /// Never left null after construction: the private constructor creates it empty, and SetPoints
    /// creates it if needed.
    /// </summary>
    private List<PointF> points;

    public PolygonShape2(PointF[] points)
    {
        if (points == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625427));
        }
        SetPoints(points);
    }

    public PolygonShape2(Pen2 pen, PointF[] points) : base(pen)
    {
        if (points == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625416));
        }
        SetPoints(points);
    }

    public PolygonShape2(CloneableNode brush, PointF[] points) : base(brush)
    {
        if (points == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625417));
        }
        SetPoints(points);
    }

    public PolygonShape2(Pen2 pen, CloneableNode brush, PointF[] points) : base(pen, brush)
    {
        if (points == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625022));
        }
        SetPoints(points);
    }

    private PolygonShape2()
    {
        points = new List<PointF>();
    }

    public PointF[] GetPoints()
    {
        if (points == null)
        {
            points = new List<PointF>();
        }
        return points.ToArray();
    }

    /// <summary>
    /// Replaces all earlier points with a copy of the array's contents, keeping the same list
    /// object.
    /// </summary>
    public void SetPoints(PointF[] value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624999));
        }
        if (points == null)
        {
            points = new List<PointF>();
        }
        points.Clear();
        points.AddRange(value);
    }

    public int GetPointCount()
    {
        return GetPoints().Length;
    }

    /// <summary>
    /// Appends after the existing points, using the list that every constructor has already
    /// created.
    /// </summary>
    public void AddPoint(PointF point)
    {
        points.Add(point);
    }

    /// <summary>
    /// Points (2,5), (6,1) and (4,3) give X 2..6 and Y 1..5, so the box is (2,1,4,4). A single
    /// point gives a zero-size box at that point, and no points give RectangleF.Empty.
    /// </summary>
    protected override RectangleF GetBounds()
    {
        RectangleF result = RectangleF.Empty;
        if (GetPoints().Length != 0)
        {
            PointF[] array = GetPoints();
            float num = array[0].X;
            float num2 = array[0].X;
            float num3 = array[0].Y;
            float num4 = array[0].Y;
            for (int i = 1; i < array.Length; i++)
            {
                PointF pointF = array[i];
                num = Math.Min(num, pointF.X);
                num2 = Math.Max(num2, pointF.X);
                num3 = Math.Min(num3, pointF.Y);
                num4 = Math.Max(num4, pointF.Y);
            }
            result = new RectangleF(num, num3, num2 - num, num4 - num3);
        }
        return result;
    }

    protected override void Render(PageCanvas canvas)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624982));
        }
        // The element is made current before painting, so the polyline is drawn while it is set.
        if (TagElement() != null)
        {
            canvas.SetCurrentElement(TagElement());
        }
        canvas.PaintPolyline(ResolveTarget(), Owner(), GetPoints());
    }
}
