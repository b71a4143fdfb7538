/*
 * A dimension-line annotation whose two endpoints are held both as an int array and as a PDF
 * number array. Setters store the caps, the sideways offset, the leader length, the colours and
 * the line style. Draw builds an appearance form in CreateAppearance. A locked element has the
 * form stamped straight onto its parent canvas; otherwise the form is attached as the annotation's
 * appearance, and WriteProperties writes every setting into the annotation dictionary. The
 * appearance shows the main line shifted sideways by the offset and broken around a centred label,
 * plus arrow ends, leader lines, extension lines back to the endpoints, and the rotated label.
 */
using System;
using System.Drawing;


internal sealed class ConnectorShape : ContentElement
{
    private LineEndingStyle startCap;
    private LineEndingStyle endCap;
    /// <summary>
    /// Endpoint numbers as written to the dictionary; rebuilt whenever Coordinates is set.
    /// </summary>
    internal ObjectArray2 path;
    internal ObjectArray2 properties;
    /// <summary>
    /// Length of the leader lines drawn perpendicular at each end, also written as a number
    /// property.
    /// </summary>
    private int radius;
    /// <summary>
    /// Signed sideways offset of the line from its endpoints; the sign picks the side.
    /// </summary>
    private int angle;
    private bool filled;
    private LineStyleKind lineStyle;
    public Anchor anchor;
    private int[] coordinates;
    private AnnotationBorder padding = new AnnotationBorder();

    public ConnectorShape(int[] points)
    {
        path = new ObjectArray2(points);
        coordinates = points;
    }

    public ConnectorShape(int[] points, string text)
    {
        path = new ObjectArray2(points);
        SetText(text);
        coordinates = points;
    }

    /// <summary>
    /// Leaves path and coordinates null, so WriteProperties throws until Coordinates is set.
    /// </summary>
    public ConnectorShape(RectangleF bounds)
        : base(bounds)
    {
    }

    public bool IsFilled()
    {
        return filled;
    }

    public void IsFilled(bool value)
    {
        filled = value;
    }

    public int Angle()
    {
        return angle;
    }

    public void Angle(int value)
    {
        // The offset is ignored while the leader length is zero, so Radius must be set before
        // Angle.
        if (radius == 0)
            return;
        angle = value;
    }

    public int Radius()
    {
        return radius;
    }

    public void Radius(int value)
    {
        radius = value;
    }

    public AnnotationBorder Padding()
    {
        return padding;
    }

    public void Padding(AnnotationBorder value)
    {
        padding = value;
    }

    public LineEndingStyle StartCap()
    {
        return startCap;
    }

    public void StartCap(LineEndingStyle value)
    {
        if (startCap == value)
            return;
        startCap = value;
    }

    public LineEndingStyle EndCap()
    {
        return endCap;
    }

    public void EndCap(LineEndingStyle value)
    {
        if (endCap == value)
            return;
        endCap = value;
    }

    public Anchor Anchor()
    {
        return anchor;
    }

    public void Anchor(Anchor value)
    {
        anchor = value;
    }

    public LineStyleKind LineStyle()
    {
        return lineStyle;
    }

    public void LineStyle(LineStyleKind value)
    {
        lineStyle = value;
    }

    /// <summary>
    /// The arrow head and label share the stroke colour, while Tail and the pen share the fill
    /// colour.
    /// </summary>
    public DeviceColor ArrowHead()
    {
        return StrokeColor();
    }

    public void ArrowHead(DeviceColor value)
    {
        SetStrokeColor(value);
    }

    public DeviceColor Tail()
    {
        return FillColor();
    }

    public void Tail(DeviceColor value)
    {
        SetFillColor(value);
    }

    public int[] Coordinates()
    {
        return coordinates;
    }

    public void Coordinates(int[] value)
    {
        coordinates = value;
        path = new ObjectArray2(coordinates);
    }

    public NodeCollection StartHandle()
    {
        // Each handle set is created once on first request and cached; the flag tells the start
        // set from the end set.
        return handleA != null ? handleA : (handleA = new NodeCollection(this, true));
    }

    public NodeCollection EndHandle()
    {
        return handleB != null ? handleB : (handleB = new NodeCollection(this, false));
    }

    protected override void InitializeProperties()
    {
        base.InitializeProperties();
        GetProperties().SetEntry(StringResolver.Decode(-75527467), (PdfObject2) new PdfName(StringResolver.Decode(-75575299)));
    }

    /// <summary>
    /// Returns null when path is null, otherwise the path numbers as ints in order.
    /// </summary>
    private int[] GetCoordinateValues()
    {
        int[] values = null;
        if (path != null)
        {
            values = new int[path.GetCount()];
            int index = 0;
            foreach (NumericValue value in path)
            {
                values[index] = value.IntValue();
                ++index;
            }
        }
        return values;
    }

    protected override void Draw()
    {
        BeginDraw();
        if (IsLocked() || IsDirty())
        {
            // An appearance is built only when the element is locked or dirty. A locked element is
            // stamped onto its parent document, or onto its layout when there is no document.
            // Otherwise the form is added to Children and referenced from the properties.
            PdfPage3 appearance = CreateAppearance();
            if (IsLocked())
            {
                if (appearance != null)
                {
                    if (ParentDocument() != null)
                        PlaceAppearance((DocumentCanvas) ParentDocument(), appearance);
                    else if (ParentLayout() != null)
                        PlaceAppearance((DocumentCanvas) ParentLayout(), appearance);
                }
            }
            else if (appearance != null)
            {
                Children().AddForm(appearance);
                GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference((ISource) Children()));
            }
        }
        // Only unlocked elements write their annotation dictionary.
        if (!IsLocked())
        {
            base.Draw();
            WriteProperties();
        }
        // EndDraw is skipped for invisible elements.
        if (!IsVisible())
            return;
        EndDraw();
    }

    private RectangleF GetAnnotationBounds()
    {
        RectangleF bounds = GetBounds();
        // Both the field array and the path must hold exactly four numbers (two points); otherwise
        // the base bounds are used unchanged.
        if (coordinates != null && coordinates.Length == 4)
        {
            int[] values = GetCoordinateValues();
            if (values != null && values.Length == 4)
            {
                ObjectArray2 lineEndings = new ObjectArray2();
                lineEndings.Insert(0, (PdfObject2) new PdfName(StartCap()));
                lineEndings.Insert(1, (PdfObject2) new PdfName(EndCap()));
                bounds = MeasureLineBounds(values, radius, angle, 0, lineEndings, (double) Padding().GetWidth());
                // Pads 8 units on every side: measured bounds at (50, 40) sized 100 x 20 become
                // (42, 32) sized 116 x 36.
                bounds = new RectangleF(bounds.X - 8f, bounds.Y - 8f, bounds.Width + 16f, bounds.Height + 16f);
            }
        }
        return bounds;
    }

    private void WriteProperties()
    {
        base.Draw();
        properties = new ObjectArray2();
        properties.Insert(0, (PdfObject2) new PdfName(StartCap()));
        properties.Insert(1, (PdfObject2) new PdfName(EndCap()));
        GetProperties().SetEntry(StringResolver.Decode(-75577386), properties);
        // A shape built from a rectangle has no path, so writing its properties fails here.
        if (path == null)
            throw new FontException(StringResolver.Decode(-75578159));
        GetProperties().SetEntry(StringResolver.Decode(-75685083), path);
        GetProperties().SetWrapped(StringResolver.Decode(-75575025), padding);
        // The stroke colour entry is written only when its alpha byte is non-zero; the fill colour
        // entry is always written.
        if (ArrowHead().GetAlphaByte() != 0)
            GetProperties().SetEntry(StringResolver.Decode(-75574636), (PdfObject2) StrokeColor().ToRgbComponents());
        GetProperties()[StringResolver.Decode(-75684922)] = (PdfObject2) Tail().ToRgbComponents();
        GetProperties().SetEntry(StringResolver.Decode(-75575562), (PdfObject2) new PdfName(lineStyle));
        GetProperties().SetEntry(StringResolver.Decode(-75578127), (PdfObject2) new NumericValue(radius));
        GetProperties().SetEntry(StringResolver.Decode(-75748744), (PdfObject2) new NumericValue(angle));
        GetProperties().SetEntry(StringResolver.Decode(-75578225), (PdfObject2) new PdfName(anchor));
        GetProperties().SetEntry(StringResolver.Decode(-75578236), (PdfObject2) new AnnotationItem(filled));
        // Bounds are computed last, from the current points, offset, leader length and caps.
        GetProperties().SetEntry(StringResolver.Decode(-75575781), (PdfObject2) ObjectArray2.FromRectangle(GetAnnotationBounds()));
    }

    private PdfPage3 CreateAppearance()
    {
        RectangleF bounds = GetAnnotationBounds();
        PdfPage3 appearance = new PdfPage3(bounds);
        AttachAppearance((PropertyBag3) appearance.dictionary);
        RenderState2 key = new RenderState2();
        appearance.autoStart = false;
        PageCanvas writer = appearance.GetOrCreateWriter();
        Pen2 pen = new Pen2(Tail(), (float) Padding().GetWidth());
        CloneableNode textBrush = new ColorStyle(ArrowHead());
        key.SetLayout(pen);
        key.SetPrevious(new ColorStyle(FillColor()));
        Margins margins = GetStyleSet();
        // The label font is fixed at 9-point Helvetica regular, and its measured width sets the
        // size of the gap left in the line.
        MeasuredText font = new StandardFontMetrics(Standard14Font.Helvetica, 9f, FontStyle2.Regular);
        Paragraph2 format = new Paragraph2();
        format.SetAlignment(TextAlignment.Center);
        format.SetVerticalAlignment(VerticalAlignment.Middle);
        SizeF textSize = font.MeasureTextWithFormat(Text(), format);
        float textWidth = textSize.Width;
        int[] values = GetCoordinateValues();
        if (values != null && values.Length == 4)
        {
            float quarterX = (float) values[0];
            float quarterY = (float) values[1];
            float threeQuarterX = (float) values[2];
            float threeQuarterY = (float) values[3];
            double lineAngle = 0.0;
            // A vertical line gets 90 degrees when the second y is larger, else 270; two identical
            // points also give 270 and a length of zero.
            if ((double) threeQuarterX - (double) quarterX == 0.0)
                lineAngle = (double) threeQuarterY > (double) quarterY ? 90.0 : 270.0;
            else
                lineAngle = ComputeAngle(quarterX, quarterY, threeQuarterX, threeQuarterY);
            int quarterOffset = 0;
            double offsetAngle;
            // A negative offset uses its magnitude and turns the direction by 180 degrees, so -10
            // moves both endpoints 10 units to the other side of the line.
            if (Angle() < 0)
            {
                quarterOffset = -angle;
                offsetAngle = lineAngle + 180.0;
            }
            else
            {
                quarterOffset = angle;
                offsetAngle = lineAngle;
            }
            float[] start = new float[2]{ quarterX, quarterY };
            float[] end = new float[2]{ threeQuarterX, threeQuarterY };
            // Both endpoints shift by the same distance perpendicular to the line, keeping the
            // shifted line parallel to the original.
            float[] offsetStart = OffsetPoint(start, offsetAngle + 90.0, (double) quarterOffset);
            float[] offsetEnd = OffsetPoint(end, offsetAngle + 90.0, (double) quarterOffset);
            double length = Math.Sqrt(Math.Pow((double) (offsetEnd[0] - offsetStart[0]), 2.0) + Math.Pow((double) (offsetEnd[1] - offsetStart[1]), 2.0));
            // Half the line length minus half the label width and the padding width. A length of
            // 200, a label of 40 and a width of 2 give 100 - 22 = 78, so each segment runs 78
            // units in from its end and leaves a 44-unit gap at the centre.
            double gap = length / 2.0 - (textWidth / 2f + Padding().GetWidth());
            float[] textGapStart = OffsetPoint(offsetStart, lineAngle, gap);
            float[] textGapEnd = OffsetPoint(offsetEnd, lineAngle + 180.0, gap);
            string anchorName = anchor.ToString();
            float[] startPoint;
            // Arrow caps pull the drawn start in by the padding width along the line; other caps
            // keep the offset point.
            if (StartCap() == LineEndingStyle.OpenArrow || StartCap() == LineEndingStyle.ClosedArrow)
                startPoint = OffsetPoint(offsetStart, lineAngle, (double) Padding().GetWidth());
            else
                startPoint = offsetStart;
            float[] endPoint;
            // The end is pulled back the same way, using a negative distance along the line angle.
            if (EndCap() == LineEndingStyle.OpenArrow || EndCap() == LineEndingStyle.ClosedArrow)
                endPoint = OffsetPoint(offsetEnd, lineAngle, (double) -Padding().GetWidth());
            else
                endPoint = offsetEnd;
            // Every y value is negated when drawn. Below full opacity the segments are drawn
            // inside a saved state that receives Opacity() through WriteFontSize, which is then
            // restored; both branches draw the same segments.
            if (Opacity() < 1f)
            {
                RenderContext state = writer.PushState();
                writer.WriteFontSize(Opacity());
                if (string.IsNullOrEmpty(Text()) || anchorName == StringResolver.Decode(-75578222))
                {
                    writer.DrawLineSegment(pen, startPoint[0], -startPoint[1], endPoint[0], -endPoint[1]);
                }
                else
                {
                    writer.DrawLineSegment(pen, startPoint[0], -startPoint[1], textGapStart[0], -textGapStart[1]);
                    writer.DrawLineSegment(pen, endPoint[0], -endPoint[1], textGapEnd[0], -textGapEnd[1]);
                }
                writer.RestoreState(state);
            }
            else if (string.IsNullOrEmpty(Text()) || anchorName == StringResolver.Decode(-75578222))
            {
                writer.DrawLineSegment(pen, startPoint[0], -startPoint[1], endPoint[0], -endPoint[1]);
            }
            else
            {
                writer.DrawLineSegment(pen, startPoint[0], -startPoint[1], textGapStart[0], -textGapStart[1]);
                writer.DrawLineSegment(pen, endPoint[0], -endPoint[1], textGapEnd[0], -textGapEnd[1]);
            }
            ObjectArray2 lineEndings = new ObjectArray2();
            lineEndings.Insert(0, (PdfObject2) new PdfName(StartCap()));
            lineEndings.Insert(1, (PdfObject2) new PdfName(EndCap()));
            double quarterOpacity = Padding().GetWidth();
            // Line endings are placed at the unshortened offset points, and the padding width is
            // passed along with them.
            DrawLineEndings(offsetStart, offsetEnd, writer, lineAngle, pen, textBrush, lineEndings, quarterOpacity);
            // Leader lines run the radius length from each offset point, in the same perpendicular
            // direction as the offset.
            float[] startLeader = OffsetPoint(offsetStart, offsetAngle + 90.0, (double) radius);
            writer.DrawLineSegment(pen, offsetStart[0], -offsetStart[1], startLeader[0], -startLeader[1]);
            float[] endLeader = OffsetPoint(offsetEnd, offsetAngle + 90.0, (double) radius);
            writer.DrawLineSegment(pen, offsetEnd[0], -offsetEnd[1], endLeader[0], -endLeader[1]);
            // Extension lines run back the opposite way by the offset distance, which ends exactly
            // at the original endpoints.
            float[] startExtension = OffsetPoint(offsetStart, offsetAngle - 90.0, (double) quarterOffset);
            writer.DrawLineSegment(pen, offsetStart[0], -offsetStart[1], startExtension[0], -startExtension[1]);
            float[] endExtension = OffsetPoint(offsetEnd, offsetAngle - 90.0, (double) quarterOffset);
            writer.DrawLineSegment(pen, offsetEnd[0], -offsetEnd[1], endExtension[0], -endExtension[1]);
            double threeQuarterOffset = length / 2.0;
            // The label is centred at the midpoint and lifted perpendicular to the line: by the
            // full font height for the anchor compared above, or by half the height otherwise.
            float[] middle = OffsetPoint(offsetStart, lineAngle, threeQuarterOffset);
            float[] textPosition;
            if (anchorName == StringResolver.Decode(-75578222))
            {
                textPosition = OffsetPoint(middle, lineAngle + 90.0, (double) font.MeasureHeight());
            }
            else
            {
                float textHeight = font.MeasureHeight();
                textPosition = OffsetPoint(middle, lineAngle + 90.0, (double) (textHeight / 2f));
            }
            writer.MoveTo(textPosition[0], -textPosition[1]);
            writer.SetLeading((float) -lineAngle);
            // Starting at minus half the text width centres the string on the computed point.
            writer.DrawString(Text(), font, textBrush, new PointF(-textWidth / 2f, 0.0f));
            writer.PopState();
        }
        if (IsLocked())
        {
            // textSize is reused to hold the parent size. Bounds are flipped to a top-down origin:
            // a page height of 792 with Y 100 and height 36 gives 792 - 136 = 656, and the
            // document margins are also subtracted when the parent is a document.
            float endOfTextY;
            if (ParentDocument() == null)
            {
                textSize = ParentLayout().GetSize();
                endOfTextY = textSize.Height;
            }
            else
            {
                textSize = ParentDocument().GetSize();
                endOfTextY = textSize.Height;
            }
            float pageHeight = endOfTextY;
            if (ParentDocument() != null)
                SetBounds(new RectangleF(bounds.X - margins.GetLeft(), pageHeight - (bounds.Y + bounds.Height) - margins.GetTop(), bounds.Width, bounds.Height));
            else
                SetBounds(new RectangleF(bounds.X, pageHeight - (bounds.Y + bounds.Height), bounds.Width, bounds.Height));
        }
        return appearance;
    }

    private void PlaceAppearance(DocumentCanvas canvas, PdfPage3 appearance)
    {
        // A state is pushed on the canvas's current record around the drawing, so the opacity
        // setting stays local. The form is drawn through the element's own renderer when there is
        // one, else straight into the record, and the element is then registered with the canvas.
        PageCanvas renderer = CreateRenderer();
        canvas.GetCurrentRecord().PushState();
        RectangleF placement = GetPlacement(GetBounds(), canvas, appearance, true);
        if (Opacity() < 1f)
            canvas.GetCurrentRecord().WriteFontSize(Opacity());
        if (renderer != null)
            renderer.DrawFormCore(appearance, placement.Location, placement.Size);
        else
            canvas.GetCurrentRecord().DrawFormCore(appearance, placement.Location, placement.Size);
        RegisterElement(canvas, this);
        canvas.GetCurrentRecord().PopState();
    }
}
