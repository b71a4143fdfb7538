/*
 * Turns three stored points into an angle-measurement annotation. The constructor truncates the
 * points into an integer coordinate array, and ComputeAngle reads that array back to find the
 * signed angle between the legs, the arc radius, the two arc end points and the arc's start and
 * sweep. Draw writes the annotation's dictionary entries and then paints the legs, the arc and a
 * degree label into an appearance form. ComputeAngle must run before the arc and label are placed,
 * because it fills the fields Draw reads. Small helpers follow: a parser handler for indexed
 * stores, a value span, a coordinate token, an encodable element array and a growable array
 * buffer.
 */
using System.Collections.Generic;

/// <summary>
/// Keeps the measured points in Geometry as truncated integers; radius, startAngle, sweepAngle and
/// both arc points are recomputed by ComputeAngle on each Draw and read afterwards by the drawing
/// code.
/// </summary>
internal sealed class AngleAnnotation : ContentElement {
    /// <summary>
    /// Flat x,y integer list; pairs are read in order as first leg end, vertex, second leg end.
    /// </summary>
    internal ObjectArray2 Geometry;
    private MeasuredText textStyle;
    private System.Drawing.PointF[] sourcePoints;
    private float startAngle;
    private float sweepAngle;
    private float radius;
    private float scale;
    private AnnotationBorder border = new AnnotationBorder();
    /// <summary>
    /// Arc points start at the empty point (0,0); ComputeAngle treats that value as "not yet
    /// chosen".
    /// </summary>
    private System.Drawing.PointF firstArcPoint = System.Drawing.PointF.Empty;
    private System.Drawing.PointF secondArcPoint = System.Drawing.PointF.Empty;

    public AngleAnnotation(System.Drawing.PointF[] points) {
        // More than six points is rejected; the angle and drawing code only read points 0 to 2.
        if (points.Length > 6) {
            throw new FontException(StringResolver.Decode(-75574874));
        }

        this.sourcePoints = points;
        // Casting to int truncates toward zero, so (10.7, -3.2) is stored as 10, -3 and fractional
        // positions are lost.
        int[] coordinates = new int[points.Length * 2];
        int index = 0;

        for (int i = 0; i < points.Length; ++i) {
            coordinates[index] = (int) points[i].X;
            coordinates[index + 1] = (int) points[i].Y;
            index += 2;
        }

        this.Geometry = new ObjectArray2(coordinates);
    }

    public AnnotationBorder GetStyle() {
        return this.border;
    }

    public void SetStyle(AnnotationBorder value) {
        this.border = value;
    }

    public MeasuredText GetTextStyle() {
        // Creates a default 8-point regular Helvetica style on first use, so this getter never
        // returns null.
        if (this.textStyle == null) {
            this.textStyle = new StandardFontMetrics(Standard14Font.Helvetica, 8.0F, FontStyle2.Regular);
        }

        return this.textStyle;
    }

    public void SetTextStyle(MeasuredText value) {
        // Null is rejected so the style, once set, never falls back to the lazy default.
        if (value == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75596960));
        } else {
            this.textStyle = value;
        }
    }

    internal float GetScale() {
        return this.scale;
    }

    internal void SetScale(float value) {
        this.scale = value;
    }

    protected override void Initialize() {
        base.Initialize();
        this.GetProperties().SetEntry(StringResolver.Decode(-75527467), (PdfObject2)(new PdfName(StringResolver.Decode(-75574956))));
    }

    private System.Drawing.RectangleF ComputeBounds() {
        // GetVertices returns a fresh array with Y negated; negating again here restores the
        // stored coordinates, so the bounds are in Geometry's space and Geometry itself is
        // untouched.
        System.Drawing.PointF[] points = this.GetVertices();

        for (int i = 0; i < points.Length; ++i) {
            points[i].Y = -points[i].Y;
        }

        // Point types 0 and 1 mean figure start and line segment, giving an open polyline
        // first→vertex→last.
        byte[] types = new byte[] {0, 1, 1};
        System.Drawing.Drawing2D.GraphicsPath path = new System.Drawing.Drawing2D.GraphicsPath(points, types);
        // Stores the bounds as a side effect; Draw calls this before it reads GetBounds.
        this.SetBounds(path.GetBounds());
        return this.GetBounds();
    }

    /// <summary>
    /// Returns null when Geometry is null; otherwise each x,y pair becomes one point with Y
    /// negated, the space in which legs and arc are drawn.
    /// </summary>
    private System.Drawing.PointF[] GetVertices() {
        float[] values = null;
        System.Drawing.PointF[] vertices = null;
        if (this.Geometry != null) {
            if (this.ParentDocument() != null) {
                _ = this.ParentDocument().GetPageSize().Height;
            } else {
                _ = this.ParentLayout().GetPageSize().Height;
            }

            values = new float[this.Geometry.GetCount()];
            int i = 0;
            foreach (NumericValue value in this.Geometry) {
                values[i] = value.FloatValue();
                ++i;
            }

            vertices = new System.Drawing.PointF[values.Length / 2];

            int index = 0;
            for (int s = 0; s < values.Length; s += 2) {
                vertices[index] = new System.Drawing.PointF(values[s], -values[s + 1]);
                ++index;
            }
        }

        return vertices;
    }

    /// <summary>
    /// Returns the signed angle between the legs in radians and, as side effects, sets radius, both
    /// arc points, startAngle and sweepAngle for Draw.
    /// </summary>
    private double ComputeAngle() {
        float[] values = null;
        System.Drawing.PointF[] points = null;
        if (this.Geometry != null) {
            values = new float[this.Geometry.GetCount()];
            int i = 0;

            foreach (NumericValue value in this.Geometry) {
                values[i] = value.FloatValue();
                ++i;
            }

            points = new System.Drawing.PointF[values.Length / 2];

            int s;
            for (s = 0; s < values.Length; s += 2) {
                // Unlike GetVertices, Y is kept as stored, so all geometry in this method is in
                // the stored space.
                points[s / 2] = new System.Drawing.PointF(values[s], values[s + 1]);
            }
        }

        System.Drawing.PointF first = points[0];
        System.Drawing.PointF vertex = points[1];
        System.Drawing.PointF last = points[2];
        float firstLength = (float)  System.Math.Sqrt(System.Math.Pow(vertex.X - first.X, 2.0D) + System.Math.Pow(vertex.Y - first.Y, 2.0D));
        float lastLength = (float)  System.Math.Sqrt(System.Math.Pow(vertex.X - last.X, 2.0D) + System.Math.Pow(vertex.Y - last.Y, 2.0D));
        float minLength = System.Math.Min(firstLength, lastLength);
        // The arc radius is a quarter of the shorter leg, so the circle meets both legs; legs of
        // 40 and 100 give radius 10.
        this.radius = minLength / 4.0F;
        byte[] types = new byte[points.Length];
        types[0] = 0;
        types[1] = 1;
        types[2] = 1;
        System.Drawing.Drawing2D.GraphicsPath path = new System.Drawing.Drawing2D.GraphicsPath(points, types);
        System.Drawing.PointF candidate1 = default;
        System.Drawing.PointF candidate2 = default;
        // Intersects the arc circle with the line through the first leg end and the vertex: one
        // hit lies on the leg, the other on its extension beyond the vertex.
        this.IntersectCircleLine(vertex.X, vertex.Y, this.radius, first, vertex, out candidate1, out candidate2);
        // The first candidate that the three-point path reports visible (GraphicsPath.IsVisible
        // treats the figure as closed) becomes the first arc point.
        if (path.IsVisible(candidate1)) {
            this.firstArcPoint = candidate1;
        } else if (path.IsVisible(candidate2)) {
            this.firstArcPoint = candidate2;
        }

        // If nothing was chosen and the point still sits at the origin, the second candidate is
        // used; it is the root with the smaller parameter, t = 1 − r/leg, which lies between the
        // leg end and the vertex.
        if (this.firstArcPoint.X == 0.0F && this.firstArcPoint.Y == 0.0F) {
            this.firstArcPoint = candidate2;
        }

        candidate1 = System.Drawing.PointF.Empty;
        candidate2 = System.Drawing.PointF.Empty;
        this.IntersectCircleLine(vertex.X, vertex.Y, this.radius, last, vertex, out candidate1, out candidate2);
        // The second arc point must also differ from the first in both truncated X and Y, so the
        // two arc ends are not taken as the same spot.
        if (path.IsVisible(candidate1) && (int) this.firstArcPoint.X != (int) candidate1.X && (int) this.firstArcPoint.Y != (int) candidate1.Y) {
            this.secondArcPoint = candidate1;
        } else if (path.IsVisible(candidate2) && (int) this.firstArcPoint.X != (int) candidate2.X && (int) this.firstArcPoint.Y != (int) candidate2.Y) {
            this.secondArcPoint = candidate2;
        }

        // IsEmpty is true only for (0,0); then the second candidate is used, as on the first leg.
        if (this.secondArcPoint.IsEmpty) {
            this.secondArcPoint = candidate2;
        }

        float dx = this.firstArcPoint.X - vertex.X;
        // Direction of each arc point from the vertex in degrees (radians times 180/π), from -180
        // to 180.
        float firstAngle = (float)  (System.Math.Atan2(this.firstArcPoint.Y - vertex.Y, dx) * 57.29577951308232D);
        dx = this.secondArcPoint.X - vertex.X;
        float secondAngle = (float)  (System.Math.Atan2(this.secondArcPoint.Y - vertex.Y, dx) * 57.29577951308232D);
        float tx;
        // Each direction is negated modulo 360 into 0..360: -90 becomes 90, 90 becomes 270, while
        // 0 and 180 stay, matching the Y-negated space where the arc is drawn.
        if (!(firstAngle > 0.0F)) {
            tx = -firstAngle;
        } else {
            tx = 360f - firstAngle;
            firstAngle = tx;
        }

        firstAngle = tx;
        float ty;
        if (!(secondAngle > 0.0F)) {
            ty = -secondAngle;
        } else {
            ty = 360f - secondAngle;
            secondAngle = ty;
        }

        secondAngle = ty;
        // Chooses start and sweep so the arc spans the smaller side between the two directions;
        // the straight-angle pairs 180/0 and 0/180 are settled first with a sweep of 180.
        if (firstAngle == 180.0F && secondAngle == 0.0F) {
            this.startAngle = firstAngle;
            this.sweepAngle = 180.0F;
        } else if ((double) firstAngle == 0.0D && (double) secondAngle == 180.0D) {
            this.startAngle = secondAngle;
            this.sweepAngle = 180.0F;
        } else if ((double) firstAngle < 180.0D) {
            if ((double) firstAngle > (double) secondAngle) {
                this.startAngle = secondAngle;
                this.sweepAngle = firstAngle - secondAngle;
            } else if ((double) firstAngle + 180.0D < (double) secondAngle) {
                this.startAngle = secondAngle;
                this.sweepAngle = 360.0F - secondAngle + firstAngle;
            } else {
                // Example: first 30, second 100 gives start 30 and sweep 70.
                this.startAngle = firstAngle;
                this.sweepAngle = secondAngle - firstAngle;
            }
        } else if ((double) firstAngle < (double) secondAngle) {
            this.startAngle = firstAngle;
            this.sweepAngle = secondAngle - firstAngle;
        } else if ((double) firstAngle - 180.0D > (double) secondAngle) {
            this.startAngle = firstAngle;
            this.sweepAngle = 360.0F - firstAngle + secondAngle;
        } else {
            this.startAngle = secondAngle;
            this.sweepAngle = firstAngle - secondAngle;
        }

        double lastX = last.X - vertex.X;
        double lastY = last.Y - vertex.Y;
        double firstX = first.X - vertex.X;
        double firstY = first.Y - vertex.Y;
        // Atan2 is given (x, y), so each term is measured from the Y axis; their difference equals
        // the turn between the legs up to sign and whole turns. For first (10,0) and last (0,10)
        // relative to the vertex: 0 − π/2 = −π/2, which Draw folds to 90 degrees.
        return System.Math.Atan2(lastX, lastY) - System.Math.Atan2(firstX, firstY);
    }

    /// <summary>
    /// Solves |start + t·(end−start) − center|² = r² as qa·t² + qb·t + qc = 0 and returns the
    /// number of points found (0, 1 or 2); missing points are NaN. Example: center (0,0), r 5,
    /// start (10,0), end (0,0) gives qa 100, qb −200, qc 75 and discriminant 10000, so t = 1.5
    /// yields first (−5,0) and t = 0.5 yields second (5,0).
    /// </summary>
    private int IntersectCircleLine(float centerX, float centerY, float circleRadius, System.Drawing.PointF start, System.Drawing.PointF end, out System.Drawing.PointF first, out System.Drawing.PointF second) {
        float dx = end.X - start.X;
        float dy = end.Y - start.Y;
        float qa = dx * dx + dy * dy;
        float qb = 2.0F * (dx * (start.X - centerX) + dy * (start.Y - centerY));
        float qc = (start.X - centerX) * (start.X - centerX) + (start.Y - centerY) * (start.Y - centerY) - circleRadius * circleRadius;
        float discriminant = qb * qb - 4.0F * qa * qc;
        // A near-zero qa means start and end coincide, leaving no direction, so no intersection is
        // reported.
        if ((double) qa <= 1.0E-7D) {
            first = new System.Drawing.PointF(float.NaN, float.NaN);
            second = new System.Drawing.PointF(float.NaN, float.NaN);
            return 0;
        } else if ((double) discriminant < 0.0D) {
            first = new System.Drawing.PointF(float.NaN, float.NaN);
            second = new System.Drawing.PointF(float.NaN, float.NaN);
            return 0;
        } else {
            float t;
            // Only an exact zero discriminant counts as a tangent; float results seldom hit it, so
            // most cases go to the two-root branch.
            if ((double) discriminant == 0.0D) {
                t = -qb / (2.0f * qa);
                first = new System.Drawing.PointF(start.X + t * dx, start.Y + t * dy);
                second = new System.Drawing.PointF(float.NaN, float.NaN);
                return 1;
            } else {
                // first takes the +sqrt root (larger t, toward end), second the −sqrt root (nearer
                // start).
                t = (float) ((-qb + System.Math.Sqrt((double) discriminant)) / (2.0F * qa));
                first = new System.Drawing.PointF(start.X + t * dx, start.Y + t * dy);
                t = (float) ((-qb - System.Math.Sqrt((double) discriminant)) / (2.0F * qa));
                second = new System.Drawing.PointF(start.X + t * dx, start.Y + t * dy);
                return 2;
            }
        }
    }

    /// <summary>
    /// Does all its work only while the appearance entry is absent; the SetWrapped call with
    /// Children near the end adds that entry, so later calls do nothing.
    /// </summary>
    protected override void Draw() {
        if (!this.GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75574937)))) {
            base.Draw();
            // Radians to degrees, truncated toward zero; the absolute value and the fold above 180
            // give the inner angle, e.g. −270 becomes 270 and then 90.
            int angle = (int) (this.ComputeAngle() * 57.29577951308232D);
            if (angle < 0) {
                angle = -angle;
            }

            if (angle > 180) {
                angle = 360 - angle;
            }

            // Colour components are written only when absent, in the document's configured colour
            // space, or RGB when there is no parent document.
            if (!this.GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75684922)))) {
                ColorSpace3 colorSpace = ColorSpace3.RGB;
                if (this.ParentDocument() != null) {
                    colorSpace = this.ParentDocument().GetDocument().GetSettings().GetColorSettings().GetColorSpace();
                }

                DeviceColor color = this.FillColor();
                ObjectArray2 components = color.ToComponents(colorSpace);
                this.GetProperties().SetEntry(StringResolver.Decode(-75684922), (PdfObject2)components);
            }

            // Geometry, border and the style text are always rewritten, whereas entries guarded by
            // ContainsKey keep any value already present.
            this.GetProperties().SetEntry(StringResolver.Decode(-75574916), (PdfObject2)(new ObjectArray2(this.Geometry)));
            this.GetProperties().SetWrapped(StringResolver.Decode(-75575025), (ISource)this.border);
            if (!this.GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75575036)))) {
                this.GetProperties().GetEntries().Add(new PdfName(StringResolver.Decode(-75575036)), (PdfObject2)(new NumericValue(1152)));
            }

            // The style text is formatted from the text style's text and base size and the fill
            // colour in HTML notation.
            this.GetProperties().SetEntry(StringResolver.Decode(-75574993), (PdfObject2)(new TextValue(string.Format(StringResolver.Decode(-75575004), this.GetTextStyle().GetText(), this.GetTextStyle().GetBaseSize(), System.Drawing.ColorTranslator.ToHtml((System.Drawing.Color)this.FillColor())))));
            if (!this.GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75575612)))) {
                this.GetProperties().GetEntries().Add(new PdfName(StringResolver.Decode(-75575612)), (PdfObject2)(new TextValue(StringResolver.Decode(-75575597))));
            }

            // The indexer always replaces this entry with the element text followed by the
            // truncated degree value.
            this.GetProperties()[new PdfName(StringResolver.Decode(-75671123))] = (PdfObject2)(new TextValue(this.Text() + StringResolver.Decode(-75673153) + angle.ToString(StringResolver.Decode(-75575557)) + StringResolver.Decode(-75529061)));
            if (!this.GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75575562)))) {
                this.GetProperties().GetEntries().Add(new PdfName(StringResolver.Decode(-75575562)), (PdfObject2)(new PdfName(StringResolver.Decode(-75575665))));
            }

            // Builds a measure dictionary of five arrays, each holding one format dictionary; the
            // second, third and fifth formats also carry an AnnotationItem(true) entry that the
            // first and fourth lack.
            PropertyBag3 measure = new PropertyBag3();
            ObjectArray2 firstList = new ObjectArray2();
            ObjectArray2 secondList = new ObjectArray2();
            ObjectArray2 thirdList = new ObjectArray2();
            ObjectArray2 fourthList = new ObjectArray2();
            ObjectArray2 fifthList = new ObjectArray2();
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75684883)), (PdfObject2)firstList);
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75685771)), (PdfObject2)secondList);
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75685348)), (PdfObject2)thirdList);
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75685407)), (PdfObject2)fourthList);
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75685825)), (PdfObject2)fifthList);
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75527449)), (PdfObject2)(new PdfName(StringResolver.Decode(-75575661))));
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75685821)), (PdfObject2)(new TextValue(StringResolver.Decode(-75575635))));
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75527467)), (PdfObject2)(new PdfName(StringResolver.Decode(-75575629))));
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75575736)), (PdfObject2)(new NumericValue(0.1388889D)));
            PropertyBag3 firstEntry = new PropertyBag3();
            firstEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75685872)), (PdfObject2)(new TextValue(StringResolver.Decode(-75668426))));
            firstEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75527449)), (PdfObject2)(new PdfName(StringResolver.Decode(-75575721))));
            firstEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), (PdfObject2)(new NumericValue(1)));
            firstEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75684883)), (PdfObject2)(new NumericValue(1)));
            firstEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75575686)), (PdfObject2)(new TextValue(string.Empty)));
            firstList.Add((PdfObject2) firstEntry);
            PropertyBag3 secondEntry = new PropertyBag3();
            secondEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75685872)), (PdfObject2)(new TextValue(StringResolver.Decode(-75529061))));
            secondEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75527449)), (PdfObject2)(new PdfName(StringResolver.Decode(-75575721))));
            secondEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), (PdfObject2)(new NumericValue(1)));
            secondEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75684883)), (PdfObject2)(new NumericValue(1)));
            secondEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75520408)), (PdfObject2)(new AnnotationItem(true)));
            secondEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75575686)), (PdfObject2)(new TextValue(string.Empty)));
            secondList.Add((PdfObject2) secondEntry);
            PropertyBag3 thirdEntry = new PropertyBag3();
            thirdEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75685872)), (PdfObject2)(new TextValue(StringResolver.Decode(-75575693))));
            thirdEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75527449)), (PdfObject2)(new PdfName(StringResolver.Decode(-75575721))));
            thirdEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), (PdfObject2)(new NumericValue(1)));
            thirdEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75684883)), (PdfObject2)(new NumericValue(1)));
            thirdEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75520408)), (PdfObject2)(new AnnotationItem(true)));
            thirdEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75575686)), (PdfObject2)(new TextValue(string.Empty)));
            thirdList.Add((PdfObject2) thirdEntry);
            // The fifth format is built before the fourth, but each goes into its own list, so the
            // construction order does not change the output.
            PropertyBag3 fifthEntry = new PropertyBag3();
            fifthEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75685872)), (PdfObject2)(new TextValue(StringResolver.Decode(-75575793))));
            fifthEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75527449)), (PdfObject2)(new PdfName(StringResolver.Decode(-75575721))));
            fifthEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), (PdfObject2)(new NumericValue(1)));
            fifthEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75684883)), (PdfObject2)(new NumericValue(1)));
            fifthEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75520408)), (PdfObject2)(new AnnotationItem(true)));
            fifthEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75575686)), (PdfObject2)(new TextValue(string.Empty)));
            fifthList.Add((PdfObject2) fifthEntry);
            PropertyBag3 fourthEntry = new PropertyBag3();
            fourthEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75685872)), (PdfObject2)(new TextValue(StringResolver.Decode(-75668426))));
            fourthEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75527449)), (PdfObject2)(new PdfName(StringResolver.Decode(-75575721))));
            fourthEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), (PdfObject2)(new NumericValue(1)));
            fourthEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75684883)), (PdfObject2)(new NumericValue(1)));
            fourthEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75575686)), (PdfObject2)(new TextValue(string.Empty)));
            fourthList.Add((PdfObject2) fourthEntry);
            // The measure dictionary is stored through a ValueReference rather than inline.
            this.GetProperties().SetValue(StringResolver.Decode(-75575661), (PdfObject2)(new ValueReference((PdfObject2) measure)));
            System.Drawing.RectangleF formBounds = System.Drawing.RectangleF.Empty;
            // Refreshes the bounds from Geometry; every GetBounds call below depends on it.
            this.ComputeBounds();
            System.Drawing.PointF[] vertices = this.GetVertices();
            // The first vertex starts the figure and every following one is a line segment.
            byte[] types = new byte[vertices.Length];
            types[0] = 0;

            int index;
            for (index = 1; index < vertices.Length; ++index) {
                types[index] = 1;
            }

            // The label is measured on the same text that is drawn later, so placement offsets
            // match the rendered label.
            System.Drawing.SizeF labelSize = this.GetTextStyle().MeasureText(System.Convert.ToString(angle) + StringResolver.Decode(-75529061));
            // The midpoint of the arc ends is in stored space; center un-negates the drawing-space
            // vertex so both share that space.
            System.Drawing.PointF midpoint = new System.Drawing.PointF((this.firstArcPoint.X + this.secondArcPoint.X) / 2.0F, (this.firstArcPoint.Y + this.secondArcPoint.Y) / 2.0F);
            System.Drawing.PointF center = new System.Drawing.PointF(vertices[1].X, -vertices[1].Y);
            // The label anchor sits on the arc circle at the bisector angle startAngle + sweep/2,
            // in drawing space; start 30 and sweep 70 put it at 65 degrees.
            float labelX = (float) (vertices[1].X + this.radius * System.Math.Cos((this.startAngle + this.sweepAngle / 2f) * 0.017453292519943295D));
            float labelY = (float) (vertices[1].Y + this.radius * System.Math.Sin((this.startAngle + this.sweepAngle / 2f) * 0.017453292519943295D));
            float dx = midpoint.X - center.X;
            // Heading of the arc midpoint from the vertex in stored space; it picks right, above
            // or left, or no flag, which draws the label below the anchor.
            float direction = (float) (System.Math.Atan2(midpoint.Y - center.Y, dx) * 57.29577951308232D);
            bool placeLeft = false;
            bool placeRight = false;
            bool placeAbove = false;
            if ((double) direction > 0.0D) {
                if ((double) direction < 45.0D) {
                    placeRight = true;
                } else if ((double) direction >= 45.0D && (double) direction < 135.0D) {
                    placeAbove = true;
                } else {
                    placeLeft = true;
                }
            } else {
                // For non-positive headings the magnitude is used: below 45 goes right, 45 up to
                // 135 sets no flag, and larger goes left.
                direction = -direction;
                // A heading of exactly zero changes the form only when the anchor lies outside the
                // bounds, so the form can grow to hold the label.
                if ((double) direction == 0.0D) {
                    System.Drawing.Drawing2D.GraphicsPath boundsPath = new System.Drawing.Drawing2D.GraphicsPath();
                    boundsPath.AddRectangle(this.GetBounds());
                    if (!boundsPath.IsVisible(new System.Drawing.PointF(labelX, labelY))) {
                        System.Drawing.RectangleF bounds = this.GetBounds();
                        // When start plus sweep closes at 360 or 180, the form grows taller by
                        // radius, text height and 4, and the label goes above.
                        if (this.startAngle + this.sweepAngle == 360f || this.startAngle + this.sweepAngle == 180f) {
                            formBounds = new System.Drawing.RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height + this.radius + this.GetTextStyle().MeasureHeight() + 4.0F);
                            placeAbove = true;
                        } else if ((this.startAngle + this.sweepAngle) % 360f == 45f) {
                            formBounds = new System.Drawing.RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height);
                            placeRight = true;
                        } else {
                            // Widens leftward when the label would start left of the bounds:
                            // radius 10 and label width 20 move X left by 34 and add 34 to the
                            // width.
                            if (bounds.X > labelX - labelSize.Width - 2f) {
                                formBounds = new System.Drawing.RectangleF(bounds.X - (this.radius + labelSize.Width + 4f), bounds.Y, bounds.Width + this.radius + labelSize.Width + 4f, bounds.Height);
                            } else {
                                formBounds = bounds;
                            }

                            placeLeft = true;
                        }
                    }
                } else if ((double) direction < 45.0D) {
                    placeRight = true;
                } else {
                    if (!(direction >= 45.0F) || !(direction < 135.0F)) {
                        placeLeft = true;
                    }
                }
            }

            // With no adjusted form, the element bounds are used unchanged.
            if (formBounds.IsEmpty) {
                System.Drawing.RectangleF bounds = this.GetBounds();
                formBounds = new System.Drawing.RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height);
            }

            PageCanvas canvas = null;
            BezierPath path = new BezierPath(vertices, types);
            // The form rectangle is also written as an entry, so it matches the appearance form
            // created from the same rectangle.
            this.GetProperties().SetValue(StringResolver.Decode(-75575781), (PdfObject2)ObjectArray2.FromRectangle(formBounds));
            this.GetProperties().SetWrapped(StringResolver.Decode(-75574937), (ISource)this.Children());
            this.Children().SetAppearance(new PdfPage3(formBounds));
            PdfPage3 form = this.Children().GetAppearance();
            form.autoStart = false;
            canvas = this.Children().GetAppearance().GetOrCreateWriter();
            // Pen width comes from the border, and a dashed border style switches the pen to
            // dashes.
            Pen2 pen = new Pen2(this.FillColor(), (float) this.GetStyle().GetWidth());
            if (this.GetStyle().GetStyle() == BorderStyle2.Dashed) {
                pen.DashStyle(DashKind.Dash);
            }

            CloneableNode brush = new ColorStyle(this.FillColor());
            // Saving state keeps the opacity written below local to this drawing; PopState
            // restores it after the label.
            canvas.PushState();
            if ((double) this.Opacity() < 1.0D) {
                canvas.WriteFontSize(this.Opacity());
            }

            canvas.StrokePath(pen, path);
            // The arc's bounding square is centred on the drawing-space vertex with side 2·radius
            // and uses the angles from ComputeAngle.
            canvas.StrokeArc(pen, new System.Drawing.RectangleF(vertices[1].X - this.radius, vertices[1].Y - this.radius, 2.0F * this.radius, 2.0F * this.radius), this.startAngle, this.sweepAngle);
            // Above centres the text horizontally with its height plus 2 over the anchor; right
            // and left centre it vertically with a 2-unit gap; the last branch centres it 2 units
            // below the anchor.
            if (placeAbove) {
                canvas.DrawString(System.Convert.ToString(angle) + StringResolver.Decode(-75529061), this.GetTextStyle(), brush, new System.Drawing.PointF(labelX - labelSize.Width / 2.0F, -(-labelY + this.GetTextStyle().MeasureHeight() + 2.0F)));
            } else if (placeRight) {
                canvas.DrawString(System.Convert.ToString(angle) + StringResolver.Decode(-75529061), this.GetTextStyle(), brush, new System.Drawing.PointF(labelX + 2.0F, -(-labelY + this.GetTextStyle().MeasureHeight() / 2.0F)));
            } else if (placeLeft) {
                canvas.DrawString(System.Convert.ToString(angle) + StringResolver.Decode(-75529061), this.GetTextStyle(), brush, new System.Drawing.PointF(labelX - labelSize.Width - 2.0F, -(-labelY + this.GetTextStyle().MeasureHeight() / 2.0F)));
            } else {
                canvas.DrawString(System.Convert.ToString(angle) + StringResolver.Decode(-75529061), this.GetTextStyle(), brush, new System.Drawing.PointF(labelX - labelSize.Width / 2.0F, labelY + 2.0F));
            }

            canvas.PopState();
            // When locked, the form's resources are registered, its stream entries cleared, and
            // the stream added by reference to the owner's container before the appearance is
            // registered.
            if (this.IsLocked()) {
                if (this.ParentDocument() != null) {
                    PdfStream2 stream = (PdfStream2) form.stream;
                    this.ParentDocument().GetResources().Register(form.filter, this.ParentDocument().GetHandle());
                    stream.GetEntries().Clear();
                    ValueReference reference = new ValueReference((PdfObject2) stream);
                    this.ParentDocument().GetOrCreateContainer().Add((PdfObject2) reference);
                    this.RegisterAppearance(this.ParentDocument(), this);
                } else {
                    PdfStream2 stream = (PdfStream2) form.stream;
                    this.ParentLayout().GetResources().Register(form.filter, this.ParentLayout().GetHandle());
                    stream.GetEntries().Clear();
                    ValueReference reference = new ValueReference((PdfObject2) stream);
                    this.ParentLayout().GetOrCreateContainer().Add((PdfObject2) reference);
                    this.RegisterAppearance(this.ParentDocument(), this);
                }
            }
        }
    }
}

/// <summary>
/// Pops value, key and target from the parser's sink in that order, the reverse of how they were
/// pushed, and stores value at key in the target; other target types simply drop the three popped
/// values.
/// </summary>
internal sealed class IndexedAssignment : HandlerRegistry {
    public override void Apply(ObjectParser parser) {
        object value = parser.GetSink().Pop();
        object key = parser.GetSink().Pop();
        object target = parser.GetSink().Pop();
        if (target is ObjectList2) {
            ObjectList2 list = (ObjectList2) target;
            // Lists and character buffers take the key converted to an integer index.
            Conversions.ToInt(key, out int index);
            list[index] = value;
        } else {
            // The key is cast to string, so a non-string key throws InvalidCastException.
            if (target is PropertyBag2) {
                ((PropertyBag2) target)[(string) key] = value;
            } else {
                if (target is CharBuffer2) {
                    CharBuffer2 buffer = (CharBuffer2) target;
                    Conversions.ToInt(key, out int position);
                    // The value is converted to an integer code and cast to char, which keeps only
                    // its low 16 bits.
                    Conversions.ToInt(value, out int code);
                    buffer[position] = (char) code;
                }
            }
        }
    }
}

/// <summary>
/// Either a bounded span from lowerBound to upperBound carrying payload, or a fallback-only value;
/// a fallback span reports bounds 0 and a null payload, and a bounded span reports a null fallback.
/// </summary>
internal sealed class ValueSpan {
    private int lowerBound;
    private int upperBound;
    private PdfObject2 payload;
    private PdfObject2 fallback;

    internal ValueSpan(NumericValue lower, NumericValue upper, PdfObject2 value) {
        // Both bounds are reduced to ints through IntValue.
        this.lowerBound = lower.IntValue();
        this.upperBound = upper.IntValue();
        this.payload = value;
    }

    internal ValueSpan(PdfObject2 value) {
        this.fallback = value;
    }

    internal int GetLowerBound() {
        return this.lowerBound;
    }

    internal int GetUpperBound() {
        return this.upperBound;
    }

    internal PdfObject2 GetPayload() {
        return this.payload;
    }

    internal PdfObject2 GetFallback() {
        return this.fallback;
    }
}

/// <summary>
/// Holds one of three shapes: a marker-only token (IsSimple), a four-value box (IsExtended), or an
/// x,y,z triple where both flags are false; ToString picks its format from these flags.
/// </summary>
internal sealed class CoordinateToken {
    public ChunkBuffer Marker;
    public bool IsSimple;
    public bool IsExtended;
    public int Kind;
    public int Left;
    public int Top;
    public int Right;
    public int Bottom;
    public int X;
    public int Y;
    public int Z;

    public CoordinateToken(int kind, ChunkBuffer marker) {
        this.IsSimple = true;
        this.IsExtended = false;
        this.Kind = kind;
        this.Marker = marker;
    }

    public CoordinateToken(int kind, int left, int top, int right, int bottom) {
        this.IsSimple = false;
        this.Kind = kind;
        this.Left = left;
        this.Top = top;
        this.Right = right;
        this.Bottom = bottom;
        this.IsExtended = true;
    }

    public CoordinateToken(int kind, int x, int y, int z) {
        this.IsSimple = false;
        this.Kind = kind;
        this.X = x;
        this.Y = y;
        this.Z = z;
    }

    public override string ToString() {
        if (this.IsSimple) {
            string prefix = StringResolver.Decode(-75584318);
            ChunkBuffer marker = this.Marker;
            // A null marker concatenates as an empty string, so the result is then the prefix
            // alone.
            string text = marker != null ? marker.ToString() : null;
            return prefix + text;
        } else {
            // Box tokens print kind and the four edges; triples print kind and x, y, z.
            return this.IsExtended ? StringResolver.Decode(-75584263) + System.Convert.ToString(this.Kind) + StringResolver.Decode(-75584358) + System.Convert.ToString(this.Left) + StringResolver.Decode(-75584362) + System.Convert.ToString(this.Top) + StringResolver.Decode(-75584350) + System.Convert.ToString(this.Right) + StringResolver.Decode(-75584328) + System.Convert.ToString(this.Bottom) : StringResolver.Decode(-75584330) + System.Convert.ToString(this.Kind) + StringResolver.Decode(-75584419) + System.Convert.ToString(this.X) + StringResolver.Decode(-75584405) + System.Convert.ToString(this.Y) + StringResolver.Decode(-75584415) + System.Convert.ToString(this.Z);
        }
    }
}

/// <summary>
/// Wraps an encodable sequence as an array of TaggedValue elements, converted once at construction.
/// </summary>
internal sealed class ElementArray : DerEncodableBase {
    private readonly TaggedValue[] elements;

    private ElementArray(EncodableSequence sequence) {
        this.elements = new TaggedValue[sequence.GetCount()];

        // Items are converted in order, so element indices match the sequence.
        for (int i = 0; i != sequence.GetCount(); ++i) {
            this.elements[i] = TaggedValue.FromObject(sequence[i]);
        }
    }

    internal static ElementArray Create(object value) {
        // Null and existing instances pass through unchanged, an EncodableSequence is wrapped, and
        // anything else throws ArgumentException naming the value's type.
        if (value == null || value is ElementArray) {
            return (ElementArray) value;
        } else {
            return value is EncodableSequence ? new ElementArray((EncodableSequence) value) : throw new System.ArgumentException(StringResolver.Decode(-75586860) + value.GetType().Name, StringResolver.Decode(-75931874));
        }
    }

    public override EncodedValue GetMetadata() {
        // The TaggedValue array is passed as a DerEncodableBase array into ElementCollection2 to
        // form the encoded value.
        DerEncodableBase[] items = this.elements;
        return new ElementCollection2(items);
    }

    public override string ToString() {
        // Text form is a header line followed by one line per element, each with the same prefix.
        System.Text.StringBuilder builder = new System.Text.StringBuilder(StringResolver.Decode(-75931883));
        builder.Append(System.Environment.NewLine);

        foreach (TaggedValue element in this.elements) {
            builder.Append(StringResolver.Decode(-75625486));
            builder.Append(element).Append(System.Environment.NewLine);
        }

        return builder.ToString();
    }
}

/// <summary>
/// Collects a sequence into an array plus a count; only the first Count slots of Items are
/// meaningful. A default instance has null Items and Count 0.
/// </summary>
internal struct ArrayBuffer<T0>
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal T0[] Items;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal int Count;

    internal ArrayBuffer(IEnumerable<T0> source) {
        ICollection<T0> collection = source as ICollection<T0>;
        T0[] items = null;
        int count = 0;

        // A known-size collection is copied in one step into an exactly sized array; an empty one
        // leaves Items null.
        if (collection != null) {
            count = collection.Count;
            if (count > 0) {
                items = new T0[count];
                collection.CopyTo(items, 0);
            }
        } else {
            // Otherwise the array starts at 4 and doubles when full: 5 items grow it from 4 to 8,
            // leaving Count 5 and three unused slots.
            foreach (T0 item in source) {
                if (items != null) {
                    if (items.Length == count) {
                        T0[] grown = new T0[count * 2];
                        System.Array.Copy(items, 0, grown, 0, count);
                        items = grown;
                    }
                } else {
                    items = new T0[4];
                }

                items[count] = item;
                ++count;
            }
        }

        this.Items = items;
        this.Count = count;
    }

    internal T0[] ToArray() {
        // Zero count returns a new empty array, which also covers null Items.
        if (this.Count == 0) {
            return new T0[0];
        }

        // An exactly full buffer returns Items itself rather than a copy, so the caller shares
        // that array with this buffer.
        if (this.Items.Length == this.Count) {
            return this.Items;
        }

        // Otherwise the result is trimmed to Count: Count 5 in an array of 8 copies 5 items.
        T0[] result = new T0[this.Count];
        System.Array.Copy(this.Items, 0, result, 0, this.Count);
        return result;
    }
}
