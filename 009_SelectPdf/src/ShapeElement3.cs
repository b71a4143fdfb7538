/*
 * A rectangular element that paints itself as a form. CreateAppearance fills the bounds and
 * strokes a border inset by half the border width, applying the opacity when it is below 1. Draw
 * builds that form when the element is locked or dirty. A locked element paints the form straight
 * onto its parent document or layout through DrawOnCanvas. Otherwise the form is added to Children
 * and referenced from the element's properties, along with the border.
 */
using System.Drawing;

internal class ShapeElement3 : ContentElement
{
    private AnnotationBorder border = new AnnotationBorder();

    public ShapeElement3(RectangleF a, string c) : base(a)
    {
        this.__n7baff8b3f8efde746a3d1825(c);
    }
    public ShapeElement3(RectangleF a) : base(a)
    {

    }
    /// <summary>
    /// The first call creates the collection with the flag true and caches it in handleA;
    /// GetEndAnchor does the same with false in handleB.
    /// </summary>
    public NodeCollection GetStartAnchor()
    {
        if (this.handleA != null)
        {
            return this.handleA;
        }
        this.handleA = new NodeCollection(this, true);
        return this.handleA;
    }

    public NodeCollection GetEndAnchor()
    {
        if (this.handleB != null)
        {
            return this.handleB;
        }
        this.handleB = new NodeCollection(this, false);
        return this.handleB;
    }
    public AnnotationBorder GetStyleSheet()
    {
        return this.border;
    }
    public void SetStyleSheet(AnnotationBorder value)
    {
        this.border = value;
    }
    
    protected override void __n7baff8b3f8efde746a3d1825()
    {
        base.__n7baff8b3f8efde746a3d1825();
        // Adds a fixed name value to the properties after the base setup.
        this.GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75575337)));
    }
    protected override void Draw()
    {
        this.rrf();
        if (this.IsLocked() || this.IsDirty())
        {
            PdfPage3 form = this.CreateAppearance();
            if (this.IsLocked())
            {
                if (form != null)
                {
                    if (this.ParentDocument() != null)
                    {
                        this.DrawOnCanvas((DocumentCanvas)this.ParentDocument(), form);
                    }
                    else if (this.ParentLayout() != null)
                    {
                        this.DrawOnCanvas((DocumentCanvas)this.ParentLayout(), form);
                    }
                }
            }
            else if (form != null)
            {
                this.Children().alrb(form);
                this.GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference((ISource)this.Children()));
            }
        }
        // Only an unlocked element gets the base drawing and the border entry; a locked one was
        // already painted into its parent above.
        if (!this.IsLocked())
        {
            base.Draw();
            this.GetProperties().SetWrapped(StringResolver.Decode(-75575025), (ISource)this.border);
        }
        if (this.IsVisible())
        {
            this.rre();
        }
    }

    private void DrawOnCanvas(DocumentCanvas canvas, PdfPage3 form)
    {
        PageCanvas renderer = this.CreateRenderer();
        // PushState here and PopState at the end keep the opacity setting from reaching later
        // content on the parent canvas.
        canvas.GetCurrentRecord().PushState();
        RectangleF rectangleF = this.rqx(this.__ncce2382315a208291b92788f(), canvas, form, true);
        if (this.Opacity() < 1f)
        {
            canvas.GetCurrentRecord().WriteFontSize(this.Opacity());
        }
        // The element's own renderer is used when CreateRenderer returns one; otherwise the form
        // goes onto the canvas's current record.
        if (renderer != null)
        {
            renderer.DrawFormCore(form, rectangleF.Location, rectangleF.Size);
        }
        else
        {
            canvas.GetCurrentRecord().DrawFormCore(form, rectangleF.Location, rectangleF.Size);
        }
        this.rqx(canvas, (ContentElement)this);
        canvas.GetCurrentRecord().PopState();
    }

    private PdfPage3 CreateAppearance()
    {
        RectangleF bounds = this.__ncce2382315a208291b92788f();
        RectangleF rectangleF = new RectangleF(0f, 0f, bounds.Width, bounds.Height);
        PdfPage3 form = new PdfPage3(rectangleF);
        this.rra((PropertyBag3)form.aelt);
        RenderState2 state = new RenderState2();
        PageCanvas canvas = form.GetOrCreateWriter();
        // The outline pen is built only when the border is wider than zero and FillColor is not
        // fully transparent, and it takes FillColor and the border width.
        if (this.GetStyleSheet().GetWidth() > 0)
        {
            DeviceColor fillColor = this.FillColor();
            if (fillColor.GetAlphaByte() != 0)
            {
                Pen2 pen = new Pen2(this.FillColor(), (float)this.GetStyleSheet().GetWidth());
                state.SetLayout(pen);
            }
        }
        CloneableNode background = null;
        DeviceColor strokeColor = this.StrokeColor();
        // The brush comes from StrokeColor and stays null when that color has alpha 0.
        if (strokeColor.GetAlphaByte() != 0)
        {
            background = new ColorStyle(this.StrokeColor());
        }
        // Insetting by half the width and shrinking by the full width keeps a centred stroke
        // inside the form: width 2 on a 100 by 50 form draws at (1, 1) with size 98 by 48.
        float halfWidth = this.GetStyleSheet().GetWidth() / 2f;
        state.SetCurrent(background);
        state.SetPrevious(new ColorStyle(this.FillColor()));
        RectangleF rectangleF2 = new RectangleF(rectangleF.X, rectangleF.Y, rectangleF.Width, rectangleF.Height);
        if (this.Opacity() < 1f)
        {
            RenderContext saved = canvas.PushState();
            canvas.WriteFontSize(this.Opacity());
            BorderPainter.DrawPatternRectFill(canvas, state, rectangleF2.X + halfWidth, rectangleF2.Y + halfWidth, rectangleF2.Width - this.GetStyleSheet().GetWidth(), rectangleF2.Height - this.GetStyleSheet().GetWidth());
            canvas.RestoreState(saved);
        }
        else
        {
            BorderPainter.DrawPatternRectFill(canvas, state, rectangleF2.X + halfWidth, rectangleF2.Y + halfWidth, rectangleF2.Width - this.GetStyleSheet().GetWidth(), rectangleF2.Height - this.GetStyleSheet().GetWidth());
        }
        return form;
    }
}
