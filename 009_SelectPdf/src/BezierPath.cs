/*
 * Builds a vector path as two parallel lists, one of points and one of System.Drawing
 * PathPointType bytes, so index i of each describes the same vertex. Every shape method turns its
 * geometry into a flat list of x,y floats and passes it to AddPoints. AddPoints decides how the
 * first point joins the current figure from the startNewFigure and appendingCurve flags, and the
 * remaining points get the shape's own type. StartFigure and CloseFigure only change that flag or
 * OR the CloseSubpath bit onto the last type, so the order of calls decides which points join.
 * Render hands the finished path to a PageCanvas, and GetBounds measures it over every stored
 * point.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>
/// Represents a path, a sequence of connected lines and curves.
/// </summary>
public sealed class BezierPath : BaseTargetResolver
{
    /// <summary>
    /// Vertices in insertion order, created by EnsurePoints, so the list stays null until the first
    /// point is added.
    /// </summary>
    private List<PointF> points;
    /// <summary>
    /// PathPointType values stored as bytes, kept the same length as points; CloseSubpath is ORed
    /// onto an existing entry rather than added as a new one.
    /// </summary>
    private List<byte> pointTypes;
    private FillMode2 lineStyle;
    /// <summary>
    /// While true, a first point that differs from the current point joins as a Bezier point
    /// instead of a Line point; AddCurves sets it around its AddPoints calls.
    /// </summary>
    private bool appendingCurve;
    /// <summary>
    /// Read by CloseFigures, where it allows the final figure to be closed.
    /// </summary>
    internal bool isClosed;
    /// <summary>
    /// True at construction so the very first point added becomes a Start point; cleared once a
    /// Start point is written.
    /// </summary>
    private bool startNewFigure = true;
    public BezierPath()
    {
    }
    public BezierPath(PointF[] pathPoints, byte[] types)
    {
        AddPathData(pathPoints, types);
    }
    public BezierPath(Pen2 pen) : base(pen)
    {
    }
    public BezierPath(CloneableNode brush) : base(brush)
    {
    }
    public BezierPath(CloneableNode brush, FillMode2 style) : this(brush)
    {
        SetLineStyle(style);
    }
    public BezierPath(Pen2 pen, PointF[] pathPoints, byte[] types) : base(pen)
    {
        AddPathData(pathPoints, types);
    }
    public BezierPath(CloneableNode brush, FillMode2 style, PointF[] pathPoints, byte[] types) : base(brush)
    {
        AddPathData(pathPoints, types);
        SetLineStyle(style);
    }
    public BezierPath(Pen2 pen, CloneableNode brush, FillMode2 style) : base(pen, brush)
    {
        SetLineStyle(style);
    }
    public FillMode2 GetLineStyle()
    {
        return lineStyle;
    }
    public void SetLineStyle(FillMode2 style)
    {
        lineStyle = style;
    }
    public PointF[] GetPoints()
    {
        return EnsurePoints().ToArray();
    }
    public byte[] GetPointTypes()
    {
        return EnsurePointTypes().ToArray();
    }
    public int GetPointCount()
    {
        int count = 0;
        if (points != null)
        {
            count = points.Count;
        }
        return count;
    }
    public PointF GetCurrentPoint()
    {
        return GetLastPoint();
    }
    internal List<PointF> EnsurePoints()
    {
        if (points == null)
        {
            points = new List<PointF>();
        }
        return points;
    }
    internal List<byte> EnsurePointTypes()
    {
        if (pointTypes == null)
        {
            pointTypes = new List<byte>();
        }
        return pointTypes;
    }
    public void AddArc(RectangleF rect, float startAngle, float sweepAngle)
    {
        AddArc(rect.X, rect.Y, rect.Width, rect.Height, startAngle, sweepAngle);
    }
    public void AddArc(float x, float y, float width, float height, float startAngle, float sweepAngle)
    {
        // The arc's bounding box is passed as two corners, top-left and bottom-right, not as
        // origin and size.
        List<float[]> segments = PageCanvas.ComputeArcBezierPoints(x, y, x + width, y + height, startAngle, sweepAngle);
        List<float> coordinates = new List<float>(8);
        for (int index = 0; index < segments.Count; index++)
        {
            float[] segment = segments[index];
            // One list is refilled for each segment so AddPoints sees that segment on its own;
            // when a segment begins where the previous one ended, that first point equals the
            // current point and is dropped, so joined segments share one vertex.
            coordinates.Clear();
            coordinates.AddRange(segment);
            AddPoints(coordinates, PathPointType.Bezier);
        }
    }
    public void AddBezier(PointF start, PointF control1, PointF control2, PointF end)
    {
        AddBezier(start.X, start.Y, control1.X, control1.Y, control2.X, control2.Y, end.X, end.Y);
    }
    public void AddBezier(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4)
    {
        List<float> coordinates = new List<float>(8);
        coordinates.Add(x1);
        coordinates.Add(y1);
        coordinates.Add(x2);
        coordinates.Add(y2);
        coordinates.Add(x3);
        coordinates.Add(y3);
        coordinates.Add(x4);
        coordinates.Add(y4);
        // Only the first point goes through the join rules; the two control points and the end
        // point are stored as Bezier.
        AddPoints(coordinates, PathPointType.Bezier);
    }
    internal void AddCurves(List<PointF> curvePoints)
    {
        List<float> coordinates = new List<float>();
        int pending = 0;
        for (int index = 0; index < curvePoints.Count; index++)
        {
            coordinates.Add(curvePoints[index].X);
            coordinates.Add(curvePoints[index].Y);
            pending++;
            if (pending == 4)
            {
                appendingCurve = true;
                AddPoints(coordinates, PathPointType.Bezier);
                coordinates = new List<float>();
                pending = 0;
                appendingCurve = false;
            }
        }
        // The collected coordinates are flushed with appendingCurve set, so a first point away
        // from the current point joins as a Bezier point rather than a Line.
        if (coordinates.Count > 0)
        {
            appendingCurve = true;
            AddPoints(coordinates, PathPointType.Bezier);
            appendingCurve = false;
        }
    }
    public void AddEllipse(RectangleF rect)
    {
        AddEllipse(rect.X, rect.Y, rect.Width, rect.Height);
    }
    public void AddEllipse(float x, float y, float width, float height)
    {
        // Forcing a new figure keeps the ellipse from being joined to earlier points by a
        // connecting line, and CloseFigure below marks its last point as closing.
        StartFigure();
        AddArc(x, y, width, height, 0, 360);
        CloseFigure();
    }
    public void AddLine(PointF start, PointF end)
    {
        AddLine(start.X, start.Y, end.X, end.Y);
    }
    /// <summary>
    /// If the start differs from the current point and no new figure is pending, a Line point
    /// reaches it: AddLine(0,0,10,0) then AddLine(20,0,30,0) stores Start(0,0), Line(10,0),
    /// Line(20,0), Line(30,0).
    /// </summary>
    public void AddLine(float x1, float y1, float x2, float y2)
    {
        List<float> coordinates = new List<float>(4);
        coordinates.Add(x1);
        coordinates.Add(y1);
        coordinates.Add(x2);
        coordinates.Add(y2);
        AddPoints(coordinates, PathPointType.Line);
    }
    /// <summary>
    /// The other path's points and types are copied verbatim, so its Start and CloseSubpath markers
    /// are kept and no join line is added; this path's startNewFigure flag is left unchanged.
    /// </summary>
    public void AddPath(BezierPath path)
    {
        AddPathData(path.GetPoints(), path.GetPointTypes());
    }
    public void AddPathData(PointF[] pathPoints, byte[] types)
    {
        if (pathPoints == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624459));
        }
        if (types == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624576));
        }
        // The two arrays are appended side by side, so their lengths must match; the type bytes
        // themselves are not checked.
        if (pathPoints.Length != types.Length)
        {
            throw new ArgumentException(StringResolver.Decode(-75624545));
        }
        EnsurePoints().AddRange(pathPoints);
        EnsurePointTypes().AddRange(types);
    }
    public void AddPie(RectangleF rect, float startAngle, float sweepAngle)
    {
        AddPie(rect.X, rect.Y, rect.Width, rect.Height, startAngle, sweepAngle);
    }
    public void AddPie(float x, float y, float width, float height, float startAngle, float sweepAngle)
    {
        StartFigure();
        AddArc(x, y, width, height, startAngle, sweepAngle);
        // After the arc comes a Line to the ellipse centre; CloseFigure then closes back to the
        // arc's start, which gives the two straight edges of the wedge.
        AddPoint(new PointF(x + width / 2, y + height / 2), PathPointType.Line);
        CloseFigure();
    }
    public void AddPolygon(PointF[] polygon)
    {
        List<float> coordinates = new List<float>(polygon.Length * 2);
        StartFigure();
        foreach (PointF point in polygon)
        {
            coordinates.Add(point.X);
            coordinates.Add(point.Y);
        }
        // All vertices go in one call, so the first becomes Start and the rest Line; an empty
        // polygon adds nothing, and the CloseFigure that follows then marks whichever point was
        // last before it.
        AddPoints(coordinates, PathPointType.Line);
        CloseFigure();
    }
    public void AddRectangle(RectangleF rect)
    {
        AddRectangle(rect.X, rect.Y, rect.Width, rect.Height);
    }
    public void AddRectangle(float x, float y, float width, float height)
    {
        List<float> coordinates = new List<float>();
        StartFigure();
        coordinates.Add(x);
        coordinates.Add(y);
        coordinates.Add(x + width);
        coordinates.Add(y);
        coordinates.Add(x + width);
        coordinates.Add(y + height);
        coordinates.Add(x);
        coordinates.Add(y + height);
        // Corners run top-left, top-right, bottom-right, bottom-left; the fourth edge back to the
        // top-left comes from the CloseSubpath mark that CloseFigure sets.
        AddPoints(coordinates, PathPointType.Line);
        CloseFigure();
    }
    public void StartFigure()
    {
        // No point is added; the flag only makes the next added point a Start point.
        startNewFigure = true;
    }
    public void CloseFigure()
    {
        // On an empty path there is nothing to mark, so only the new-figure flag is set.
        if (GetPointCount() > 0)
        {
            MarkCloseSubpath(GetPointCount() - 1);
        }
        StartFigure();
    }
    public void CloseFigures()
    {
        int index;
        bool closed;
        int count;
        PathPointType type;
        // Index 0 is read directly, so the path must hold at least one point.
        PointF first = GetPoints()[0];
        for (index = 0, count = pointTypes.Count; index < count; index++)
        {
            type = (PathPointType) EnsurePointTypes()[index];
            closed = false;
            // A Start point after the first means the previous point ended a figure, so that point
            // is marked as closing; every figure but the last is closed this way.
            if (index != 0 && type == PathPointType.Start)
            {
                MarkCloseSubpath(index - 1);
                closed = true;
            }
            else if (index == pointTypes.Count - 1 && !closed && isClosed && first.X == GetPoints()[index].X)
            {
                // The final point is closed only when isClosed is set and its X equals the first
                // point's X; a first point (5,0) with a last point (5,9) qualifies, while (6,0)
                // does not.
                MarkCloseSubpath(index);
            }
        }
    }
    public PointF GetLastPoint()
    {
        // When the path has no points the result is PointF.Empty, that is (0,0).
        PointF last = PointF.Empty;
        int count = GetPointCount();
        if (count > 0)
        {
            if (points != null)
            {
                last = points[count - 1];
            }
        }
        return last;
    }
    internal void AddLines(PointF[] linePoints)
    {
        PointF previous = linePoints[0];
        // A single point is added straight as a Line point, bypassing the Start and join rules of
        // AddPoints; an empty array throws on the read above.
        if (linePoints.Length == 1)
        {
            AddPoint(linePoints[0], PathPointType.Line);
            return;
        }
        // Each AddLine after the first starts at the point the previous one ended on, which
        // AddPoints drops as equal to the current point, so A,B,C is stored as A, B, C rather than
        // A, B, B, C.
        for (int index = 1; index < linePoints.Length; index++)
        {
            PointF current = linePoints[index];
            AddLine(previous, current);
            previous = current;
        }
    }
    internal void Scale(float scaleX, float scaleY)
    {
        // A new list of scaled points replaces the old one; the point types are untouched, so the
        // figure structure stays the same.
        List<PointF> scaled = new List<PointF>(points.Count);
        for (int index = 0; index < points.Count; index++)
        {
            PointF point = points[index];
            scaled.Add(new PointF(point.X * scaleX, point.Y * scaleY));
        }
        points = scaled;
    }
    internal void AddBeziers(PointF[] bezierPoints)
    {
        if (bezierPoints == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624640));
        }
        if (bezierPoints.Length < 4)
        {
            throw new ArgumentException(StringResolver.Decode(-75603343), StringResolver.Decode(-75624609));
        }
        int index;
        PointF start, end;
        // Each cubic after the first shares its start with the previous end, so it needs three
        // more points: 7 points give 2 curves, and with 6 points the last 2 are ignored.
        int pointsPerSegment = 3;
        index = 0;
        start = bezierPoints[index];
        index++;
        while (true)
        {
            if (index + pointsPerSegment > bezierPoints.Length)
            {
                break;
            }
            PointF control1 = bezierPoints[index];
            index++;
            PointF control2 = bezierPoints[index];
            index++;
            end = bezierPoints[index];
            index++;
            AddBezier(start, control1, control2, end);
            start = end;
        }
    }
    protected override RectangleF GetBounds()
    {
        PointF[] pathPoints = GetPoints();
        float minX, minY;
        int index;
        float maxX, maxY;
        RectangleF bounds = RectangleF.Empty;
        // Bounds cover every stored point, Bezier control points included, so a curved path can
        // get a box larger than its drawn outline; an empty path yields RectangleF.Empty.
        if (pathPoints.Length != 0)
        {
            minX = pathPoints[0].X;
            maxX = pathPoints[0].X;
            minY = pathPoints[0].Y;
            maxY = pathPoints[0].Y;
            for (index = 1; index < pathPoints.Length; index++)
            {
                PointF point = pathPoints[index];
                minX = Math.Min(point.X, minX);
                maxX = Math.Max(point.X, maxX);
                minY = Math.Min(point.Y, minY);
                maxY = Math.Max(point.Y, maxY);
            }
            bounds = new RectangleF(minX, minY, maxX - minX, maxY - minY);
        }
        return bounds;
    }
    protected override void Render(PageCanvas canvas)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624598));
        }
        // When the path carries a tag element, the canvas receives that element, a label-writing
        // handler and a label before painting, so the paint call can emit them.
        if (GetTagElement() != null)
        {
            canvas.SetCurrentElement(GetTagElement());
            canvas.AddElementHandler(new PageCanvas.ElementHandler(canvas.WriteElementLabel));
            canvas.SetCurrentLabel(StringResolver.Decode(-75759376));
        }
        canvas.PaintPath(ResolveTarget(), Owner(), this);
    }
    private void AddPoints(List<float> coordinates, PathPointType type)
    {
        AddPoints(coordinates, type, 0, coordinates.Count);
    }
    private void AddPoints(List<float> coordinates, PathPointType type, int start, int end)
    {
        // start and end are indices into the float list, two floats per point, so the span between
        // them has to be even.
        for (int index = start; index < end; index += 2)
        {
            PointF point = new PointF(coordinates[index], coordinates[index + 1]);
            if (index == start)
            {
                // The first point of each call is the join point: it opens a figure when the path
                // is empty or a new figure is pending, otherwise it links to the current point by
                // a Line (or Bezier while appendingCurve), and it is dropped when it equals the
                // current point.
                if (GetPointCount() <= 0 || startNewFigure)
                {
                    AddPoint(point, PathPointType.Start);
                    startNewFigure = false;
                }
                else if (point != GetCurrentPoint() && !appendingCurve)
                {
                    AddPoint(point, PathPointType.Line);
                }
                else if (point != GetCurrentPoint())
                {
                    AddPoint(point, PathPointType.Bezier);
                }
            }
            else
            {
                AddPoint(point, type);
            }
        }
    }
    private void AddPoint(PointF point, PathPointType type)
    {
        EnsurePoints().Add(point);
        EnsurePointTypes().Add((byte) type);
    }
    private void MarkCloseSubpath(int index)
    {
        if (index < 0)
        {
            throw new IndexOutOfRangeException();
        }
        PathPointType type = (PathPointType) EnsurePointTypes()[index];
        // CloseSubpath is a flag bit, so ORing keeps the point's own type: a Line byte stays Line
        // but now also closes its figure.
        type |= PathPointType.CloseSubpath;
        EnsurePointTypes()[index] = (byte) type;
    }
}
