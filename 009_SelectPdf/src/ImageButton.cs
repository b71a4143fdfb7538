/*
 * Builds a push-button form field whose caption is drawn centred inside its bounds. The
 * constructor fixes the button flags and stores the label and font. When the field is prepared for
 * a document, the label becomes both caption and value, a frame or outline is painted on the
 * source graphics, and DrawCaption then draws the text over it.
 */
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;

internal sealed class ImageButton : DrawableElement2, INamedTypedItem, IFormField2
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Font2 labelFont;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string label;

    public ImageButton(PdfPage2 page, RectangleF bounds, string text, Font2 font)
        : base(page, bounds)
    {
        // Sets the push-button flag, then clears the toggle-off and radio flags so no radio
        // behaviour remains.
        SetFlags(GetFlags() | ComboFlags.PushButton);
        SetFlags(GetFlags() & ~(ComboFlags.NoToggleToOff | ComboFlags.Radio | ComboFlags.RadiosInUnison));
        SetLabel(text);
        SetLabelFormat(font);
    }

    [SpecialName]
    public string GetLabel()
    {
        // A null label is turned into an empty string, so callers never receive null.
        if (label == null)
        {
            label = string.Empty;
        }
        return label;
    }

    [SpecialName]
    public void SetLabel(string value)
    {
        if (value == null)
        {
            label = string.Empty;
        }
        else if (label != value)
        {
            label = value;
        }
    }

    [SpecialName]
    public Font2 GetLabelFormat()
    {
        return labelFont;
    }

    [SpecialName]
    public void SetLabelFormat(Font2 value)
    {
        // Stores the CopyFont result only when a different font instance is passed.
        if (!ReferenceEquals(labelFont, value))
        {
            labelFont = DrawingHelpers.CopyFont(value);
        }
    }

    [SpecialName]
    protected internal override string GetDescriptorKey()
    {
        return StringResolver.Decode(-75577211);
    }

    protected override void Prepare(Document2 document)
    {
        SetCaption(GetLabel());
        SetValue(GetLabel());
        // Hidden fields get a filled frame; all others get only an outline.
        if (PaintStyle().GetVisibility() == FieldVisibility.Hidden)
        {
            PaintFrameWithFill(GetSource().GetGraphics(), true);
        }
        else
        {
            PaintOutline(GetSource().GetGraphics());
        }
        DrawCaption(GetSource().GetGraphics());
    }

    protected override void Prepare(FormWidget2 widget)
    {
        widget.Bounds(GetBounds());
    }

    private void DrawCaption(IGraphicsContext graphics)
    {
        RectangleF rectangleF = GetBounds();
        // The text is placed and clipped within the bounds as adjusted by InsetBounds with 1.
        InsetBounds(ref rectangleF, 1f);
        SizeF sizeF = graphics.MeasureStringAs(GetLabel(), GetLabelFormat());
        DefaultPen pen;
        float x;
        float y;
        if (PaintStyle().GetTextColor().IsEmpty())
        {
            pen = new DefaultPen();
            pen.SetColor(Color.Black);
            pen.SetRenderMode(RenderMode.Cropping);
            // Centres the text: with an area 100 wide and text 40 wide, x is 30 before the area's
            // X is added.
            x = (rectangleF.Width - sizeF.Width) / 2f;
            y = (rectangleF.Height - sizeF.Height) / 2f;
            // Text larger than the area gives a negative offset; clamping to zero starts it at the
            // top-left corner, and the rectangle passed to the draw call bounds the overflow.
            x = ClampToZero(x);
            y = ClampToZero(y);
            graphics.DrawStringAtStyledClipped(x + rectangleF.X, y + rectangleF.Y, GetLabel(), GetLabelFormat(), pen, rectangleF);
        }
        else
        {
            pen = new DefaultPen();
            pen.SetColor(PaintStyle().GetTextColor());
            pen.SetRenderMode(RenderMode.Cropping);
            x = (rectangleF.Width - sizeF.Width) / 2f;
            y = (rectangleF.Height - sizeF.Height) / 2f;
            x = ClampToZero(x);
            y = ClampToZero(y);
            graphics.DrawStringAtStyledClipped(x + rectangleF.X, y + rectangleF.Y, GetLabel(), GetLabelFormat(), pen, rectangleF);
        }
    }

    private float ClampToZero(float value)
    {
        if (value < 0f)
        {
            return 0f;
        }
        return value;
    }
}
