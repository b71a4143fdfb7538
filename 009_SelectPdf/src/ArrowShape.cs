/*
 * Builds a callout annotation: a text box with a leader line through up to three points, and an
 * open arrow head at the first point when the line ending is OpenArrow. Draw rebuilds an
 * appearance form through CreateAppearance when the shape is locked or dirty. A locked shape's
 * form is drawn flat onto the parent document or layout canvas. An unlocked shape instead gets the
 * form as a child and has its annotation entries written. Points are in top-down page units; every
 * conversion adds the style margins and flips Y against the parent's page height. ComputeRectangle
 * supplies the outer box that the form, the rectangle entry and the box differences all share.
 */
using System;

using System.Drawing;

using System.Drawing.Drawing2D;

internal sealed class ArrowShape : ContentElement
{
    private LineEndingStyle arrowKind;

    private LineEndingSide outline;

    private string text;

    /// <summary>
    /// Leader-line points: point 0 is the arrow tip and point 1 gives its direction; fewer than two
    /// points means no line, and points after the third are ignored.
    /// </summary>
    private PointF[] points = new PointF[0];

    private MeasuredText stroke;

    private DeviceColor fillColor;

    private DocumentView view = new DocumentView();

    private DeviceColor strokeColor;

    /// <summary>
    /// Refreshed from GetStyleSet by WriteAnnotationEntries and ComputeRectangle; the drawing
    /// helpers only read it, so they depend on ComputeRectangle having run first in
    /// CreateAppearance.
    /// </summary>
    private Margins margins = new Margins();

    private ArrowShape() : base()
    {
    }

    /// <summary>
    /// Calls the base implementation directly; the subtype entry that the override below adds is
    /// set again by WriteAnnotationEntries.
    /// </summary>
    public ArrowShape(RectangleF bounds) : base(bounds)
    {
        base.InitializeProperties();
    }

    public LineEndingStyle GetArrowKind()
    {
        return this.arrowKind;
    }

    public void SetArrowKind(LineEndingStyle arrowKind)
    {
        this.arrowKind = arrowKind;
    }

    public LineEndingSide GetOutline()
    {
        return this.outline;
    }

    public void SetOutline(LineEndingSide outline)
    {
        this.outline = outline;
    }

    public string GetText()
    {
        return this.text;
    }

    public void SetText(string text)
    {
        this.text = text;
    }

    public MeasuredText GetStroke()
    {
        return this.stroke;
    }

    /// <summary>
    /// Rejects null because the font entry and both box-drawing calls read this object without
    /// checking.
    /// </summary>
    public void SetStroke(MeasuredText stroke)
    {
        if (stroke == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75596960));
        }

        this.stroke = stroke;
    }

    public PointF[] GetPoints()
    {
        return this.points;
    }

    public void SetPoints(PointF[] points)
    {
        this.points = points;
    }

    public DeviceColor GetFillColor()
    {
        return this.fillColor;
    }

    public void SetFillColor(DeviceColor fillColor)
    {
        this.fillColor = fillColor;
    }

    public DeviceColor GetStrokeColor()
    {
        return this.strokeColor;
    }

    public void SetStrokeColor(DeviceColor strokeColor)
    {
        this.strokeColor = strokeColor;
    }

    /// <summary>
    /// Built on first request and then cached; the flag given to NodeCollection is true here and
    /// false for the end marker.
    /// </summary>
    public NodeCollection GetStartMarker()
    {
        if (this.handleA != null)
        {
            return this.handleA;
        }

        NodeCollection startMarker = new NodeCollection(this, true);
        this.handleA = startMarker;
        return startMarker;
    }

    public NodeCollection GetEndMarker()
    {
        if (this.handleB != null)
        {
            return this.handleB;
        }

        NodeCollection endMarker = new NodeCollection(this, false);
        this.handleB = endMarker;
        return endMarker;
    }

    protected override void InitializeProperties()
    {
        base.InitializeProperties();
        this.GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75575408)));
    }

    protected override void Draw()
    {
        this.BeginDraw();

        // The appearance is rebuilt only when it will be flattened (locked) or is out of date
        // (dirty).
        if (this.IsLocked() || this.IsDirty())
        {
            PdfPage3 appearance = this.CreateAppearance();

            if (this.IsLocked())
            {
                if (appearance != null)
                {
                    // Uses the parent document when there is one and the parent layout only
                    // otherwise.
                    if (this.ParentDocument() != null)
                    {
                        this.DrawFlattened((DocumentCanvas)this.ParentDocument(), appearance);
                    }
                    else if (this.ParentLayout() != null)
                    {
                        this.DrawFlattened((DocumentCanvas)this.ParentLayout(), appearance);
                    }
                }
            }
            else if (appearance != null)
            {
                // The form joins the children, and the annotation dictionary is pointed at that
                // child collection.
                this.Children().Add(appearance);
                this.GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference((ISource)this.Children()));
            }
        }

        // A locked shape has already been drawn into its parent canvas, so only unlocked shapes
        // get the base drawing and the annotation entries.
        if (!this.IsLocked())
        {
            base.Draw();
            this.WriteAnnotationEntries();
        }

        if (this.IsVisible())
        {
            this.FinishDraw();
        }
    }

    /// <summary>
    /// Draws the form at the placement that GetPlacement derives from the bounds, inside a saved
    /// state on the canvas's current record; a renderer from CreateRenderer does the drawing when
    /// one exists.
    /// </summary>
    private void DrawFlattened(DocumentCanvas canvas, PdfPage3 appearance)
    {
        PageCanvas renderer = this.CreateRenderer();
        canvas.GetCurrentRecord().PushState();
        RectangleF placement = this.GetPlacement(this.GetBounds(), canvas, appearance, true);

        // Set inside the saved state, so the PopState after FinishFlatten ends its effect.
        if ((double)this.Opacity() < 1.0)
        {
            canvas.GetCurrentRecord().WriteFontSize(this.Opacity());
        }

        if (renderer != null)
        {
            renderer.DrawFormCore(appearance, placement.Location, placement.Size);
        }
        else
        {
            canvas.GetCurrentRecord().DrawFormCore(appearance, placement.Location, placement.Size);
        }

        this.FinishFlatten(canvas, this);
        canvas.GetCurrentRecord().PopState();
    }

    private void WriteAnnotationEntries()
    {
        this.GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75575408)));

        // Stays empty for an empty fill colour; otherwise each byte is scaled to 0..1, so red 255,
        // green 128, blue 0 gives 1, about 0.502 and 0.
        ObjectArray2 colorArray = new ObjectArray2();

        if (!this.FillColor().IsEmpty())
        {
            float red = this.FillColor().GetRedByte() / 255f;
            float green = this.FillColor().GetGreenByte() / 255f;
            float blue = this.FillColor().GetBlueByte() / 255f;

            colorArray.Insert(0, new NumericValue(red));
            colorArray.Insert(1, new NumericValue(green));
            colorArray.Insert(2, new NumericValue(blue));
        }

        this.GetProperties().SetEntry(StringResolver.Decode(-75684922), colorArray);

        // Falls back to Text() when no text was set, and stores it so that later calls reuse it.
        if (this.GetText() == null)
        {
            this.SetText(this.Text());
        }

        this.GetProperties().SetEntry(StringResolver.Decode(-75671123), new TextValue(this.text));

        this.GetProperties().SetEntry(StringResolver.Decode(-75575562), new PdfName(this.outline.ToString()));

        this.GetProperties().SetEntry(StringResolver.Decode(-75577386), new PdfName(this.arrowKind.ToString()));

        // The alpha byte is dropped, so ColorTranslator.ToHtml receives an opaque colour to format
        // along with the font text and base size.
        Color color = Color.FromArgb((int)this.fillColor.GetRedByte(), (int)this.fillColor.GetGreenByte(), (int)this.fillColor.GetBlueByte());
        this.GetProperties().SetEntry(StringResolver.Decode(-75574993), new TextValue(string.Format(StringResolver.Decode(-75575004), this.GetStroke().GetText(), this.GetStroke().GetBaseSize(), ColorTranslator.ToHtml(color))));

        string value = string.Format(StringResolver.Decode(-75577361), this.strokeColor.GetRedByte() / 255f, this.strokeColor.GetGreenByte() / 255f, this.strokeColor.GetBlueByte() / 255f);
        this.GetProperties().SetEntry(StringResolver.Decode(-75519733), new TextValue(value));

        // Writes the first three points as X plus the left margin and page height minus (Y plus
        // the top margin); on a 792-high page with margins 20 and 10, point (50, 100) becomes 70,
        // 682.
        if (this.points.Length >= 2)
        {
            this.margins = this.GetStyleSet();
            float pageHeight = (this.ParentDocument() != null) ? this.ParentDocument().GetSize().Height : this.ParentLayout().GetSize().Height;
            ObjectArray2 lineArray = new ObjectArray2();

            int i = 0;

            while (i < this.points.Length)
            {
                if (i >= 3)
                {
                    break;
                }

                lineArray.Add(new NumericValue(this.points[i].X + this.margins.GetLeft()));
                lineArray.Add(new NumericValue(pageHeight - (this.points[i].Y + this.margins.GetTop())));
                i++;
            }

            this.GetProperties().SetEntry(StringResolver.Decode(-75577359), lineArray);

            // The rectangle entry is recomputed only while the shape is dirty.
            if (this.IsDirty())
            {
                this.GetProperties().SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(this.ComputeRectangle()));
            }
        }
    }

    /// <summary>
    /// Returns the annotation rectangle in bottom-up page units. With points, it bounds the leader
    /// line together with the box grown by 2 on every side. Without points, it is the flipped box
    /// alone. Margins are added to the box only under a document, but are always added to the
    /// points.
    /// </summary>
    private RectangleF ComputeRectangle()
    {
        RectangleF rectangle = RectangleF.Empty;
        this.margins = this.GetStyleSet();

        if (this.GetPoints() != null)
        {
            if (this.GetPoints().Length != 0)
            {
                BezierPath path = new BezierPath();
                float pageHeight = (this.ParentDocument() != null) ? this.ParentDocument().GetSize().Height : this.ParentLayout().GetSize().Height;
                PointF[] linePoints = null;

                // Two points give a two-slot array, fewer than two none, and more three slots,
                // since at most three points are converted.
                if (this.GetPoints().Length < 2)
                {
                    linePoints = new PointF[0];
                }
                else if (this.GetPoints().Length == 2)
                {
                    linePoints = new PointF[this.GetPoints().Length];
                }
                else
                {
                    linePoints = new PointF[3];
                }

                if (this.GetPoints().Length >= 2)
                {
                    int i = 0;

                    while (i < this.GetPoints().Length)
                    {
                        if (i >= 3)
                        {
                            break;
                        }

                        linePoints[i] = new PointF(this.GetPoints()[i].X + this.margins.GetLeft(), pageHeight - (this.GetPoints()[i].Y + this.margins.GetTop()));
                        i++;
                    }
                }

                if (linePoints.Length != 0)
                {
                    path.AddLines(linePoints);
                }

                rectangle = path.Bounds();

                if (this.ParentDocument() != null)
                {
                    // Grows the flipped box by 2 on every side: bounds (100, 50, 200, 40) on a
                    // 792-high page with no margins give (98, 700, 204, 44).
                    path.AddRectangle(new RectangleF(this.GetBounds().X + this.margins.GetLeft() - 2f, pageHeight - (this.GetBounds().Y + this.GetBounds().Height + this.margins.GetTop()) - 2f, this.GetBounds().Width + 4f, this.GetBounds().Height + 4f));
                }
                else if (this.ParentLayout() != null)
                {
                    path.AddRectangle(new RectangleF(this.GetBounds().X - 2f, pageHeight - (this.GetBounds().Y + this.GetBounds().Height) - 2f, this.GetBounds().Width + 4f, this.GetBounds().Height + 4f));
                }

                rectangle = path.Bounds();
                return rectangle;
            }
        }

        // With no points the result is just the flipped bounds, with no padding.
        if (this.ParentDocument() != null)
        {
            rectangle = new RectangleF(this.GetBounds().X + this.margins.GetLeft(), this.ParentDocument().GetSize().Height - (this.GetBounds().Y + this.GetBounds().Height + this.margins.GetTop()), this.GetBounds().Width, this.GetBounds().Height);
        }
        else if (this.ParentLayout() != null)
        {
            rectangle = new RectangleF(this.GetBounds().X, this.ParentLayout().GetSize().Height - (this.GetBounds().Y + this.GetBounds().Height), this.GetBounds().Width, this.GetBounds().Height);
        }

        return rectangle;
    }

    /// <summary>
    /// Builds a form sized to ComputeRectangle, which also refreshes the margins used by the
    /// helpers below. The border pen goes into the state only for a positive border width and a
    /// stroke colour that is not fully transparent.
    /// </summary>
    private PdfPage3 CreateAppearance()
    {
        RectangleF rectangle = this.ComputeRectangle();
        PdfPage3 appearance = new PdfPage3(rectangle);

        this.CopyPropertiesTo((PropertyBag3)appearance.properties);
        RenderState2 state = new RenderState2();
        appearance.autoStart = false;
        PageCanvas canvas = appearance.GetOrCreateWriter();

        if (this.GetBorder().GetWidth() > 0f)
        {
            if (this.GetStrokeColor().GetAlphaByte() != 0)
            {
                Pen2 borderPen = new Pen2(this.GetStrokeColor(), this.GetBorder().GetWidth());
                state.SetLayout(borderPen);
            }
        }

        state.SetPrevious(new ColorStyle(this.FillColor()));
        state.SetCurrent(new ColorStyle(this.GetFillColor()));
        // The form draws in a Y-negated space, so boxes carry a negative Y and a negative height.
        RectangleF box = new RectangleF(rectangle.X, -rectangle.Y, rectangle.Width, -rectangle.Height);

        if (this.GetText() == null)
        {
            this.SetText(this.Text());
        }

        state.SetBounds(box);
        float height = (this.ParentDocument() == null) ? this.ParentLayout().GetSize().Height : this.ParentDocument().GetSize().Height;

        // With a leader line, the text box shrinks from the outer rectangle to the shape's own
        // bounds, leaving the rest of the form to the line and arrow.
        if (this.GetPoints().Length >= 2)
        {
            Pen2 linePen = null;

            // A fully transparent stroke colour leaves the line pen null.
            if (this.GetStrokeColor().GetAlphaByte() != 0)
            {
                linePen = new Pen2(this.GetStrokeColor(), this.GetBorder().GetWidth());
            }

            this.DrawLeaderLine(canvas, linePen);

            if (this.GetArrowKind() == LineEndingStyle.OpenArrow)
            {
                this.DrawArrowHead(state, canvas, linePen);
            }

            if (this.ParentDocument() != null)
            {
                box = new RectangleF(this.GetBounds().X + this.margins.GetLeft(), -(this.ParentDocument().GetSize().Height - (this.GetBounds().Y + this.GetBounds().Height + this.margins.GetTop())), this.GetBounds().Width, -this.GetBounds().Height);
            }
            else if (this.ParentLayout() != null)
            {
                box = new RectangleF(this.GetBounds().X, -(this.ParentLayout().GetSize().Height - (this.GetBounds().Y + this.GetBounds().Height)), this.GetBounds().Width, -this.GetBounds().Height);
            }

            this.SetRectangleDifferences(box);
            state.SetBounds(box);
        }
        else
        {
            this.SetRectangleDifferences(box);
        }

        // Opacity and rotation each get their own saved state, and these are popped in reverse
        // order after the box and text are drawn.
        if ((double)this.Opacity() < 1.0)
        {
            canvas.PushState();
            canvas.WriteFontSize(this.Opacity());
        }

        if (this.Rotation() != Rotation2.RotateAngle0)
        {
            canvas.PushState();
        }

        this.DrawBox(canvas, state, box);
        this.DrawBoxText(canvas, state, box);

        if (this.Rotation() != Rotation2.RotateAngle0)
        {
            canvas.PopState();
        }

        if ((double)this.Opacity() < 1.0)
        {
            canvas.PopState();
        }

        // A locked shape takes the outer rectangle back as top-down bounds: (98, 700, 204, 44) on
        // a 792-high page with no margins gives Y = 792 - 744 = 48.
        if (this.IsLocked())
        {
            if (this.ParentDocument() != null)
            {
                this.SetBounds(new RectangleF(rectangle.X - this.margins.GetLeft(), height - (rectangle.Y + rectangle.Height) - this.margins.GetTop(), rectangle.Width, rectangle.Height));
            }
            else
            {
                this.SetBounds(new RectangleF(rectangle.X, height - (rectangle.Y + rectangle.Height), rectangle.Width, rectangle.Height));
            }
        }

        return appearance;
    }

    /// <summary>
    /// Points the head at points[0], coming from points[1]. The wings are found in bottom-up units
    /// and then Y-negated to match the form space. The path runs from one wing through the tip to
    /// the other, giving an open V. It is stroked only when a border pen was stored in the state.
    /// </summary>
    private void DrawArrowHead(RenderState2 state, PageCanvas canvas, Pen2 pen)
    {
        float height = (this.ParentDocument() == null) ? this.ParentLayout().GetSize().Height : this.ParentDocument().GetSize().Height;

        PointF from = new PointF(this.GetPoints()[1].X + this.margins.GetLeft(), height - (this.GetPoints()[1].Y + this.margins.GetTop()));

        PointF tip = new PointF(this.GetPoints()[0].X + this.margins.GetLeft(), height - (this.GetPoints()[0].Y + this.margins.GetTop()));

        PointF[] wings = this.ComputeArrowHeadPoints(from, tip);

        PointF[] headPoints = new PointF[3];
        byte[] headTypes = new byte[3];
        headPoints[0] = new PointF(wings[0].X, -wings[0].Y);
        headPoints[1] = new PointF(this.GetPoints()[0].X + this.margins.GetLeft(), -(height - (this.GetPoints()[0].Y + this.margins.GetTop())));
        headPoints[2] = new PointF(wings[1].X, -wings[1].Y);
        headTypes[0] = 0;
        headTypes[1] = 1;
        headTypes[2] = 1;

        BezierPath path = new BezierPath(headPoints, headTypes);

        if (state.GetLayout() != null)
        {
            canvas.StrokePath(pen, path);
        }
    }

    /// <summary>
    /// Strokes up to three points in the Y-negated form space; it does not check the point count
    /// itself, because CreateAppearance calls it only with at least two points.
    /// </summary>
    private void DrawLeaderLine(PageCanvas canvas, Pen2 pen)
    {
        BezierPath path = new BezierPath();
        PointF[] linePoints = null;

        float pageHeight = (this.ParentDocument() == null) ? this.ParentLayout().GetSize().Height : this.ParentDocument().GetSize().Height;

        if (this.GetPoints().Length == 2)
        {
            linePoints = new PointF[this.GetPoints().Length];
        }
        else
        {
            linePoints = new PointF[3];
        }

        int i = 0;

        while (i < this.GetPoints().Length)
        {
            if (i >= 3)
            {
                break;
            }

            linePoints[i] = new PointF(this.GetPoints()[i].X + this.margins.GetLeft(), -(pageHeight - (this.GetPoints()[i].Y + this.margins.GetTop())));
            i++;
        }

        if (linePoints.Length != 0)
        {
            path.AddLines(linePoints);
        }

        canvas.StrokePath(pen, path);
    }

    /// <summary>
    /// Places each wing 4 units back along the line and 4 units to one side, about 5.66 from the
    /// tip: from (0, 0) to tip (10, 0), the unit vector is (1, 0), offsetA is -4 and offsetB is 4,
    /// giving wings (6, 4) and (6, -4).
    /// </summary>
    private PointF[] ComputeArrowHeadPoints(PointF from, PointF tip)
    {
        float dx = tip.X - from.X;
        float dy = tip.Y - from.Y;

        float length = (float)Math.Sqrt((double)(dx * dx + dy * dy));

        float unitX = dx / length;

        float unitY = dy / length;
        float offsetA = 4f * (-unitY - unitX);
        float offsetB = 4f * (unitX - unitY);

        PointF first = new PointF(tip.X + offsetA, tip.Y + offsetB);

        PointF second = new PointF(tip.X - offsetB, tip.Y + offsetA);

        return new PointF[]
        {
            first,
            second
        };
    }

    /// <summary>
    /// For a rotated shape, gives the canvas the negative angle through SetLeading and maps the
    /// state bounds into the rotated frame. The empty string with false paints the box itself, and
    /// DrawBoxText adds the text afterwards.
    /// </summary>
    private void DrawBox(PageCanvas canvas, RenderState2 state, RectangleF box)
    {
        if (this.Rotation() == Rotation2.RotateAngle90)
        {
            canvas.SetLeading(-90f);

            state.SetBounds(new RectangleF(-box.Y, box.Width + box.X, -box.Height, -box.Width));
        }
        else if (this.Rotation() == Rotation2.RotateAngle180)
        {
            canvas.SetLeading(-180f);

            state.SetBounds(new RectangleF(-(box.Width + box.X), -(box.Height + box.Y), box.Width, box.Height));
        }
        else if (this.Rotation() == Rotation2.RotateAngle270)
        {
            canvas.SetLeading(-270f);

            state.SetBounds(new RectangleF(box.Y + box.Height, -box.X, -box.Height, -box.Width));
        }

        BorderPainter.DrawStringInRect(canvas, state, string.Empty, this.GetStroke(), box, false);
    }

    /// <summary>
    /// Maps the Y-negated box into the rotated frame; with no rotation the origin moves to the
    /// other horizontal edge, so (10, -100, 50, -20) becomes (10, -120, 50, -20).
    /// </summary>
    private void DrawBoxText(PageCanvas canvas, RenderState2 state, RectangleF box)
    {
        if (this.Rotation() == Rotation2.RotateAngle90)
        {
            box = new RectangleF(-box.Y, box.X, -box.Height, box.Width);
        }
        else if (this.Rotation() == Rotation2.RotateAngle180)
        {
            box = new RectangleF(-(box.Width + box.X), -box.Y, box.Width, -box.Height);
        }
        else if (this.Rotation() == Rotation2.RotateAngle270)
        {
            box = new RectangleF(box.Y + box.Height, -(box.Width + box.X), -box.Height, box.Width);
        }
        else
        {
            box = new RectangleF(box.X, box.Y + box.Height, box.Width, box.Height);
        }

        BorderPainter.DrawStringInRect(canvas, state, this.GetText(), this.GetStroke(), box, true);
    }

    /// <summary>
    /// Stores four gaps between the text box and the outer rectangle, each made non-negative: box
    /// (100, -702, 200, -40) against outer (98, 700, 204, 44) gives 2, 2, 2 and 2.
    /// </summary>
    private void SetRectangleDifferences(RectangleF box)
    {
        RectangleF outer = this.ComputeRectangle();

        float[] differences = new float[]
        {
            box.X - outer.X,
            -box.Y - outer.Y,
            outer.X + outer.Width - (box.X + box.Width),
            -box.Y - outer.Y + -box.Height - outer.Height
        };

        for (int i = 0; i < 4; i++)
        {
            if (differences[i] < 0f)
            {
                differences[i] = -differences[i];
            }
        }

        this.GetProperties()[StringResolver.Decode(-75575528)] = new ObjectArray2(differences);
    }
}
