/*
 * Draws a rectangular element whose border width comes from an AnnotationBorder. Draw builds a
 * form page that holds a rectangle inset by half the border width. When the element is locked, the
 * form is drawn straight onto the parent document or layout canvas. Otherwise it becomes the
 * appearance of the element's children, and the border style is stored among the element's
 * properties. GetStartHandle and GetEndHandle create their handle collections on first use and
 * return the same instance afterwards.
 */
using System.Drawing;

/// <summary>
/// A rectangular element with a border that draws its own appearance.
/// </summary>
internal class BorderedShape : ContentElement
{
    /// <summary>
    /// Border description; its width sets both the pen width and the inset of the drawn rectangle.
    /// </summary>
    private AnnotationBorder style = new AnnotationBorder();

    public BorderedShape(RectangleF a, string c) :
        base(a)
    {
        Initialize(c);
    }

    public BorderedShape(RectangleF a) :
        base(a)
    {
    }

    public NodeCollection GetStartHandle()
    {
        if (handleA != null)
        {
            return handleA;
        }
        // The second constructor argument marks this as the start handle; GetEndHandle passes
        // false.
        NodeCollection handle = new NodeCollection(this, true);
        handleA = handle;
        return handle;
    }

    public NodeCollection GetEndHandle()
    {
        if (handleB != null)
        {
            return handleB;
        }
        NodeCollection handle = new NodeCollection(this, false);
        handleB = handle;
        return handle;
    }

    public AnnotationBorder GetStyle()
    {
        return style;
    }

    public void SetStyle(AnnotationBorder a)
    {
        style = a;
    }

    protected override void Initialize()
    {
        base.Initialize();
        GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75575328)));
    }

    protected override void Draw()
    {
        BeginDraw();
        // Appearance work happens only when the element is locked or dirty; otherwise the existing
        // appearance is kept.
        if (IsLocked() || IsDirty())
        {
            PdfPage3 appearance = CreateAppearance();
            if (IsLocked())
            {
                // A locked element is drawn directly onto the parent canvas, tried first as a
                // document and then as a layout, and nothing is stored on the element.
                if (appearance != null)
                {
                    if (ParentDocument() != null)
                    {
                        DrawAppearance((DocumentCanvas)ParentDocument(), appearance);
                    }
                    else if (ParentLayout() != null)
                    {
                        DrawAppearance((DocumentCanvas)ParentLayout(), appearance);
                    }
                }
            }
            else if (appearance != null)
            {
                // An unlocked element keeps the form as its children's appearance and refers to it
                // by reference in its properties.
                Children().SetAppearance(appearance);
                GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference((ISource)Children()));
            }
        }
        if (!IsLocked())
        {
            base.Draw();
            GetProperties().SetWrapped(StringResolver.Decode(-75575025), style);
        }
        // EndDraw is called only for visible elements, while BeginDraw above always runs.
        if (IsVisible())
        {
            EndDraw();
        }
    }

    private void DrawAppearance(DocumentCanvas a, PdfPage3 c)
    {
        PageCanvas renderer = CreateRenderer();
        // Every state change made here is wrapped in PushState/PopState, so the caller's graphics
        // state is restored afterwards.
        a.GetCurrentRecord().PushState();
        RectangleF target = ComputeDrawRect(GetBounds(), a, c, true);
        // An opacity below 1 is passed to WriteFontSize on the current record before the form is
        // placed.
        if (Opacity() < 1f)
        {
            a.GetCurrentRecord().WriteFontSize(Opacity());
        }
        // A renderer from CreateRenderer takes precedence over drawing through the canvas record.
        if (renderer != null)
        {
            renderer.DrawFormCore(c, target.Location, target.Size);
        }
        else
        {
            a.GetCurrentRecord().DrawFormCore(c, target.Location, target.Size);
        }
        TrackDrawn(a, this);
        a.GetCurrentRecord().PopState();
    }

    private PdfPage3 CreateAppearance()
    {
        // The form starts at the origin with the element's size, so its content is positioned
        // relative to the element.
        RectangleF frame = new RectangleF(0f, 0f, GetBounds().Width, GetBounds().Height);
        PdfPage3 page = new PdfPage3(frame);
        ApplyProperties((PropertyBag3)page.Properties);
        RenderState2 state = new RenderState2();
        PageCanvas canvas = page.GetOrCreateWriter();
        // The pen comes from FillColor at the border width and is set only when the width is
        // positive and that color is not fully transparent.
        if (GetStyle().GetWidth() > 0)
        {
            DeviceColor fill = FillColor();
            if (fill.GetAlphaByte() != 0)
            {
                Pen2 pen = new Pen2(FillColor(), (float)GetStyle().GetWidth());
                state.SetLayout(pen);
            }
        }
        // The brush stays null when StrokeColor is fully transparent.
        CloneableNode brush = null;
        DeviceColor stroke = StrokeColor();
        if (stroke.GetAlphaByte() != 0)
        {
            brush = new ColorStyle(StrokeColor());
        }
        // Insetting by half the width keeps the whole stroke inside the frame: width 2 on a 100x50
        // frame gives a rectangle at (1,1) of size 98x48.
        float halfWidth = GetStyle().GetWidth() / 2f;
        state.SetCurrent(brush);
        state.SetPrevious(new ColorStyle(FillColor()));
        RectangleF rect = new RectangleF(frame.X, frame.Y, frame.Width, frame.Height);
        if (Opacity() < 1f)
        {
            // At reduced opacity the drawing is bracketed by a save and a restore, so the opacity
            // value stays within this rectangle.
            RenderContext saved = canvas.PushState();
            canvas.WriteFontSize(Opacity());
            BorderPainter.DrawPatternRect(canvas, state, rect.X + halfWidth, rect.Y + halfWidth, rect.Width - GetStyle().GetWidth(), rect.Height - GetStyle().GetWidth());
            canvas.RestoreState(saved);
        }
        else
        {
            BorderPainter.DrawPatternRect(canvas, state, rect.X + halfWidth, rect.Y + halfWidth, rect.Width - GetStyle().GetWidth(), rect.Height - GetStyle().GetWidth());
        }
        return page;
    }
}
