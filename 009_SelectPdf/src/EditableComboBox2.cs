/// <summary>
/// Combo-box form field that keeps its editable state as the ControlStyle.Edit bit.
/// IsEditable(bool) acts only when the value changes, setting or masking that bit in
/// __n39d961423646d7007599e96b() and passing the result to __naa2aeec451058e9645bbe96a();
/// ApplyComboStyle adds ControlStyle.Combo. DrawContent reuses the appearance when slw().nad() is
/// non-null. Otherwise it draws a frame and the selected text (empty at index -1) on a page sized
/// to the field, falling back to the default font. With border depth d, Inset and Beveled borders
/// put the text at (4d, 2d); d=1 on 100x20 gives a 94x18 box. Other border styles use (2d, d).
/// RenderPreview draws only the frame.
/// </summary>
internal sealed class EditableComboBox2 : SelectionBase
{
    private bool editable;
    public bool IsChecked()
    {
        return nks();
    }

    public void IsChecked(bool value)
    {
        nkt(value);
    }

    public bool IsEditable()
    {
        return editable;
    }

    public void IsEditable(bool value)
    {
        if (editable != value)
        {
            editable = value;
            if (editable)
            {
                __naa2aeec451058e9645bbe96a(__n39d961423646d7007599e96b() | ControlStyle.Edit);
                return;
            }
            __naa2aeec451058e9645bbe96a(__n39d961423646d7007599e96b() & ~ControlStyle.Edit);
        }
    }

    internal override void DrawContent()
    {
        base.DrawContent();
        if (slw().nad() != null)
        {
            __nbd3c38190abe05eacd06bcb7().hyf().DrawForm(hug().alrb(), slf());
            return;
        }
        System.Drawing.RectangleF rectangleF = __ncd8b60f1f1acdb291f0365f7();
        rectangleF.Location = System.Drawing.PointF.Empty;
        MeasuredText font = slq();
        if (font == null)
        {
            font = PdfDocument2.GetDefaultFont();
        }
        RenderState2 state = new RenderState2(rectangleF, sly(), sma(), slz(), slt(), slo(), slv(), nky());
        PdfPage3 page = new PdfPage3(rectangleF.Size);
        string value = string.Empty;
        if (GetSelectedIndex() != -1)
        {
            value = GetSelectedItem().zji();
        }
        BorderPainter.DrawFrame(page.GetOrCreateWriter(), state);
        System.Drawing.PointF empty = System.Drawing.PointF.Empty;
        float num = state.GetDepth();
        float num2 = 2f * num;
        bool flag = state.GetFont() == BorderStyle2.Inset || state.GetFont() == BorderStyle2.Beveled;
        if (flag)
        {
            empty.X = 2f * num2;
            empty.Y = 2f * num;
        }
        else
        {
            empty.X = num2;
            empty.Y = num;
        }
        state.GetPrevious();
        System.Drawing.RectangleF rectangleF2 = state.GetBounds();
        float num3 = rectangleF2.Width - num2;
        System.Drawing.RectangleF rectangleF3 = state.GetBounds();
        if (flag)
        {
            rectangleF3.Height -= num2;
        }
        else
        {
            rectangleF3.Height -= num;
        }
        System.Drawing.RectangleF rectangleF4 = new System.Drawing.RectangleF(empty.X, empty.Y, num3 - empty.X, rectangleF3.Height);
        page.GetOrCreateWriter().aonl(value, font, sma(), rectangleF4, smb());
        __nbd3c38190abe05eacd06bcb7().hyf().DrawFormCore(page, __ncd8b60f1f1acdb291f0365f7().Location, rectangleF.Size);
    }
    protected override void ApplyComboStyle()
    {
        base.ApplyComboStyle();
        __naa2aeec451058e9645bbe96a(__n39d961423646d7007599e96b() | ControlStyle.Combo);
    }

    protected override void RenderPreview(PdfPage3 page)
    {
        base.RenderPreview(page);
        RenderState2 state = new RenderState2(new System.Drawing.RectangleF(System.Drawing.PointF.Empty, slg()), sly(), sma(), slz(), slt(), slo(), slv(), nky());
        BorderPainter.DrawFrame(page.GetOrCreateWriter(), state);
    }
}
