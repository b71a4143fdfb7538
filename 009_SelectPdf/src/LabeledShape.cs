/// <summary>
/// An annotation over a rectangle that computes the rectangle's area in a unit chosen through Brush
/// and labels it, centred, with the area, a separator and the unit name. When unlocked, Draw builds
/// an appearance stream with an inset filled border and the label, then writes measurement and
/// corner entries into the dictionary. When locked, it paints the rectangle and label directly onto
/// the parent document's or layout's current record. Draw does nothing once the entry it checks at
/// its start exists. ComputeArea fills unitName as a side effect through rqx, so it must run before
/// unitName is read.
/// </summary>
internal sealed class LabeledShape : ContentElement {
    private string unitName;
    private TextFormat2 textFormat;
    private MeasuredText font;
    /// <summary>
    /// The border's width sets the pen width and the inset of the fill.
    /// </summary>
    private AnnotationBorder border = new AnnotationBorder();
    public LabeledShape(System.Drawing.RectangleF bounds)
        : base(bounds) {
    }
    public TextFormat2 Brush() {
        return textFormat;
    }
    public void Brush(TextFormat2 value) {
        textFormat = value;
    }
    public AnnotationBorder Pen() {
        return border;
    }
    public void Pen(AnnotationBorder value) {
        border = value;
    }
    /// <summary>
    /// Creates 8-point regular Helvetica on first use. The setter rejects null, so this getter
    /// never returns null.
    /// </summary>
    public MeasuredText Font() {
        if (font == null) {
            font = new StandardFontMetrics(Standard14Font.Helvetica, 8f, FontStyle2.Regular);
        }
        return font;
    }
    public void Font(MeasuredText value) {
        if (value == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75596960));
        }
        font = value;
    }
    /// <summary>
    /// After the base setup, sets one dictionary entry to a fixed name.
    /// </summary>
    protected override void __n7baff8b3f8efde746a3d1825() {
        base.__n7baff8b3f8efde746a3d1825();
        GetProperties().SetEntry(StringResolver.Decode(-75527467), (PdfObject2)new PdfName(StringResolver.Decode(-75575337)));
    }
    /// <summary>
    /// Converts the sides from points to the unit that rqx picks for Brush; the same call stores
    /// that unit's name in unitName. A square uses one conversion, squared. Example: sides that
    /// convert to 3 and 4 give an area of 12.
    /// </summary>
    private float ComputeArea() {
        float area = 0f;
        DpiConverter converter = new DpiConverter();
        if (__ncce2382315a208291b92788f().Width == __ncce2382315a208291b92788f().Height) {
            float side = converter.Convert(__ncce2382315a208291b92788f().Width, MeasureUnit2.Point, rqx(Brush(), out unitName));
            area = side * side;
        } else {
            float width = converter.Convert(__ncce2382315a208291b92788f().Width, MeasureUnit2.Point, rqx(Brush(), out unitName));
            float height = converter.Convert(__ncce2382315a208291b92788f().Height, MeasureUnit2.Point, rqx(Brush(), out unitName));
            area = width * height;
        }
        return area;
    }
    /// <summary>
    /// The outer and inner checks test the same key, so once the appearance entry exists no drawing
    /// happens at all.
    /// </summary>
    protected override void Draw() {
        System.Drawing.RectangleF bounds;
        if (!GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75574937)))) {
            float area = ComputeArea();
            // The label is measured before any drawing. The same label string is built again at
            // each place it is used.
            System.Drawing.SizeF labelSize = Font().MeasureText(area.ToString(StringResolver.Decode(-75575557)) + StringResolver.Decode(-75565016) + unitName);
            RenderState2 state = null;
            Pen2 pen = new Pen2(FillColor(), Pen().GetWidth());
            if (!GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75574937)))) {
                CloneableNode strokeBrush = null;
                DeviceColor strokeColor = StrokeColor();
                // A stroke colour with zero alpha leaves strokeBrush null, so the state and the
                // rectangle painting receive no stroke brush.
                if (strokeColor.GetAlphaByte() != 0) {
                    strokeBrush = new ColorStyle(StrokeColor());
                }
                CloneableNode textBrush = new ColorStyle(FillColor());
                if (ParentDocument() != null) {
                    ParentDocument().GetDocument();
                }
                // The rectangle starts at the bottom edge and is moved up by its height further
                // on. Example: bounds with Y 100 and height 50 give Y 150 here, and 100 after the
                // shift.
                bounds = __ncce2382315a208291b92788f();
                float left = bounds.X;
                bounds = __ncce2382315a208291b92788f();
                float bottom = bounds.Bottom;
                bounds = __ncce2382315a208291b92788f();
                float width = bounds.Width;
                bounds = __ncce2382315a208291b92788f();
                System.Drawing.RectangleF rect = new System.Drawing.RectangleF(left, bottom, width, bounds.Height);
                // An unlocked annotation builds its own appearance and returns. A locked one skips
                // to painting directly onto the parent record.
                if (!IsLocked()) {
                    GetProperties().SetWrapped(StringResolver.Decode(-75574937), (ISource)Children());
                    if (GetProperties().GetValue(StringResolver.Decode(-75574937)) != null) {
                        rect.Y = rect.Y - rect.Height;
                        Children().alrb(new PdfPage3(rect));
                        PdfPage3 appearance = Children().alrb();
                        // The state carries the pen, the stroke brush as current and the fill
                        // colour as previous; the label text is drawn with the previous brush.
                        state = new RenderState2();
                        appearance.autoStart = false;
                        PageCanvas canvas = Children().alrb().GetOrCreateWriter();
                        // Half the pen width insets the fill so the stroke stays inside the frame.
                        // Example: pen width 2 on a 100×50 frame fills from x+1, y+1 with size
                        // 98×48.
                        float halfWidth = Pen().GetWidth() / 2f;
                        state.SetLayout(pen);
                        state.SetCurrent(strokeBrush);
                        state.SetPrevious(new ColorStyle(FillColor()));
                        // The frame flips Y to -rect.Y - rect.Height, and the state's bounds use a
                        // negative height.
                        System.Drawing.RectangleF frame = new System.Drawing.RectangleF(rect.X, -rect.Y - rect.Height, rect.Width, rect.Height);
                        state.SetBounds(new System.Drawing.RectangleF(rect.X, -rect.Y, rect.Width, -rect.Height));
                        // Below full opacity, the opacity is written inside a saved state that
                        // also wraps the fill and the label. At full opacity only the label is
                        // wrapped, with PushState and PopState.
                        if (Opacity() < 1f) {
                            RenderContext saved = canvas.PushState();
                            canvas.WriteFontSize(Opacity());
                            BorderPainter.DrawPatternRectFill(canvas, state, frame.X + halfWidth, frame.Y + halfWidth, frame.Width - Pen().GetWidth(), frame.Height - Pen().GetWidth());
                            canvas.MoveTo(rect.X, -rect.Y);
                            // Centres the label: each offset is half of the rect size minus half
                            // of the label size. Example: a 100×50 rect and a 40×10 label give 30
                            // and 20. Subtracting MeasureHeight then moves the baseline down by
                            // one line height.
                            float offsetX = rect.Width / 2f - labelSize.Width / 2f;
                            float offsetY = rect.Height / 2f - labelSize.Height / 2f;
                            canvas.MoveTo(offsetX, -offsetY - Font().MeasureHeight());
                            canvas.aonl(area.ToString(StringResolver.Decode(-75575557)) + StringResolver.Decode(-75565016) + unitName, Font(), state.GetPrevious(), 0f, 0f);
                            canvas.RestoreState(saved);
                        } else {
                            BorderPainter.DrawPatternRectFill(canvas, state, frame.X + halfWidth, frame.Y + halfWidth, frame.Width - Pen().GetWidth(), frame.Height - Pen().GetWidth());
                            canvas.PushState();
                            canvas.MoveTo(rect.X, -rect.Y);
                            float offsetX = rect.Width / 2f - labelSize.Width / 2f;
                            float offsetY = rect.Height / 2f - labelSize.Height / 2f;
                            canvas.MoveTo(offsetX, -offsetY - Font().MeasureHeight());
                            canvas.aonl(area.ToString(StringResolver.Decode(-75575557)) + StringResolver.Decode(-75565016) + unitName, Font(), state.GetPrevious(), 0f, 0f);
                            canvas.PopState();
                        }
                    }
                    // base.Draw runs after the appearance is built and before the dictionary
                    // entries below are written.
                    base.Draw();
                    // The measure dictionary built by rrj from unitName is added only if it is not
                    // already present.
                    if (!GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75575661)))) {
                        PropertyBag3 measure = rrj(unitName);
                        GetProperties().GetEntries().Add(new PdfName(StringResolver.Decode(-75575661)), new ValueReference(measure));
                    }
                    // The format string receives the font's text, its base size, and the fill
                    // colour converted by rqx.
                    GetProperties().SetEntry(StringResolver.Decode(-75574993), new TextValue(string.Format(StringResolver.Decode(-75575004), Font().GetText(), Font().GetBaseSize(), rqx((System.Drawing.Color)FillColor()))));
                    GetProperties().SetWrapped(StringResolver.Decode(-75575025), (ISource)border);
                    // Stores Text() followed by a separator and the same area label.
                    GetProperties().SetEntry(StringResolver.Decode(-75671123), new TextValue(Text() + StringResolver.Decode(-75673153) + area.ToString(StringResolver.Decode(-75575557)) + StringResolver.Decode(-75565016) + unitName));
                    // These fixed entries are rewritten on every unlocked draw.
                    GetProperties().SetEntry(StringResolver.Decode(-75575612), new TextValue(StringResolver.Decode(-75565017)));
                    GetProperties().SetEntry(StringResolver.Decode(-75575036), new NumericValue(129));
                    GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75575416)));
                    GetProperties().SetEntry(StringResolver.Decode(-75575562), new PdfName(StringResolver.Decode(-75564594)));
                    // Turns the stored rectangle numbers c0..c3 into its four corners, going round
                    // it: (c0,c3), (c0,c1), (c2,c1), (c2,c3). Example: [10 20 110 70] gives 10,70
                    // 10,20 110,20 110,70. The vertex array has twice as many slots as there are
                    // numbers, so four numbers fill exactly eight slots.
                    ObjectArray2 rectArray = GetProperties().GetValue(StringResolver.Decode(-75575781)) as ObjectArray2;
                    float[] corners = new float[rectArray.GetChildren().Count];
                    int index = 0;
                    foreach (NumericValue number in rectArray) {
                        corners[index] = number.FloatValue();
                        index++;
                    }
                    float[] vertices = new float[corners.Length * 2];
                    vertices[0] = corners[0];
                    vertices[1] = corners[3];
                    vertices[2] = corners[0];
                    vertices[3] = corners[1];
                    vertices[4] = corners[2];
                    vertices[5] = corners[1];
                    vertices[6] = corners[2];
                    vertices[7] = corners[3];
                    GetProperties().SetEntry(StringResolver.Decode(-75574916), new ObjectArray2(vertices));
                    // Returning here skips the direct painting and the final rqx call.
                    return;
                }
                // Locked path: paints into the parent document's current record if there is one,
                // otherwise into the parent layout's record. The opacity is set inside a saved
                // state that is restored afterwards.
                if (ParentDocument() != null) {
                    RenderContext saved = ParentDocument().GetCurrentRecord().PushState();
                    ParentDocument().GetCurrentRecord().WriteFontSize(Opacity());
                    ParentDocument().GetCurrentRecord().PaintRectangle(pen, strokeBrush, __ncce2382315a208291b92788f());
                    bounds = __ncce2382315a208291b92788f();
                    // Takes the rectangle's centre and shifts the label by half its size, so the
                    // label's centre sits at the rectangle's centre.
                    float centerX = bounds.X;
                    bounds = __ncce2382315a208291b92788f();
                    centerX = centerX + bounds.Width / 2f;
                    bounds = __ncce2382315a208291b92788f();
                    float top = bounds.Y;
                    bounds = __ncce2382315a208291b92788f();
                    System.Drawing.PointF center = new System.Drawing.PointF(centerX, top + bounds.Height / 2f);
                    ParentDocument().GetCurrentRecord().aonl(area.ToString(StringResolver.Decode(-75575557)) + StringResolver.Decode(-75565016) + unitName, Font(), textBrush, new System.Drawing.PointF(center.X - labelSize.Width / 2f, center.Y - labelSize.Height / 2f));
                    ParentDocument().GetCurrentRecord().RestoreState(saved);
                } else if (ParentLayout() != null) {
                    RenderContext saved = ParentLayout().GetCurrentRecord().PushState();
                    ParentLayout().GetCurrentRecord().WriteFontSize(Opacity());
                    ParentLayout().GetCurrentRecord().PaintRectangle(pen, strokeBrush, __ncce2382315a208291b92788f());
                    bounds = __ncce2382315a208291b92788f();
                    float centerX = bounds.X;
                    bounds = __ncce2382315a208291b92788f();
                    centerX = centerX + bounds.Width / 2f;
                    bounds = __ncce2382315a208291b92788f();
                    float top = bounds.Y;
                    bounds = __ncce2382315a208291b92788f();
                    System.Drawing.PointF center = new System.Drawing.PointF(centerX, top + bounds.Height / 2f);
                    ParentLayout().GetCurrentRecord().aonl(area.ToString(StringResolver.Decode(-75575557)) + StringResolver.Decode(-75565016) + unitName, Font(), textBrush, new System.Drawing.PointF(center.X - labelSize.Width / 2f, center.Y - labelSize.Height / 2f));
                    ParentLayout().GetCurrentRecord().RestoreState(saved);
                }
                // Runs on every locked draw, including when neither parent exists.
                rqx((DocumentCanvas)ParentDocument(), this);
            }
        }
    }
}
