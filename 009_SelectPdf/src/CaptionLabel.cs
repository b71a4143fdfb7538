/*
 * Holds a caption string for a form field, draws it into the field's appearance and sets up the
 * field's PDF dictionary. The constructor centres the text and uses the field name as the first
 * label, and SetCaption keeps mValue and the caption style's label in step. OnPaint either stamps
 * the prepared appearance template, when a background image exists, or draws the caption into a
 * temporary page sized to the field and places that page at the field's location. OnDataBound
 * copies the bound text into the caption, and OnInitialize sets the dictionary entry, back colour
 * and push-button style.
 */
using System;
using System.Drawing;

internal sealed class CaptionLabel : VisualElement
{
    /// <summary>
    /// Starts empty and never becomes null, because SetCaption rejects null.
    /// </summary>
    private String mValue = String.Empty;

    public CaptionLabel(DocumentCanvas ownerDocument, string name) : base(ownerDocument, name)
    {
        // set default values
        GetTextFormat().SetAlignment(TextAlignment.Center);
        GetCaptionStyle().GetLabel().SetText(name);
        GetCaptionStyle().SetHorizontalAlign(TextAlignment.Center);
    }

    internal CaptionLabel()
    {
    }

    /// <summary>
    /// The active state has no field of its own; it is stored in the base class's multiline flag,
    /// so GetActive and SetActive read and write that flag.
    /// </summary>
    public bool GetActive()
    {
        return HasMultiline();
    }

    public void SetActive(bool value)
    {
        SetHasMultiline(value);
    }

    public string GetCaption()
    {
        return mValue;
    }

    public void SetCaption(string value)
    {
        if (value == null)
            throw new System.ArgumentNullException("Value");

        // The label is only rewritten when the text really changes, so setting the same caption
        // twice does nothing.
        if (mValue != value)
        {
            mValue = value;
            GetCaptionStyle().GetLabel().SetText(mValue);
        }
    }

    /// <summary>
    /// Expects the dictionary entry under the decoded key to be an array whose first element is a
    /// reference to a dictionary; if any of these casts fails, the as operator yields null and the
    /// chained call throws NullReferenceException.
    /// </summary>
    public void BuildItems()
    {
        PropertyBag3 fields = new PropertyBag3();
        // The "U" script appends "*" to event.value and the "V" script sets it to an empty string;
        // both are stored as names in a new dictionary that is attached under "F".
        fields.SetEntry("U", (PdfObject2)new PdfName("event.value .= \"*\""));
        fields.SetEntry("V", (PdfObject2)new PdfName("event.value = \"\""));
        (((GetDictionary().GetValue(StringResolver.Decode(-75619268)) as ObjectArray2)[0] as ValueReference).GetValue() as PropertyBag3).SetEntry("F", (PdfObject2)fields);
    }

    internal override void OnPaint()
    {
        base.OnPaint();

        // With a background image the prebuilt template is drawn over the display rectangle and
        // the caption is not drawn at all.
        if (GetCaptionStyle().GetBackgroundImage() != null)
        {
            GetCanvas().GetCurrentRecord().DrawTemplate(GetAppearance().GetTemplate(), GetDisplayRectangle());
            return;
        }

        RectangleF rect = GetFieldRectangle();
        // The caption is drawn in page-local coordinates: for a field at (100, 200) sized 80 by
        // 20, text goes into an 80 by 20 page from (0, 0), and that page is then placed at (100,
        // 200).
        rect.Location = PointF.Empty;

        MeasuredText font = GetFont();
        // Falls back to the document-wide default font when the field has none.
        if (font == null)
            font = PdfDocument2.GetDefaultFont();

        RenderState2 state = new RenderState2(rect, GetBorderKind(), GetBorderWidth(), GetBorderColor(),
                                              GetFillColor(), GetTextColor(), GetFontSize(), GetTextKind());

        PdfPage3 page = new PdfPage3(rect.Size);
        BorderPainter.DrawRotatedString(page.GetOrCreateWriter(), state, GetCaption(), font, GetTextFormat());

        GetCanvas().GetCurrentRecord().DrawTemplate(page, GetFieldRectangle().Location, rect.Size);
    }

    internal override void OnDataBound()
    {
        base.OnDataBound();

        if (GetParentForm() != null)
        {
            // The bound text is only copied when the parent form is not read-only and the value
            // info has no format.
            if (!GetParentForm().IsReadOnly() && GetCaptionStyle().GetValueInfo().GetFormat() == null)
            {
                SetCaption(GetCaptionStyle().GetValueInfo().GetText());
            }
        }
    }

    protected override void OnInitialize()
    {
        base.OnInitialize();

        GetDictionary().SetEntry(StringResolver.Decode(-75618882), (PdfObject2)new PdfName(StringResolver.Decode(-75577211)));
        SetBackColor(new DeviceColor(0xFF, 0xD3, 0xD3, 0xD3));
        // The OR keeps every style bit already set and adds PushButton.
        SetControlStyle(GetControlStyle() | ControlStyle.PushButton);
    }

    protected override void OnPaintContent(PdfPage3 a)
    {
        base.OnPaintContent(a);

        // Draws into the given page using the control's own size from the origin and the effective
        // font, unlike OnPaint, which uses the field rectangle.
        RenderState2 state = new RenderState2(new RectangleF(PointF.Empty, GetSize()), GetBorderKind(), GetBorderWidth(), GetBorderColor(),
                                              GetFillColor(), GetTextColor(), GetFontSize(), GetTextKind());

        BorderPainter.DrawRotatedString(a.GetOrCreateWriter(), state, GetCaption(), GetEffectiveFont(), GetTextFormat());
    }

    /// <summary>
    /// Same setup as OnPaintContent, but uses DrawBorderedString rather than DrawRotatedString.
    /// </summary>
    protected void DrawCaption(PdfPage3 a)
    {
        RenderState2 state = new RenderState2(new RectangleF(PointF.Empty, GetSize()), GetBorderKind(), GetBorderWidth(), GetBorderColor(),
                                              GetFillColor(), GetTextColor(), GetFontSize(), GetTextKind());

        BorderPainter.DrawBorderedString(a.GetOrCreateWriter(), state, GetCaption(), GetEffectiveFont(), GetTextFormat());
    }
}
