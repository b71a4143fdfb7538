/*
 * Keeps a freehand curve annotation's points, segments, stroke width, line style and dash pattern
 * in the annotation's property dictionary, and builds its appearance from them. Setters write into
 * the properties or into the paint bag, and getters re-read the stored entries on every call, so
 * the properties hold the lasting state. Draw first calls MergePoints to push points and segments
 * into the properties. Then, when the annotation is locked, dirty or the owner's zfs().rwh() is
 * true, CreateAppearance bounds the curve, smooths each segment with GraphicsPath.AddCurve and
 * strokes it, and ApplyAppearance or the child list takes the result.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;

/// <summary>Annotation for path.</summary>
internal sealed class CurveElement : Annotation3
{
    private DocumentWriter2 document;
    /// <summary>
    /// Flat x,y list set through SetPoints, for example [10,20,30,40] for two points; MergePoints
    /// puts it in front of the segments.
    /// </summary>
    private List<float> points;
    /// <summary>
    /// One flat x,y list per stroke. GetSegments overwrites this from the stored property, so after
    /// any read it mirrors the properties.
    /// </summary>
    private List<System.Collections.Generic.List<float>> segments;
    private int[] dashPattern;
    private BorderStyle3 borderStyle = new BorderStyle3();
    private int borderWidth = 1;
    /// <summary>
    /// The width, style and dash setters write into this bag. It starts empty and is replaced in
    /// the constructor when the properties hold a paint entry; the getters read that stored entry
    /// rather than this field.
    /// </summary>
    private PropertyBag3 paintSettings = new PropertyBag3();

    /// <summary>Constructor.</summary>
    /// <param name="settings">annotation settings</param>
    /// <param name="doc">pdf document</param>
    /// <param name="rect">rectangle</param>
    internal CurveElement(PropertyBag3 settings, DocumentWriter2 doc, RectangleF rect)
        : base(settings, doc)
    {
        this.rqx(settings);
        this.document = doc;
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
        {
            // Only a PropertyBag3 result of WriteObject is kept; any other type makes
            // paintSettings null.
            this.paintSettings = this.document.WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;
        }
    }

    public SelectionSet GetStartMarker()
    {
        // Created on the first call and cached, so every call returns the same instance; the end
        // marker is built the same way, with false in place of true.
        if (this.alnf == null)
        {
            this.alnf = new SelectionSet(this.GetOwner(), this.GetProperties(), true);
        }
        return this.alnf;
    }

    public SelectionSet GetEndMarker()
    {
        if (this.alng == null)
        {
            this.alng = new SelectionSet(this.GetOwner(), this.GetProperties(), false);
        }
        return this.alng;
    }

    public List<float> GetPoints()
    {
        return this.ReadPoints();
    }

    public void SetPoints(List<float> value)
    {
        // The field keeps the caller's list itself, so later changes to it still reach
        // MergePoints, while the property gets the values copied by ToArray.
        this.points = value;
        ObjectArray2 path = new ObjectArray2(this.points.ToArray());
        ObjectArray2 array = new ObjectArray2();
        // The point array goes behind a ValueReference inside an outer array, the shape ReadPoints
        // expects when it takes element 0.
        array.Add(new ValueReference(path));
        this.GetProperties().SetEntry(StringResolver.Decode(-75577517), new ObjectArray2(array));
    }

    /// <summary>The list of path points.</summary>
    public List<System.Collections.Generic.List<float>> GetSegments()
    {
        // Every call rebuilds the list from the stored property and replaces the field, so a list
        // given to SetSegments lasts only until the next call here.
        this.segments = this.ReadSegments();
        return this.segments;
    }

    /// <summary>The list of path points.</summary>
    public void SetSegments(List<System.Collections.Generic.List<float>> value)
    {
        // Only the field changes; MergePoints writes it to the properties on the next Draw,
        // provided no GetSegments call replaces it first.
        this.segments = value;
    }

    /// <summary>Stroke width for the path annotation. Default value is 1.</summary>
    public int GetBorderWidth()
    {
        // Read from the stored paint bag on each call; 1 when the bag or its width entry is
        // missing.
        return this.ReadBorderWidth();
    }

    /// <summary>Stroke width for the path annotation.</summary>
    public void SetBorderWidth(int value)
    {
        this.borderWidth = value;
        this.paintSettings.SetEntry(StringResolver.Decode(-75685414), new NumericValue(this.borderWidth));
        this.StorePaintSettings();
    }

    private void StorePaintSettings()
    {
        // Puts the paint bag into the properties when no paint entry is stored yet.
        if (!this.GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
        {
            this.GetProperties().SetEntry(StringResolver.Decode(-75575025), this.paintSettings);
        }
    }

    public BorderStyle3 GetBorderStyle()
    {
        return this.ReadBorderStyle();
    }

    public void SetBorderStyle(BorderStyle3 value)
    {
        // Each style becomes a name under the style key, and the Solid name is the same string as
        // the key itself. Enum values outside these five leave the entry as it was;
        // ParseBorderStyle maps the names back.
        this.borderStyle = value;
        if (this.borderStyle == BorderStyle3.Solid)
        {
            this.paintSettings.SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75685778)));
        }
        else if (this.borderStyle == BorderStyle3.Inset)
        {
            this.paintSettings.SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75685020)));
        }
        else if (this.borderStyle == BorderStyle3.Dashed)
        {
            this.paintSettings.SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75684883)));
        }
        else if (this.borderStyle == BorderStyle3.Beveled)
        {
            this.paintSettings.SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75685317)));
        }
        else if (this.borderStyle == BorderStyle3.Underline)
        {
            this.paintSettings.SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75685872)));
        }
        this.StorePaintSettings();
    }

    public int[] GetDashPattern()
    {
        // Empty array when no dash pattern is stored.
        return this.ReadDashPattern();
    }

    public void SetDashPattern(int[] value)
    {
        // The ints are written as an array under the same key string that SetBorderStyle uses as
        // the Dashed name.
        this.dashPattern = value;
        ObjectArray2 tempDick = new ObjectArray2(this.dashPattern);
        this.paintSettings.SetEntry(StringResolver.Decode(-75684883), tempDick);
        this.StorePaintSettings();
    }

    private List<float> ReadPoints()
    {
        // Only the first stored segment is read, and each of its entries must be a NumericValue
        // because the foreach casts it. Returns an empty list when the points key is missing.
        List<float> list = new List<float>();
        ObjectArray2 tempStrings = null;
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75577517)))
        {
            tempStrings = this.document.WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75577517))) as ObjectArray2;
            ObjectArray2 array = this.document.WriteObject(tempStrings[0]) as ObjectArray2;
            if (array != null)
            {
                foreach (NumericValue v in array)
                {
                    list.Add(v.FloatValue());
                }
            }
        }

        return list;
    }

    private List<System.Collections.Generic.List<float>> ReadSegments()
    {
        List<System.Collections.Generic.List<float>> list = new List<System.Collections.Generic.List<float>>();
        ObjectArray2 tempStrings = null;
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75577517)))
        {
            tempStrings = this.document.WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75577517))) as ObjectArray2;
            // Each outer entry becomes one list; for example, stored [[10,20,30,40],[0,0,5,5]]
            // gives two lists of four floats. SetPoints stores a reference per entry and
            // MergePoints a plain array, and both forms pass through WriteObject here.
            for (int i = 0; i < tempStrings.GetCount(); i++)
            {
                var dict = this.document.WriteObject(tempStrings[i]) as ObjectArray2;
                var aList = new List<float>();

                var segment = this.document.WriteObject(dict) as ObjectArray2;
                foreach (NumericValue j in segment)
                {
                    aList.Add(j.FloatValue());
                }
                list.Add(aList);
            }
        }
        return list;
    }
    private int ReadBorderWidth()
    {
        // Default when the paint bag or its width entry is missing. The width entry is cast
        // straight to NumericValue, without going through WriteObject.
        int strokeWidth = 1;

        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
        {
            PropertyBag3 paint = this.document.WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;

            if (paint.ContainsKey2(StringResolver.Decode(-75685414)))
            {
                strokeWidth = (paint.GetValue(StringResolver.Decode(-75685414)) as NumericValue).IntValue();
            }
        }
        return strokeWidth;
    }

    private BorderStyle3 ReadBorderStyle()
    {
        // Solid when nothing is stored; a stored name is mapped by ParseBorderStyle.
        BorderStyle3 lineStyle = BorderStyle3.Solid;

        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
        {
            PropertyBag3 paint = this.document.WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;

            if (paint.ContainsKey2(StringResolver.Decode(-75685778)))
            {
                PdfName lineSt = paint.GetValue(StringResolver.Decode(-75685778)) as PdfName;
                // The name text is compared with the same strings SetBorderStyle writes.
                lineStyle = this.ParseBorderStyle(lineSt.GetName().ToString());
            }
        }

        return lineStyle;
    }

    private BorderStyle3 ParseBorderStyle(string lineStyle)
    {
        // Unknown names fall through to Solid, so reading a style never fails on an unexpected
        // name.
        BorderStyle3 lineStyleReturn = BorderStyle3.Solid;

        if (lineStyle == StringResolver.Decode(-75685778))
        {
            lineStyleReturn = BorderStyle3.Solid;
        }

        else if (lineStyle == StringResolver.Decode(-75684883))
        {
            lineStyleReturn = BorderStyle3.Dashed;
        }

        else if (lineStyle == StringResolver.Decode(-75685317))
        {
            lineStyleReturn = BorderStyle3.Beveled;
        }

        else if (lineStyle == StringResolver.Decode(-75685020))
        {
            lineStyleReturn = BorderStyle3.Inset;
        }

        else if (lineStyle == StringResolver.Decode(-75685872))
        {
            lineStyleReturn = BorderStyle3.Underline;
        }
        return lineStyleReturn;
    }
    private int[] ReadDashPattern()
    {
        PropertyBag3 paint = null;
        // Empty result when no paint bag or no dash entry is stored; each stored element must be a
        // NumericValue, or the cast yields null.
        List<int> list = new List<int>();
        ObjectArray2 array = null;
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
        {
            paint = this.document.WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;
            if (paint.ContainsKey2(StringResolver.Decode(-75684883)))
            {
                array = this.document.WriteObject(paint.GetValue(StringResolver.Decode(-75684883))) as ObjectArray2;
                for (int i = 0; i < array.GetCount(); i++)
                {
                    list.Add((array[i] as NumericValue).IntValue());
                }
            }
        }
        return list.ToArray();
    }

    private void UpdateBounds()
    {
        // GetSegments re-reads the properties and refreshes the field before the count check, so
        // the bounds come from the stored data.
        if (this.GetSegments() != null && this.segments.Count > 0)
        {
            List<float> pathPointsList = new List<float>();
            for (int i = 0; i < this.segments.Count; i++)
            {
                // Null and odd-length segments are skipped, so an unpaired trailing coordinate
                // never shifts the pairing of later segments.
                if (this.segments[i] != null && this.segments[i].Count % 2 == 0)
                {
                    for (int j = 0; j < this.segments[i].Count; j++)
                    {
                        pathPointsList.Add(this.segments[i][j]);
                    }
                }
            }
            int k = 0;
            // Half the flat count; for example, 6 floats give 3 points.
            PointF[] pathPoints = new PointF[pathPointsList.Count / 2];
            for (int i = 0; i < pathPointsList.Count; i += 2)
            {
                pathPoints[k] = new PointF(pathPointsList[i], pathPointsList[i + 1]);
                k++;
            }

            System.Drawing.Drawing2D.GraphicsPath path = new System.Drawing.Drawing2D.GraphicsPath();
            // All kept segments are joined into one curve with tension 1, and only its bounding
            // box is used here.
            path.AddCurve(pathPoints, 1f);
            this.__n7baff8b3f8efde746a3d1825(path.GetBounds());

            // Grows the box by the stroke width on every side. For example, bounds (10,20,100,50)
            // with width 2 become (8,18,104,54). GetBorderWidth re-reads the properties on each of
            // its four calls.
            this.__n7baff8b3f8efde746a3d1825(new RectangleF(this.__ncce2382315a208291b92788f().X - this.GetBorderWidth(), this.__ncce2382315a208291b92788f().Y - this.GetBorderWidth(), this.__ncce2382315a208291b92788f().Width + 2 * this.GetBorderWidth(), this.__ncce2382315a208291b92788f().Height + 2 * this.GetBorderWidth()));
        }
    }

    protected override void Draw()
    {
        this.ClampToPage();

        // Must run before CreateAppearance, which re-reads the segments from the properties
        // through UpdateBounds; points and segments set since the last Draw reach the appearance
        // only after this writes them.
        this.MergePoints();

        // An appearance is built when the annotation is locked, when the owner's zfs().rwh() is
        // true, or when it is dirty; CreateAppearance itself returns null unless IsDirty holds.
        if (this.IsLocked() || (this.GetOwner().zfs().rwh() || this.IsDirty()))
        {
            PdfPage3 temp = this.CreateAppearance();
            if (this.IsLocked() || this.GetOwner().zfs().rwh())
            {
                // The cast requires the owner to be a DocumentCanvas and throws
                // InvalidCastException otherwise. ApplyAppearance also accepts a null temp, which
                // is what arrives when the annotation is not dirty.
                this.ApplyAppearance((DocumentCanvas)this.GetOwner(), temp);
            }
            else
            {
                if (temp != null)
                {
                    // Dirty but neither locked nor rwh: the new appearance goes to the children
                    // through alrb, and the children object is stored by reference under the key
                    // ApplyAppearance checks.
                    this.Children().alrb(temp);
                    this.GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference((ISource)this.Children()));
                }
            }
        }

        if (this.IsVisible())
        {
            this.DrawContent();
        }
    }

    //set path
    private PdfPage3 CreateAppearance()
    {
        // Returns null when not dirty, leaving the caller to reuse or rebuild a stored appearance.
        if (this.IsDirty())
        {
            // Refreshes the segments field and the bounds first, so the rectangle below is the
            // widened one.
            this.UpdateBounds();
            RectangleF rect = new RectangleF(this.__ncce2382315a208291b92788f().X, this.__ncce2382315a208291b92788f().Y, this.__ncce2382315a208291b92788f().Width, this.__ncce2382315a208291b92788f().Height);
            PdfPage3 temp = new PdfPage3(rect);
            this.rra(temp.aelt);
            temp.autoStart = false;
            PageCanvas gfx = temp.GetOrCreateWriter();
            //adding path data
            if (this.segments != null && this.segments.Count > 0)
            {
                for (int j = 0; j < this.segments.Count; j++)
                {
                    // Odd-length segments are skipped, as in UpdateBounds.
                    if (this.segments[j].Count % 2 == 0)
                    {
                        float[] array = this.segments[j].ToArray();
                        PointF[] pathPointsList = new PointF[array.Length / 2];
                        int k = 0;
                        for (int i = 0; i < array.Length; i += 2)
                        {
                            pathPointsList[k] = new PointF(array[i], array[i + 1]);
                            k++;
                        }

                        PointF[] pathPoints = new PointF[k + k * 2 - 2];

                        //Calculating Bezier points
                        System.Drawing.Drawing2D.GraphicsPath pa = new System.Drawing.Drawing2D.GraphicsPath();
                        // AddCurve with tension 1 stores the spline through k knots as k-1 cubic
                        // Béziers, so PathPoints holds 3k-2 points (for example, 10 for 4 knots),
                        // and PathTypes marks the start and Bézier points.
                        pa.AddCurve(pathPointsList, 1f);
                        pathPoints = pa.PathPoints;

                        //Creating path with Bezier points
                        if (pathPoints != null)
                        {
                            PointF[] points = pathPoints;
                            // PathPoints returns a new array, so negating Y here leaves pa
                            // untouched; BezierPath gets the flipped points with pa's point types.
                            for (int i = 0; i < points.Length; i++)
                            {
                                System.Drawing.PointF p = points[i];
                                points[i] = new PointF(p.X, -p.Y);
                            }
                            BezierPath path = new BezierPath(points, pa.PathTypes);

                            //draw the path
                            if (this.Opacity() < 1)
                            {
                                RenderContext opacity = gfx.PushState();
                                gfx.WriteFontSize(this.Opacity());
                                // The stroke uses FillColor and the stored border width.
                                gfx.StrokePath(new Pen2(this.FillColor(), this.GetBorderWidth()), path);
                                gfx.RestoreState(opacity);
                            }
                            else
                            {
                                gfx.StrokePath(new Pen2(this.FillColor(), this.GetBorderWidth()), path);
                            }
                        }
                    }
                }
                // The rectangle is stored only when segments exist; with none, temp is still
                // returned with nothing drawn on it.
                this.GetProperties().SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(rect));
            }
            return temp;
        }
        return null;
    }

    private void ApplyAppearance(DocumentCanvas page, PdfPage3 temp)
    {
        //set path stamp
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && temp == null)
        {
            PropertyBag3 tempDict = DocumentWriter2.UnwrapIndirect(this.GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
            if (tempDict != null)
            {
                tempDict = DocumentWriter2.UnwrapIndirect(tempDict.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
                if (tempDict != null)
                {
                    PdfStream2 xForm = tempDict as PdfStream2;
                    if (xForm != null)
                    {
                        temp = new PdfPage3(xForm);
                        if (temp != null)
                        {
                            // rre receives the stored dictionary, and its result is the flag
                            // passed to DrawSelf.
                            bool bounds = this.rre(tempDict);
                            this.DrawSelf(temp, bounds);
                        }
                    }
                }
                else
                {
                    // rre(true) runs before CreateAppearance, which builds only while IsDirty
                    // holds; a null result draws nothing.
                    this.rre(true);
                    temp = this.CreateAppearance();
                    if (temp != null)
                    {
                        bool bounds = this.rre(temp.aelt);
                        this.DrawSelf(temp, bounds);
                    }
                }
            }
        }
        else if (!this.GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && temp == null)
        {
            this.rre(true);
            temp = this.CreateAppearance();
            if (temp != null)
            {
                bool bounds = this.rre(temp.aelt);
                this.DrawSelf(temp, bounds);
            }
        }
        else if (!this.GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && temp != null)
        {
            bool bounds = this.rre(temp.aelt);
            this.DrawSelf(temp, bounds);
        }
        else if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && temp != null)
        {
            bool bounds = this.rre(temp.aelt);
            this.DrawSelf(temp, bounds);
        }
    }

    private void MergePoints()
    {
        // Nothing happens when neither points nor segments are set; otherwise the stored path
        // entry is rewritten below.
        if (this.points != null || this.segments != null)
        {
            //if path and paths are set
            if (this.points != null && this.segments != null)
            {
                // The comparison is by value; the segments field receives points at index 0
                // unless its first segment already holds the same values.
                if (this.segments.Count == 0 || !this.segments[0].SequenceEqual(this.points))
                {
                    this.segments.Insert(0, this.points);
                }
            }
            //path only
            else if (this.points != null && this.segments == null)
            {
                // Points alone become a one-segment list.
                List<System.Collections.Generic.List<float>> temp = new List<System.Collections.Generic.List<float>>();
                temp.Add(this.points);
                this.SetSegments(temp);
            }
            // Segments are stored as an array of plain float arrays, one per segment; for example,
            // [[1,2,3,4]] for a single two-point stroke.
            List<ObjectArray2> tempDic = new List<ObjectArray2>();
            for (int i = 0; i < this.segments.Count; i++)
            {
                ObjectArray2 array = new ObjectArray2(this.segments[i].ToArray());
                tempDic.Add(array);
            }
            this.GetProperties().SetEntry(StringResolver.Decode(-75577517), new ObjectArray2(tempDic));
        }
    }

    /// <summary>Calculates control points to be set up to create curve from points</summary>
    private void GetCurveControlPoints(PointF[] knots, out PointF[] firstControlPoints, out PointF[] secondControlPoints)
    {
        // For n+1 knots, returns n first and n second control points, one pair for each Bézier
        // piece from knot i to knot i+1. They are chosen so that the joined curve passes through
        // every knot with matching first and second derivatives at the inner knots. Null knots
        // throw ArgumentNullException.
        if (knots == null)
            throw new ArgumentNullException(StringResolver.Decode(-75579167));

        int n = knots.Length - 1;
        // Fewer than two knots give n < 1 and throw ArgumentException.
        if (n < 1)
            throw new ArgumentException(StringResolver.Decode(-75577425), StringResolver.Decode(-75579140));

        //calculate firstControlPoints
        if (n == 1)
        {
            // Caso especial Bezier con un segmento.
            // P1 = (2P0 + P3) / 3
            firstControlPoints = new PointF[1];
            // For example, knots (0,0) and (3,6) give first (1,2) and second (2,4), the thirds of
            // the straight line.
            firstControlPoints[0].X = (2.0f * knots[0].X + knots[1].X) / 3.0f;
            firstControlPoints[0].Y = (2.0f * knots[0].Y + knots[1].Y) / 3.0f;

            // calculo del segundo punto de control
            // secondControlPoints[0] = 2 firstControlPoints[0] - P0
            secondControlPoints = new PointF[1];
            secondControlPoints[0].X = 2.0f * firstControlPoints[0].X - knots[0].X;
            secondControlPoints[0].Y = 2.0f * firstControlPoints[0].Y - knots[0].Y;
            return;
        }

        //Calculo de firstControlPoints en caso de que n sea mayor a 1
        double[] rhs = new double[n];

        // Set right hand side X values
        for (int i = 1; i < n - 1; ++i)
            rhs[i] = 4 * knots[i].X + 2 * knots[i + 1].X;
        // The rows are P0+2P1 first, 4Pi+2Pi+1 inside and (8Pn-1+Pn)/2 last, matching the diagonal
        // 2, 4…4, 3.5 that GetFirstControlPoints assumes; with n = 2 the inner loop is skipped.
        rhs[0] = knots[0].X + 2 * knots[1].X;
        rhs[n - 1] = (8 * knots[n - 1].X + knots[n].X) / 2.0;
        // Getting firstControlPoints X values
        double[] x = GetFirstControlPoints(rhs);

        // Set right hand side Y values
        for (int i = 1; i < n - 1; ++i)
            rhs[i] = 4 * knots[i].Y + 2 * knots[i + 1].Y;
        rhs[0] = knots[0].Y + 2 * knots[1].Y;
        rhs[n - 1] = (8 * knots[n - 1].Y + knots[n].Y) / 2.0;
        // Getting firstControlPoints Y values
        double[] y = GetFirstControlPoints(rhs);

        //Calculating firstControlPoints
        firstControlPoints = new PointF[n];
        secondControlPoints = new PointF[n];
        // Inner second points reflect the next first point through the shared knot, which keeps
        // the tangent continuous; the last one is the midpoint of the final knot and the last
        // first point.
        for (int i = 0; i < n; ++i)
        {
            // For example, knots (0,0),(1,1),(2,0) give first points (1/3,0.5) and (4/3,1) and
            // second points (2/3,1) and (5/3,0.5).
            firstControlPoints[i] = new PointF(Convert.ToSingle(x[i]), Convert.ToSingle(y[i]));
            //Setting the corresponding second control point
            if (i < n - 1)
                secondControlPoints[i] = new PointF(Convert.ToSingle(2 * knots[i + 1].X - x[i + 1]), Convert.ToSingle(2 * knots[i + 1].Y - y[i + 1]));
            else
                secondControlPoints[i] = new PointF(Convert.ToSingle((knots[n].X + x[n - 1]) / 2), Convert.ToSingle((knots[n].Y + y[n - 1]) / 2));
        }
    }

    private double[] GetFirstControlPoints(double[] rhs)
    {
        // Solves a tridiagonal system with 1 on both off-diagonals and 2, 4…4, 3.5 on the diagonal
        // by forward elimination and then back substitution; the one-piece case is handled in
        // GetCurveControlPoints before this is called.
        int n = rhs.Length;
        double[] x = new double[n]; // control points X values
        double[] tmp = new double[n];

        double b = 2.0;
        x[0] = rhs[0] / b;
        for (int i = 1; i < n; i++) //Tridiagonal solver-specific decomposition from LU Method
        {
            tmp[i] = 1 / b;
            // tmp keeps 1/b of the previous row for the back substitution. For example, rhs [2,5]
            // gives x [1, 4/3] going forward, then x0 becomes 1 - 0.5·4/3 = 1/3.
            b = (i < n - 1 ? 4.0 : 3.5) - tmp[i];
            x[i] = (rhs[i] - x[i - 1]) / b;
        }
        for (int i = 1; i < n; i++)
            x[n - i - 1] -= tmp[n - i] * x[n - i]; // Replacement

        return x;
    }
}
