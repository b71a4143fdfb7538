/*
 * Renders a polygon annotation by reading vertex coordinates and border settings from the
 * annotation's property dictionary and turning them into points. It then paints either a plain
 * polyline or a cloud-style outline through BuildOutline. Draw works in two phases. When the
 * annotation is dirty, it rebuilds an appearance form sized to the vertices plus the border width
 * and paints into it. When it is locked or the canvas's zfs() reports rwh(), and it is not dirty,
 * it draws the stored appearance stream, or else paints the shape straight onto the page record or
 * the binding. Opacity below 1 is applied inside a pushed graphics state that is restored after
 * painting.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

internal sealed class BorderRenderer : Annotation3
{
    /// <summary>
    /// Resolves possibly indirect values, such as the border dictionary, into the objects they
    /// refer to.
    /// </summary>
    private DocumentWriter2 document;
    /// <summary>
    /// Filled first from the dash array ReadBorder sees, and refreshed by Draw from each freshly
    /// read dash array before that pattern is handed to the pen.
    /// </summary>
    private float[] cachedDashes;
    /// <summary>
    /// Holds the last border passed to SetSegments; reads do not use it and always re-parse the
    /// dictionary through ReadBorder.
    /// </summary>
    private AnnotationBorder currentBorder = new AnnotationBorder();

    internal BorderRenderer(PropertyBag3 destination, DocumentWriter2 doc, System.Drawing.RectangleF bounds, string name) : base(destination, doc)
    {
        // A null name is rejected before rqx runs or the document is stored; the base constructor
        // has already run by then.
        if (name == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75578878));
        }

        rqx(destination);
        this.document = doc;
        this.__n7baff8b3f8efde746a3d1825(name);
    }

    /// <summary>
    /// Created on first call and cached in alnf, so every later call returns the same SelectionSet
    /// built over the canvas and properties with the flag true.
    /// </summary>
    public SelectionSet PrimaryStroke()
    {
        if (this.alnf == null)
        {
            this.alnf = new SelectionSet(this.aenj(), this.GetProperties(), true);
        }

        return this.alnf;
    }

    /// <summary>
    /// Same lazy pattern as PrimaryStroke, but cached separately in alng and built with the flag
    /// false.
    /// </summary>
    public SelectionSet SecondaryStroke()
    {
        if (this.alng == null)
        {
            this.alng = new SelectionSet(this.aenj(), this.GetProperties(), false);
        }

        return this.alng;
    }

    /// <summary>
    /// Re-parses the border dictionary on every call rather than returning currentBorder, and each
    /// parse also rewrites the stored dash array; Draw calls this several times per pass.
    /// </summary>
    public AnnotationBorder GetPathSegments()
    {
        return this.ReadBorder();
    }

    /// <summary>
    /// Writing the border into the properties under the border key lets the next GetPathSegments
    /// read these values back.
    /// </summary>
    public void SetSegments(AnnotationBorder v)
    {
        this.currentBorder = v;
        this.GetProperties().SetWrapped(StringResolver.Decode(-75575025), this.currentBorder);
    }

    /// <summary>
    /// Returns null when the vertex key is missing or its value is not an array; otherwise returns
    /// every element converted through IntValue, in stored order.
    /// </summary>
    public int[] GetPointIndices()
    {
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75574916)))
        {
            ObjectArray2 vertices = this.GetProperties().GetValue(StringResolver.Decode(-75574916)) as ObjectArray2;
            if (vertices != null)
            {
                // array of values for path, alternating x and y coordinates
                int[] arr = new int[vertices.GetCount()];
                int x = 0;
                // The typed foreach casts each element, so a non-numeric entry throws
                // InvalidCastException.
                foreach (NumericValue val in vertices)
                {
                    arr[x] = val.IntValue();
                    x++;
                }

                return arr;
            }
        }

        return null;
    }

    private AnnotationBorder ReadBorder()
    {
        // When the dictionary has no border entry, the defaults of a fresh AnnotationBorder are
        // returned.
        AnnotationBorder border = new AnnotationBorder();

        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
        {
            // The border entry may be indirect, so it is resolved through the document before its
            // keys are read.
            PropertyBag3 borderDict = this.document.WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;

            // border width
            if (borderDict.ContainsKey2(StringResolver.Decode(-75685414)))
            {
                border.SetWidth((borderDict.GetValue(StringResolver.Decode(-75685414)) as NumericValue).IntValue());
            }

            // border style
            if (borderDict.ContainsKey2(StringResolver.Decode(-75685778)))
            {
                PdfName styleName = borderDict.GetValue(StringResolver.Decode(-75685778)) as PdfName;
                border.SetStyle(this.ParseBorderStyle(styleName.GetName().ToString()));
            }

            // border dashes
            if (borderDict.ContainsKey2(StringResolver.Decode(-75684883)))
            {
                ObjectArray2 dashArray = borderDict.GetValue(StringResolver.Decode(-75684883)) as ObjectArray2;

                // cached dashes
                if (this.cachedDashes == null)
                {
                    this.cachedDashes = new float[dashArray.GetCount()];

                    for (int i = 0; i < dashArray.GetCount(); i++)
                    {
                        this.cachedDashes[i] = (dashArray.GetChildren()[i] as NumericValue).FloatValue();
                    }
                }

                // The array is cleared and refilled with its first two values (a lone value is
                // repeated), so [3, 2] stays [3, 2] with dash length 3, in the stored dictionary
                // as well.
                int w = (dashArray[0] as NumericValue).IntValue();
                int gap = dashArray.GetCount() > 1 ? (dashArray[1] as NumericValue).IntValue() : w;
                dashArray.Clear();
                dashArray.Insert(0, new NumericValue(w));
                dashArray.Insert(1, new NumericValue(gap));
                border.SetDashLength(w);
            }
        }

        return border;
    }

    private BorderStyle2 ParseBorderStyle(string temp)
    {
        // A name that matches none of the cases falls back to Solid.
        BorderStyle2 borderStyle = BorderStyle2.Solid;

        if (temp == StringResolver.Decode(-75685778))
        {
            borderStyle = BorderStyle2.Solid;
        }
        else if (temp == StringResolver.Decode(-75684883))
        {
            borderStyle = BorderStyle2.Dashed;
        }
        else if (temp == StringResolver.Decode(-75685317))
        {
            borderStyle = BorderStyle2.Beveled;
        }
        else if (temp == StringResolver.Decode(-75685020))
        {
            borderStyle = BorderStyle2.Inset;
        }
        else if (temp == StringResolver.Decode(-75685872))
        {
            borderStyle = BorderStyle2.Underline;
        }

        return borderStyle;
    }

    private PointF[] GetPolygonPoints()
    {
        PointF[] points = null;
        DocumentCanvas page = this.aenj();
        // Before the vertices are read, the canvas's zfs() state is synced from the selection
        // model; the argument passed to rwg is true here, because it was just tested.
        if (this.aenj().zfs().GetCount() > 0)
        {
            if (page.GetSelectionModel().rwh())
            {
                this.aenj().zfs().rwg(page.GetSelectionModel().rwh());
            }
        }

        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75574916)))
        {
            ObjectArray2 vertices = this.GetProperties().GetValue(StringResolver.Decode(-75574916)) as ObjectArray2;
            if (vertices != null)
            {
                // array of values for path, alternating x and y coordinates
                int[] polygon = new int[vertices.GetCount()];
                int t = 0;
                foreach (NumericValue val in vertices)
                {
                    polygon[t] = val.IntValue();
                    t++;
                }

                // points of polygon
                points = new PointF[(polygon.Length / 2)];
                int index = 0;
                int p = 0;

                while (p < polygon.Length)
                {
                    float height = this.aenj().__n2233a72ebfd72adeb1235ea9().Height;
                    // Locked annotations, or a canvas where zfs().rwh() holds, get y measured down
                    // from the canvas height: with height 792, a stored y of 100 becomes 692.
                    // Otherwise y is only negated, so 100 becomes -100.
                    if (this.IsLocked() || this.aenj().zfs().rwh())
                    {
                        points[index] = new PointF(polygon[p], height - polygon[p + 1]);
                    }
                    else
                    {
                        points[index] = new PointF(polygon[p], -polygon[p + 1]);
                    }

                    index++;
                    p += 2;
                }
            }
        }

        return points;
    }

    protected override void Draw()
    {
        var page = this.aenj();
        // Same selection sync as in GetPolygonPoints, done before any painting.
        var count = this.aenj().zfs().GetCount();
        RenderContext state = null;
        if (count > 0)
        {
            if (page.GetSelectionModel().rwh())
            {
                this.aenj().zfs().rwg(page.GetSelectionModel().rwh());
            }
        }

        System.Drawing.RectangleF bbox3 = System.Drawing.RectangleF.Empty;
        // When GetBinding returns non-null, direct painting goes to that target instead of the
        // canvas's current record.
        var g = this.GetBinding();
        if (this.IsDirty())
        {
            // The stored rectangle is captured before the appearance is rebuilt and written back
            // afterwards, so this pass leaves that entry unchanged.
            System.Drawing.RectangleF storedBounds = (this.GetProperties()[new PdfName(StringResolver.Decode(-75575781))] as ObjectArray2).GetBounds();
            var desiredLocation = this.__ncce2382315a208291b92788f();
            var displayLocation = page.__n2233a72ebfd72adeb1235ea9();

            // The form box grows the desired location by the border width on each side, with y
            // counted from the bottom of the display. Example: display height 792, location Y 100
            // and height 50, width 2 gives y = 792 - 100 - 2 - 50 = 640 and a size of (Width + 4,
            // 54).
            float x = desiredLocation.X - this.GetPathSegments().GetWidth();
            float y = displayLocation.Height - desiredLocation.Y - this.GetPathSegments().GetWidth() - desiredLocation.Height;
            bbox3 = new System.Drawing.RectangleF(x, y, desiredLocation.Width + (2 * this.GetPathSegments().GetWidth()), desiredLocation.Height + (2 * this.GetPathSegments().GetWidth()));

            // The children object is stored under the appearance key and checked straight away, so
            // the form is built only if the store left a value there.
            this.GetProperties().SetWrapped(StringResolver.Decode(-75574937), this.Children());

            if (this.GetProperties().GetValue(StringResolver.Decode(-75574937)) != null)
            {
                // A new form over the grown box is attached with autoStart off; parent is the
                // writer that the dirty, unlocked path paints into.
                this.Children().alrb(new PdfPage3(bbox3));
                this.Children().alrb().autoStart = false;
                var parent = this.Children().alrb().GetOrCreateWriter();
                ColorStyle labelBrush = null;
                // The brush comes from StrokeColor and is created only when its alpha is non-zero;
                // the pen comes from FillColor.
                if (this.StrokeColor().GetAlphaByte() != 0)
                {
                    labelBrush = new ColorStyle(this.StrokeColor());
                }

                Pen2 transparentEdge = null;
                // With a zero border width, no pen is created and the polyline is painted with the
                // brush alone.
                if (this.GetPathSegments().GetWidth() > 0)
                {
                    transparentEdge = new Pen2(this.FillColor(), this.GetPathSegments().GetWidth());
                }

                if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
                {
                    // border dashes
                    PropertyBag3 temppdfDictionary = null;
                    // The border entry is resolved by hand here, whether it is a reference or a
                    // direct dictionary.
                    if (this.GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75575025))] is ValueReference)
                    {
                        temppdfDictionary = (this.GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75575025))] as ValueReference).GetValue() as PropertyBag3;
                    }
                    else
                    {
                        temppdfDictionary = this.GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75575025))] as PropertyBag3;
                    }

                    if (transparentEdge != null && temppdfDictionary.ContainsKey2(StringResolver.Decode(-75684883)))
                    {
                        ObjectArray2 dashArray = temppdfDictionary.GetEntries()[new PdfName(StringResolver.Decode(-75684883))] as ObjectArray2;
                        // cached dashes
                        float[] dashes = new float[dashArray.GetCount()];
                        for (int i = 0; i < dashArray.GetCount(); i++)
                        {
                            dashes[i] = (dashArray.GetChildren()[i] as NumericValue).FloatValue();
                        }

                        // The dashed style is switched on only when the border dictionary carries
                        // a dash array; the pattern is set from the freshly read values, which
                        // also refresh cachedDashes.
                        transparentEdge.DashStyle(DashKind.Dash);
                        transparentEdge.dashPatternScaled = true;
                        transparentEdge.DashPattern(dashes);
                        this.cachedDashes = dashes;
                    }
                }

                // Locked annotations paint straight to the page record or the binding; otherwise
                // painting goes into the appearance writer.
                if (this.IsLocked() || this.aenj().zfs().rwh())
                {
                    this.rqx(this.aenj(), this);
                    if (this.Opacity() < 1)
                    {
                        // Opacity is applied through WriteFontSize inside a pushed state, and the
                        // same state object is restored once painting ends.
                        state = this.aenj().GetCurrentRecord().PushState();
                        this.aenj().GetCurrentRecord().WriteFontSize(this.Opacity());
                    }

                    // The presence of the effect key selects the cloud-style outline over a plain
                    // polyline.
                    if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75519971)))
                    {
                        this.rqx(this.__ncce2382315a208291b92788f(), (PdfPage4)null, this.aenj());
                        // An effect intensity of exactly 1 gives a cloud width of 5; any other
                        // value gives 10.
                        var effectEntry = this.GetProperties()[new PdfName(StringResolver.Decode(-75519971))];
                        float orginalWidthOfEdge = ((((effectEntry is ValueReference ? (effectEntry as ValueReference).GetValue() : effectEntry) as PropertyBag3).GetEntries()[new PdfName(StringResolver.Decode(-75685020))] as NumericValue).FloatValue() == 1f) ? 5f : 10f;
                        if (orginalWidthOfEdge > 0f)
                        {
                            GraphicsPath gp = new GraphicsPath();
                            gp.AddPolygon(this.GetPolygonPoints());

                            // draw appropriate cloudy border too
                            if (gp.PathPoints[0].Y > gp.PathPoints[gp.PathPoints.Length - 1].Y)
                            {
                                gp.Reverse();
                            }

                            if (g != null)
                            {
                                this.BuildOutline(g, labelBrush, transparentEdge, orginalWidthOfEdge, 0.833f, gp.PathPoints, false);
                            }
                            else
                            {
                                this.BuildOutline(this.aenj().GetCurrentRecord(), labelBrush, transparentEdge, orginalWidthOfEdge, 0.833f, gp.PathPoints, false);
                            }
                        }
                        else
                        {
                            if (g != null)
                            {
                                g.PaintPolyline(transparentEdge, labelBrush, this.GetPolygonPoints());
                            }
                            else
                            {
                                this.aenj().GetCurrentRecord().PaintPolyline(transparentEdge, labelBrush, this.GetPolygonPoints());
                            }
                        }
                    }
                    else
                    {
                        if (g != null)
                        {
                            g.PaintPolyline(transparentEdge, labelBrush, this.GetPolygonPoints());
                        }
                        else
                        {
                            this.aenj().GetCurrentRecord().PaintPolyline(transparentEdge, labelBrush, this.GetPolygonPoints());
                        }
                    }

                    if (this.Opacity() < 1)
                    {
                        page.GetCurrentRecord().RestoreState(state);
                    }
                }
                else
                {
                    if (this.Opacity() < 1)
                    {
                        state = parent.PushState();
                        parent.WriteFontSize(this.Opacity());
                    }

                    if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75519971)))
                    {
                        this.rqx(this.__ncce2382315a208291b92788f(), (PdfPage4)null, this.aenj());
                        var effectEntry = this.GetProperties()[new PdfName(StringResolver.Decode(-75519971))];
                        float orginalWidthOfEdge = ((((effectEntry is ValueReference ? (effectEntry as ValueReference).GetValue() : effectEntry) as PropertyBag3).GetEntries()[new PdfName(StringResolver.Decode(-75685020))] as NumericValue).FloatValue() == 1f) ? 5f : 10f;

                        GraphicsPath gp = new GraphicsPath();
                        gp.AddPolygon(this.GetPolygonPoints());

                        // draw appropriate cloudy border too
                        if (gp.PathPoints[0].Y > gp.PathPoints[gp.PathPoints.Length - 1].Y)
                        {
                            var temp_points = new PointF[gp.PathPoints.Length];
                            for (int i = 0; i < gp.PathPoints.Length; i++)
                            {
                                var temppoint = gp.PathPoints[i];
                                temppoint.Y = -temppoint.Y;
                                temp_points[i] = temppoint;
                            }

                            gp = new GraphicsPath();
                            gp.AddPolygon(temp_points);
                            this.BuildOutline(parent, labelBrush, transparentEdge, orginalWidthOfEdge, 0.833f, gp.PathPoints, true);
                        }
                        else
                        {
                            this.BuildOutline(parent, labelBrush, transparentEdge, orginalWidthOfEdge, 0.833f, gp.PathPoints, false);
                        }
                    }
                    else
                    {
                        // Without the effect key, a plain polyline is painted into the appearance
                        // writer.
                        parent.PaintPolyline(transparentEdge, labelBrush, this.GetPolygonPoints());
                    }

                    if (this.Opacity() < 1)
                    {
                        parent.RestoreState(state);
                    }
                }

                // Restores the rectangle captured before painting.
                this.GetProperties().SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(storedBounds));
            }
        }

        // Display path for annotations that are not dirty but are locked, or whose canvas zfs()
        // reports rwh().
        if (this.IsLocked() && !this.IsDirty() || this.aenj().zfs().rwh() && !this.IsDirty())
        {
            if (this.GetProperties().GetValue(StringResolver.Decode(-75574937)) != null)
            {
                // The appearance entry and its inner entry may each be indirect, and both are
                // unwrapped; only a stream result is drawn as a form.
                PropertyBag3 temp_fil2 = DocumentWriter2.UnwrapIndirect(this.GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
                if (temp_fil2 != null)
                {
                    temp_fil2 = DocumentWriter2.UnwrapIndirect(temp_fil2.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
                    if (temp_fil2 != null)
                    {
                        var xobject = temp_fil2 as PdfStream2;
                        if (xobject != null)
                        {
                            var img = new PdfPage3(xobject);
                            if (img != null)
                            {
                                // Here the state is pushed whether or not opacity is below 1, so
                                // the restore after drawing always has a matching push.
                                state = page.GetCurrentRecord().PushState();
                                if (this.Opacity() < 1)
                                {
                                    this.aenj().GetCurrentRecord().WriteFontSize(this.Opacity());
                                }

                                // The rre result is passed to rqx, which computes the destination
                                // rectangle for the form.
                                var isImageMask = this.rre(temp_fil2);
                                var dest = this.rqx(this.__ncce2382315a208291b92788f(), page, img, isImageMask);
                                if (g != null)
                                {
                                    g.DrawFormCore(img, dest.Location, dest.Size);
                                }
                                else
                                {
                                    this.aenj().GetCurrentRecord().DrawFormCore(img, dest.Location, dest.Size);
                                }

                                page.GetCurrentRecord().RestoreState(state);
                                this.rqx(this.aenj(), this);
                            }
                        }
                    }
                }
            }
            else
            {
                this.rqx(this.aenj(), this);
                var transparentEdge = new Pen2(this.FillColor(), this.GetPathSegments().GetWidth());
                var borderColor = this.StrokeColor();
                // This path skips the brush when the color is empty, whereas the dirty path tests
                // alpha.
                ColorStyle labelBrush = borderColor.IsEmpty() ? null : new ColorStyle(borderColor);
                float originalWidthOfEdge;
                if (this.Opacity() < 1)
                {
                    state = page.GetCurrentRecord().PushState();
                    page.GetCurrentRecord().WriteFontSize(this.Opacity());
                }

                if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75519971)))
                {
                    this.rqx(this.__ncce2382315a208291b92788f(), (PdfPage4)null, this.aenj());
                    var effectEntry = this.GetProperties()[new PdfName(StringResolver.Decode(-75519971))];
                    // The effect entry is used whether it is stored directly or as a reference.
                    PropertyBag3 effectDict = (effectEntry is ValueReference ? (effectEntry as ValueReference).GetValue() : effectEntry) as PropertyBag3;
                    originalWidthOfEdge = ((effectDict.GetEntries()[new PdfName(StringResolver.Decode(-75685020))] as NumericValue).FloatValue() == 1f) ? 5f : 10f;
                    GraphicsPath gp = new GraphicsPath();
                    gp.AddPolygon(this.GetPolygonPoints());
                    if (g != null)
                    {
                        this.BuildOutline(g, labelBrush, transparentEdge, originalWidthOfEdge, 0.833f, gp.PathPoints, false);
                    }
                    else
                    {
                        this.BuildOutline(page.GetCurrentRecord(), labelBrush, transparentEdge, originalWidthOfEdge, 0.833f, gp.PathPoints, false);
                    }
                }
                else
                {
                    if (g != null)
                    {
                        g.PaintPolyline(transparentEdge, labelBrush, this.GetPolygonPoints());
                    }
                    else
                    {
                        this.aenj().GetCurrentRecord().PaintPolyline(transparentEdge, labelBrush, this.GetPolygonPoints());
                    }
                }

                if (this.Opacity() < 1)
                {
                    page.GetCurrentRecord().RestoreState(state);
                }
            }

            // Content is drawn last, on either display path, and only when the annotation is
            // visible.
            if (this.IsVisible())
            {
                this.DrawContent();
            }
        }
    }
}
