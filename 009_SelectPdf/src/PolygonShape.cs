/*
 * Polygon annotation built from a flat list of integer coordinates that alternate x and y.
 * UpdateBounds derives the bounding rectangle, and GetDevicePoints turns the pairs into drawing
 * points. Draw ties these together. When IsDirty holds, it recomputes the bounds, grows them by
 * the border width and paints an appearance onto a new PdfPage3. When IsLocked holds, it paints
 * the polyline straight onto a canvas. When IsLocked is false, it writes the points, border, layer
 * and (if dirty) the grown rectangle into the properties dictionary.
 */
using System.Drawing;

internal sealed class PolygonShape : ContentElement
{
    internal ObjectArray2 Points;

    private int layer;

    private AnnotationBorder props = new AnnotationBorder();

    /// <param name="contents"></param>
    /// <param name="destination"></param>
    public PolygonShape(int[] contents, string destination)
    {
        // The array is read in pairs, so it should hold an even number of values.
        Points = new ObjectArray2(contents);

        __n7baff8b3f8efde746a3d1825(destination);
    }

    /// <summary>
    /// The collection is created on the first call and cached in handleA, so later calls return the
    /// same instance. GetOuterPath does the same with the false flag and handleB.
    /// </summary>
    public NodeCollection GetInnerPath()
    {
        if (handleA != null)
        {
            return handleA;
        }

        NodeCollection annotInstance = new NodeCollection(this, true);

        handleA = annotInstance;

        return annotInstance;
    }

    public NodeCollection GetOuterPath()
    {
        if (handleB != null)
        {
            return handleB;
        }

        NodeCollection appDict = new NodeCollection(this, false);

        handleB = appDict;

        return appDict;
    }

    public AnnotationBorder Props()
    {
        return props;
    }

    /// <param name="points"></param>
    public void Props(AnnotationBorder points)
    {
        props = points;
    }

    public int Layer()
    {
        return layer;
    }

    /// <param name="width"></param>
    public void Layer(int width)
    {
        layer = width;
    }

    /// <summary>
    /// Runs the base setup first, then adds one fixed name entry on top of it.
    /// </summary>
    protected override void __n7baff8b3f8efde746a3d1825()
    {
        base.__n7baff8b3f8efde746a3d1825();

        GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75575416)));
    }

    /// <summary>
    /// Returns null when Points is null; otherwise one PointF for each x,y pair. When IsLocked
    /// holds, x is shifted by one document offset and y is flipped against the page height and
    /// shifted by another. For example, height 792, zero offsets and pair (100, 200) give (100,
    /// 592). When IsLocked is false, only y is negated, giving (100, -200).
    /// </summary>
    private System.Drawing.PointF[] GetDevicePoints()
    {
        int[] toWrite;

        int x;

        System.Drawing.PointF[] points = null;

        if (Points != null)
        {
            toWrite = new int[Points.GetCount()];

            int index = 0;

            foreach (NumericValue val in Points)
            {
                toWrite[index] = val.IntValue();

                ++index;
            }

            points = new System.Drawing.PointF[toWrite.Length / 2];

            int pointIndex = 0;

            for (x = 0; x < toWrite.Length; x += 2)
            {
                float pageHeight = ParentDocument().__n2233a72ebfd72adeb1235ea9().Height;

                if ((IsLocked()))
                {
                    points[pointIndex] = new PointF(toWrite[x] - ParentDocument().hre.alpn().rvk().acfc(), pageHeight - toWrite[x + 1] - ParentDocument().hre.alpn().rvk().acfe());
                }
                else
                {
                    points[pointIndex] = new PointF((float)toWrite[x], (float)(-toWrite[x + 1]));
                }

                ++pointIndex;
            }
        }

        return points;
    }

    /// <summary>
    /// Splits values at even indexes into xp and odd indexes into yp, sorts both, and spans the
    /// rectangle from the minimum to the maximum. For example, 10,20, 50,5, 30,40 give xp
    /// [10,30,50] and yp [5,20,40], so the rectangle is (10, 5, 40, 35). The first elements of both
    /// lists are read, so at least one pair must be present.
    /// </summary>
    private void UpdateBounds()
    {
        Points.GetCount();

        System.Collections.Generic.List<int> xp = new System.Collections.Generic.List<int>();

        System.Collections.Generic.List<int> yp = new System.Collections.Generic.List<int>();

        if ((Points.GetCount() > 0))
        {
            int x;

            int[] toWrite = new int[Points.GetCount()];

            int index = 0;

            foreach (NumericValue val in Points)
            {
                toWrite[index] = val.IntValue();

                ++index;
            }

            for (x = 0; x < toWrite.Length; x++)
            {
                if ((x % 2 == 0))
                {
                    xp.Add(toWrite[x]);
                }
                else
                {
                    yp.Add(toWrite[x]);
                }
            }
        }

        xp.Sort();

        yp.Sort();

        __n7baff8b3f8efde746a3d1825(new System.Drawing.RectangleF(xp[0], yp[0], (xp[xp.Count - 1] - xp[0]), (yp[yp.Count - 1] - yp[0])));
    }

    /// <summary>
    /// annotArea stays RectangleF.Empty unless the dirty branch runs. The entry that takes it at
    /// the end is only written when IsDirty holds.
    /// </summary>
    protected override void Draw()
    {
        rrf();

        PageCanvas gfx;

        RectangleF annotArea = RectangleF.Empty;

        gfx = CreateRenderer();

        if ((IsDirty()))
        {
            UpdateBounds();

            // The bounds are grown by the border width on every side so the stroke fits. For
            // example, bounds (10, 5, 40, 35) with width 2 give (8, 3, 44, 39).
            float left = __ncce2382315a208291b92788f().X - Props().GetWidth();

            float top = __ncce2382315a208291b92788f().Y - Props().GetWidth();

            float width = __ncce2382315a208291b92788f().Width + 2 * Props().GetWidth();

            annotArea = new RectangleF(left, top, width, __ncce2382315a208291b92788f().Height + 2 * Props().GetWidth());

            // The Children collection is stored under a wrapped entry. The appearance is built
            // only if that entry reads back non-null.
            GetProperties().SetWrapped(StringResolver.Decode(-75574937), Children());

            if ((GetProperties().GetValue(StringResolver.Decode(-75574937)) != null))
            {
                // The new page is sized to the grown area. It is then fetched back through alrb,
                // and its writer becomes the canvas for the case where IsLocked is false.
                Children().alrb(new PdfPage3(annotArea));

                PdfPage3 graphics = Children().alrb();

                new RenderState2();

                graphics.autoStart = false;

                PageCanvas gp = Children().alrb().GetOrCreateWriter();

                DeviceColor picture = StrokeColor();

                // The fill brush comes from StrokeColor and the pen from FillColor. An empty
                // stroke colour means no fill.
                CloneableNode graphicsBrush = picture.IsEmpty() ? null : new ColorStyle(StrokeColor());

                Pen2 jBorderPen = null;

                // A pen is made only for a positive width and a non-zero alpha. Otherwise the
                // outline is painted without a border.
                if ((Props().GetWidth() > 0))
                {
                    DeviceColor borderColor = FillColor();

                    if ((borderColor.GetAlphaByte() != 0))
                    {
                        jBorderPen = new Pen2(FillColor(), (float)Props().GetWidth());
                    }
                }

                // When IsLocked holds, rqx runs first. Painting then goes to the renderer from
                // CreateRenderer or, if that is null, to the document's current record.
                if ((IsLocked()))
                {
                    rqx(ParentDocument(), this);

                    if ((gfx != null))
                    {
                        gfx.PaintPolyline(jBorderPen, graphicsBrush, GetDevicePoints());
                    }
                    else
                    {
                        ParentDocument().GetCurrentRecord().PaintPolyline(jBorderPen, graphicsBrush, GetDevicePoints());
                    }
                }
                else
                {
                    gp.PaintPolyline(jBorderPen, graphicsBrush, GetDevicePoints());
                }
            }
        }

        // The locked, not-dirty case repeats the same pen and brush choice, but skips rebuilding
        // the bounds and the appearance page.
        if ((IsLocked() && !IsDirty()))
        {
            rqx(ParentDocument(), this);

            Pen2 borderPen = null;

            if (Props().GetWidth() > 0)
            {
                DeviceColor borderColor = FillColor();

                if (borderColor.GetAlphaByte() != 0)
                {
                    borderPen = new Pen2(FillColor(), (float)Props().GetWidth());
                }
            }

            CloneableNode fillBrush = StrokeColor().IsEmpty() ? null : new ColorStyle(StrokeColor());

            if ((gfx != null))
            {
                gfx.PaintPolyline(borderPen, fillBrush, GetDevicePoints());
            }
            else
            {
                ParentDocument().GetCurrentRecord().PaintPolyline(borderPen, fillBrush, GetDevicePoints());
            }
        }
        else
        {
            // This branch is taken only when IsLocked is false. The base Draw runs before the
            // polygon's own entries are written.
            if ((!IsLocked()))
            {
                base.Draw();

                // A new array built from Points is stored together with the border properties and
                // the layer number.
                GetProperties().SetEntry(StringResolver.Decode(-75574916), new ObjectArray2(Points));

                GetProperties().SetWrapped(StringResolver.Decode(-75575025), props);

                GetProperties().SetEntry(StringResolver.Decode(-75578127), new NumericValue(layer));

                if ((IsDirty()))
                {
                    GetProperties().SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(annotArea));
                }
            }
        }
    }
}
