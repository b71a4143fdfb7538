/*
 * Builds a curved-line annotation from point segments and draws it. Points arrive as a flat x,y
 * list or as a list of such lists; Draw merges them into segments, writes them under "path", and
 * recomputes the bounds from a tension-1 cardinal spline. It then strokes each segment into a
 * form, which is used one way when the shape is locked and another when it is not. The pen width,
 * line style and dash setters only record entries in borderAttributes, and those entries reach the
 * output through WriteBorderEntries. GetControlPoints and SolveFirstControlPoints compute Bezier
 * control points for a smooth spline through given knots.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;

internal sealed class CurveShape : ContentElement
{
    /// <summary>
    /// Flat list of alternating x and y values; the first UpdatePath after it is set copies it into
    /// segments at index 0.
    /// </summary>
    private List<float> pathPoints;
    /// <summary>
    /// Never reset in this class, so only the first pathPoints list present at an UpdatePath call
    /// is copied into segments.
    /// </summary>
    private bool pathPointsInserted;
    /// <summary>
    /// Each inner list is one segment of alternating x,y values; odd-length segments are skipped
    /// for bounds and drawing but are still written to the "path" entry.
    /// </summary>
    private List<List<float>> segments;
    private int[] dashPattern;
    private BorderStyle3 lineStyle;
    /// <summary>
    /// Collects the miter, style and dash entries set by the setters; WriteBorderEntries adds
    /// "type" and stores it under "cloudyattrs".
    /// </summary>
    private PropertyBag3 borderAttributes = new PropertyBag3();
    /// <summary>
    /// Serves both as the stroke width and as the margin added around the computed bounds.
    /// </summary>
    private int penWidth = 1;
    /// <summary>
    /// When true, every UpdatePath recomputes the bounds from the segments; when false, the bounds
    /// are left as they were set.
    /// </summary>
    internal bool autoCompute = true;

    /// <summary>
    /// Stores the points as pathPoints only; they become the first segment on the first Draw.
    /// </summary>
    public CurveShape(RectangleF bounds, List<float> points)
        : base(bounds)
    {
        SetPoints(points); // Path points
    }

    internal CurveShape() { }

    public List<float> GetPoints()
    {
        return this.pathPoints;
    }

    public void SetPoints(List<float> pathPoints)
    {
        this.pathPoints = pathPoints;
    }

    /// <summary>
    /// Creates the list on first use, so UpdatePath and callers can always insert into it.
    /// </summary>
    public List<List<float>> GetSegments()
    {
        if (this.segments == null)
        {
            this.segments = new List<List<float>>();
        }

        return this.segments;
    }

    /// <summary>
    /// Replaces the whole segment list. pathPointsInserted keeps its value, so pathPoints inserted
    /// into the old list is not added to this one.
    /// </summary>
    public void SetPoints(List<List<float>> segments)
    {
        this.segments = segments;
    }

    public int GetPenWidth()
    {
        return this.penWidth;
    }

    /// <summary>
    /// Also records the width under "miter" in borderAttributes, which is written out only by
    /// WriteBorderEntries.
    /// </summary>
    public void SetPenWidth(int penWidth)
    {
        this.penWidth = penWidth;
        borderAttributes.SetEntry("miter", new NumericValue(this.penWidth));
    }

    public BorderStyle3 GetLineStyle()
    {
        return this.lineStyle;
    }

    /// <summary>
    /// Maps the style to a name under "style" in borderAttributes; a value matched by no branch
    /// leaves any earlier "style" entry unchanged.
    /// </summary>
    public void SetLineStyle(BorderStyle3 lineStyle)
    {
        this.lineStyle = lineStyle;

        if (this.lineStyle == BorderStyle3.Solid)
        {
            borderAttributes.SetEntry("style", new PdfName("style"));
        }
        else if (this.lineStyle == BorderStyle3.Inset)
        {
            borderAttributes.SetEntry("style", new PdfName("inset"));
        }
        else if (this.lineStyle == BorderStyle3.Dashed)
        {
            borderAttributes.SetEntry("style", new PdfName("dash"));
        }
        else if (this.lineStyle == BorderStyle3.Beveled)
        {
            borderAttributes.SetEntry("style", new PdfName("beveled"));
        }
        else if (this.lineStyle == BorderStyle3.Underline)
        {
            borderAttributes.SetEntry("style", new PdfName("underline"));
        }
    }

    public int[] GetDashPattern()
    {
        return this.dashPattern;
    }

    /// <summary>
    /// Stores the pattern and records it as an array under "dash" in borderAttributes.
    /// </summary>
    public void SetDashPattern(int[] dashPattern)
    {
        this.dashPattern = dashPattern;
        ObjectArray2 dashArrayxpdf = new ObjectArray2(this.dashPattern);
        borderAttributes.SetEntry("dash", dashArrayxpdf);
    }

    /// <summary>
    /// Created on the first call with true and cached in base.handleA, so later calls return the
    /// same collection; GetEndMarker does the same with false and base.handleB.
    /// </summary>
    public NodeCollection GetStartMarker()
    {
        if (base.handleA != null)
            return base.handleA;

        NodeCollection marker = base.handleA = new NodeCollection(this, true);
        return marker;
    }

    public NodeCollection GetEndMarker()
    {
        if (base.handleB != null)
            return base.handleB;

        NodeCollection marker = base.handleB = new NodeCollection(this, false);
        return marker;
    }

    /// <summary>
    /// Runs the base step first, then sets "opaque" to the name true in the properties.
    /// </summary>
    protected override void __n7baff8b3f8efde746a3d1825()
    {
        base.__n7baff8b3f8efde746a3d1825();
        base.GetProperties().SetEntry("opaque", new PdfName("true"));
    }

    /// <summary>
    /// Flattens all even-length segments, fits a tension-1 cardinal spline through them, takes its
    /// bounding box and widens it by the pen width. With no segments the bounds stay as they were.
    /// </summary>
    private void UpdateBounds()
    {
        if (this.segments != null && this.segments.Count > 0)
        {
            List<float> p = new List<float>();
            for (int i = 0; i < this.segments.Count; i++)
            {
                if (this.segments[i] != null && (this.segments[i].Count % 2) == 0)
                {
                    // Flatten all points
                    for (int j = 0; j < this.segments[i].Count; j++)
                    {
                        p.Add(this.segments[i][j]);
                    }
                }
            }

            // A single point gives no curve, so a second point one unit right and down is added;
            // for (5,5) the spline runs through (5,5) and (6,6).
            bool isLine = false;
            if (p.Count == 2)
            {
                isLine = true;
                p.Add(p[0] + 1);
                p.Add(p[1] + 1);
            }

            PointF[] inPointsForCurves = new PointF[p.Count / 2];
            int index = 0;
            for (int i = 0; i < p.Count; i += 2)
            {
                inPointsForCurves[index] = new PointF(p[i], p[i + 1]);
                index++;
            }

            // Sets the bounds from the spline's box; they are then read back through
            // __ncce2382315a208291b92788f for the widening below.
            using (GraphicsPath gp = new GraphicsPath())
            {
                gp.AddCurve(inPointsForCurves, 1);
                __n7baff8b3f8efde746a3d1825(gp.GetBounds());
            }


            // Left and top move out by one pen width, while width and height grow by three widths
            // for a curve and by two for the single-point case. For example, bounds (10,20,100,50)
            // with pen width 2 give (8,18,106,56) for a curve.
            int off = isLine ? 2 : 3;
            this.__n7baff8b3f8efde746a3d1825(new RectangleF((this.__ncce2382315a208291b92788f().X - (this.GetPenWidth())),
                (this.__ncce2382315a208291b92788f().Y) - (this.GetPenWidth()),
                (this.__ncce2382315a208291b92788f().Width + (off * this.GetPenWidth())),
                (this.__ncce2382315a208291b92788f().Height + (off * this.GetPenWidth()))));
        }
    }

    /// <summary>
    /// Computes the two inner control points of each cubic Bezier segment of a smooth spline
    /// through inPoints, so n+1 points give n start and n end control points. Throws for null input
    /// or for fewer than two points.
    /// </summary>
    private void GetControlPoints(PointF[] inPoints, out PointF[] startPoints, out PointF[] endPoints)
    {
        if (inPoints == null)
        {
            throw new ArgumentNullException("inPoints");
        }

        int i = inPoints.Length - 1;
        if (i < 1)
        {
            throw new ArgumentException("At least two inPoints needed.", "inPoints");
        }

        // With two points the segment is straight: the start control point lies one third of the
        // way and the end control point two thirds. For (0,0) and (3,6) these are (1,2) and (2,4).
        if (i == 1)
        {
            startPoints = new PointF[1];
            startPoints[0].X = (2 * inPoints[0].X + inPoints[1].X) / 3;
            startPoints[0].Y = (2 * inPoints[0].Y + inPoints[1].Y) / 3;

            endPoints = new PointF[1];
            endPoints[0].X = 2 * startPoints[0].X - inPoints[0].X;
            endPoints[0].Y = 2 * startPoints[0].Y - inPoints[0].Y;
            return;
        }

        // The right-hand side is p0 + 2p1 in the first row, 4p_k + 2p_(k+1) in inner rows and
        // (8p_(n-1) + p_n)/2 in the last row. The array is refilled for Y after X is solved;
        // SolveFirstControlPoints only reads its argument, so reusing it is harmless.
        var rhs = new double[i];
        // Assign rhs
        for (int curve_i = 1; curve_i < i - 1; ++curve_i)
        {
            rhs[curve_i] = 4 * inPoints[curve_i].X + 2 * inPoints[curve_i + 1].X;
        }

        rhs[0] = inPoints[0].X + 2 * inPoints[1].X;
        rhs[i - 1] = (8 * inPoints[i - 1].X + inPoints[i].X) / 2.0;

        var startValuesX = SolveFirstControlPoints(rhs);

        for (int curve_i = 1; curve_i < i - 1; ++curve_i)
        {
            rhs[curve_i] = 4 * inPoints[curve_i].Y + 2 * inPoints[curve_i + 1].Y;
        }

        rhs[0] = inPoints[0].Y + 2 * inPoints[1].Y;
        rhs[i - 1] = (8 * inPoints[i - 1].Y + inPoints[i].Y) / 2.0;

        var startValuesY = SolveFirstControlPoints(rhs);

        startPoints = new PointF[i];
        endPoints = new PointF[i];

        // Each end control point mirrors the next segment's start control point about the shared
        // knot (2p_(k+1) minus it), which keeps the joins smooth. The last segment instead uses
        // the midpoint of the final knot and its own start control point.
        for (int curve_i = 0; curve_i < i; ++curve_i)
        {
            startPoints[curve_i] = new PointF((Convert.ToSingle(startValuesX[curve_i])),
                                                (Convert.ToSingle(startValuesY[curve_i])));

            if (curve_i < i - 1)
            {
                endPoints[curve_i] = new PointF((Convert.ToSingle(2 * inPoints[curve_i + 1].X - startValuesX[curve_i + 1])),
                                                  (Convert.ToSingle(2 * inPoints[curve_i + 1].Y - startValuesY[curve_i + 1])));
            }
            else
            {
                endPoints[curve_i] = new PointF((Convert.ToSingle((inPoints[i].X + startValuesX[i - 1]) / 2.0)),
                                                  (Convert.ToSingle((inPoints[i].Y + startValuesY[i - 1]) / 2.0)));
            }
        }
    }

    /// <summary>
    /// Solves a tridiagonal system by a forward sweep and back substitution (Thomas algorithm). The
    /// system has ones beside the diagonal, and the diagonal is 2 in the first row, 4 in inner rows
    /// and 3.5 in the last. For a = [a0, a1]: result0 = a0/2, then b = 3.5 - 0.5 = 3 and result1 =
    /// (a1 - a0/2)/3, and back substitution subtracts 0.5·result1 from result0. tmp keeps each 1/b
    /// for that back step.
    /// </summary>
    private double[] SolveFirstControlPoints(double[] a)
    {
        int n = a.Length;
        double[] result = new double[n];
        double[] tmp = new double[n];
        double b = 2.0;
        result[0] = a[0] / b;

        for (int i = 1; i < n; ++i)
        {
            tmp[i] = 1 / b;
            b = (i < n - 1 ? 4.0 : 3.5) - tmp[i];
            result[i] = (a[i] - result[i - 1]) / b;
        }

        for (int i = 1; i < n; ++i)
        {
            result[n - i - 1] -= tmp[n - i] * result[n - i];
        }

        return result;
    }

    /// <summary>
    /// Order matters: UpdatePath refreshes the "path" entry and the bounds before CreateAppearance
    /// reads them.
    /// </summary>
    protected override void Draw()
    {
        this.rrf();
        this.UpdatePath();

        // The form is rebuilt only when the shape is locked or dirty; a clean unlocked shape gets
        // no new form.
        if (this.IsLocked() || this.IsDirty())
        {
            PdfPage3 gradient = this.CreateAppearance();

            if (this.IsLocked())
            {
                if (gradient != null)
                {
                    // A locked shape is drawn straight onto the parent document's canvas, or onto
                    // the parent layout's canvas when there is no document, instead of being
                    // stored as a child form.
                    if (this.ParentDocument() != null)
                    {
                        this.DrawAppearance((DocumentCanvas)this.ParentDocument(), gradient);
                    }
                    else if (this.ParentLayout() != null)
                    {
                        this.DrawAppearance((DocumentCanvas)this.ParentLayout(), gradient);
                    }
                }
            }
            else if (gradient != null)
            {
                // An unlocked shape keeps the form as a child and references the children under
                // "customUTR".
                base.Children().alrb(gradient);
                base.GetProperties().SetEntry("customUTR", new ValueReference(base.Children()));
            }
        }

        if (!this.IsLocked())
        {
            base.Draw();
            this.WriteBorderEntries();
        }

        if (this.IsVisible())
        {
            this.rre();
        }
    }

    /// <summary>
    /// Draws the form between PushState and PopState so the opacity written for it does not reach
    /// later drawing. It places the form in the rectangle returned by base.rqx, using the
    /// CreateRenderer canvas when there is one and otherwise the canvas's current record.
    /// </summary>
    private void DrawAppearance(DocumentCanvas gc, PdfPage3 gradient)
    {
        PageCanvas context = base.CreateRenderer();
        gc.GetCurrentRecord().PushState();
        RectangleF brect = base.rqx(this.__ncce2382315a208291b92788f(), gc, gradient, true);
        if (base.Opacity() < 1)
            gc.GetCurrentRecord().WriteFontSize(base.Opacity());
        if (context != null)
        {
            context.DrawFormCore(gradient, brect.Location, brect.Size);
        }
        else
        {
            gc.GetCurrentRecord().DrawFormCore(gradient, brect.Location, brect.Size);
        }
        base.rqx(gc, this);
        gc.GetCurrentRecord().PopState();
    }

    /// <summary>
    /// Creates a form the size of the current bounds and strokes every even-length segment into it
    /// with the fill color and the pen width. The form's rectangle is captured before the
    /// locked-case adjustment below, so that adjustment changes only the shape's own bounds.
    /// </summary>
    private PdfPage3 CreateAppearance()
    {
        RectangleF resultRectangle = this.__ncce2382315a208291b92788f();
        PdfPage3 resultGradient = new PdfPage3(new RectangleF(resultRectangle.X, resultRectangle.Y, resultRectangle.Width, resultRectangle.Height));

        PageCanvas context = default;
        PropertyBag3 nc = resultGradient.aelt;
        this.rra(nc);

        resultGradient.autoStart = false;

        context = resultGradient.GetOrCreateWriter();

        if (this.segments != null && this.segments.Count > 0)
        {
            for (int k = 0; k < this.segments.Count; k++)
            {
                if (this.segments[k].Count % 2 == 0)
                {
                    float[] newPathPoints = this.segments[k].ToArray();

                    // A lone point becomes a 1x1 box centred on it; for example, (10,10) gives
                    // (9.5,9.5,10.5,10.5).
                    if (newPathPoints.Length == 2)
                    {
                        float x0 = newPathPoints[0] - 0.5F;
                        float y0 = newPathPoints[1] - 0.5F;
                        float x1 = newPathPoints[0] + 0.5F;
                        float y1 = newPathPoints[1] + 0.5F;

                        newPathPoints = new float[4] { x0, y0, x1, y1 };
                    }

                    PointF[] points = new PointF[newPathPoints.Length / 2];

                    int j = 0;
                    for (int i = 0; i < newPathPoints.Length; i += 2)
                    {
                        points[j] = new PointF(newPathPoints[i], newPathPoints[i + 1]);
                        j++;
                    }

                    PointF[] transformedPoints = new PointF[j + (j * 2) - 2];
                    byte[] pathTypes;

                    using (GraphicsPath gp = new GraphicsPath())
                    {
                        // Any two-point segment, including a widened lone point, is drawn as an
                        // ellipse whose corner is the first point plus 0.5 and whose size is the
                        // difference of the two points; the lone point (10,10) gives a 1x1 ellipse
                        // at (10,10). Longer segments use the tension-1 cardinal spline, as in
                        // UpdateBounds.
                        if (points.Length == 2)
                        {
                            gp.AddEllipse(points[0].X + 0.5F, points[0].Y + 0.5F, points[1].X - points[0].X, points[1].Y - points[0].Y);
                        }
                        else
                        {
                            gp.AddCurve(points, 1);
                        }
                        // The points and type bytes are copied out before the GraphicsPath is
                        // disposed.
                        transformedPoints = gp.PathPoints;
                        pathTypes = gp.PathTypes;
                    }

                    if (transformedPoints != null)
                    {
                        // Negates every y value, flipping the path vertically before it becomes a
                        // BezierPath.
                        for (int i = 0; i < transformedPoints.Length; ++i)
                        {
                            PointF pointNode = transformedPoints[i];
                            transformedPoints[i] = new PointF(pointNode.X, -pointNode.Y);
                        }

                        BezierPath gPath = new BezierPath(transformedPoints, pathTypes);

                        // Using opacity for shapes
                        if (base.Opacity() < 1)
                        {
                            // The opacity is written inside a saved state that is restored right
                            // after the stroke, so it affects only this segment.
                            RenderContext fillBrushInit = context.PushState();
                            context.WriteFontSize(base.Opacity());
                            context.StrokePath(new Pen2(this.FillColor(), this.GetPenWidth()), gPath);
                            context.RestoreState(fillBrushInit);
                        }
                        else
                        {
                            context.StrokePath(new Pen2(this.FillColor(), this.GetPenWidth()), gPath);
                        }
                    }
                }
            }

            // Modify resultRect for gradients (we change position, because every image for gradient begin in 0,0)
            if (base.IsLocked())
            {
                Margins strokeMargins = new Margins();

                strokeMargins = base.GetStyleSet();

                float imageHeight = 0;

                if (this.ParentDocument() == null)
                {
                    imageHeight = this.ParentLayout().__n2233a72ebfd72adeb1235ea9().Height;
                }
                else
                {
                    imageHeight = this.ParentDocument().__n2233a72ebfd72adeb1235ea9().Height;
                }

                // For example, with an image height of 800, bounds Y 100 and height 50, and a zero
                // top margin, the new Y is 800 - 150 = 650; X moves left by the left margin.
                float gradientRectanglePositionRecalculateY = imageHeight;
                this.__n7baff8b3f8efde746a3d1825(new RectangleF(this.__ncce2382315a208291b92788f().X - strokeMargins.GetLeft(),
                    gradientRectanglePositionRecalculateY - (this.__ncce2382315a208291b92788f().Y + this.__ncce2382315a208291b92788f().Height) - strokeMargins.GetTop(),
                    this.__ncce2382315a208291b92788f().Width,
                    this.__ncce2382315a208291b92788f().Height));
            }
        }

        return resultGradient;
    }

    /// <summary>
    /// Builds "path" as an array of per-segment arrays, with pathPoints first once inserted, then
    /// recomputes the bounds when autoCompute is set.
    /// </summary>
    private void UpdatePath()
    {
        List<ObjectArray2> ntbPathPointsArrayDataStructure = new List<ObjectArray2>();

        if (this.pathPoints != null && this.pathPointsInserted == false)
        {
            this.GetSegments().Insert(0, this.pathPoints);
            this.pathPointsInserted = true; // After inserting pathPoints into segments we need to change this, for it to not be inserted again
        }

        if (this.segments != null)
        {
            for (int i = 0; i < this.segments.Count; i++)
            {
                ObjectArray2 pointArray = new ObjectArray2(this.segments[i].ToArray());
                ntbPathPointsArrayDataStructure.Add(pointArray);
            }
        }

        base.GetProperties().SetEntry("path", new ObjectArray2(ntbPathPointsArrayDataStructure));

        if (this.autoCompute)
        {
            this.UpdateBounds();
        }
    }

    /// <summary>
    /// Writes the current bounds as "rect", marks borderAttributes as type cloudy and references it
    /// under "cloudyattrs". Border values from the setters therefore appear in the output only
    /// after this runs.
    /// </summary>
    private void WriteBorderEntries()
    {
        base.Draw();
        base.GetProperties().SetEntry("rect", ObjectArray2.FromRectangle(this.__ncce2382315a208291b92788f()));
        this.borderAttributes.SetEntry("type", new PdfName("cloudy"));
        base.GetProperties().SetEntry("cloudyattrs", new ValueReference(borderAttributes));
    }
}
