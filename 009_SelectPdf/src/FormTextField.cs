/*
 * Holds a form text field's size, padding, margin, length limit, comb cell count, mask character
 * and kind, plus a TextBlock3 style, and turns them into two outputs. WriteTo emits one XML
 * element for the field: it fills in a generated name when none is set, writes spacing through
 * WriteBorderMeasures, adds a child element that depends on the kind, then writes the counted
 * text, the single-argument WriteTo output and the style. CreateControl instead builds an
 * IFieldContainer widget on a page, sized by GetSize minus the format insets and placed inside the
 * given bounds. The inherited Height()/Width() take priority, and Height2()/Width2() are the
 * fallbacks used whenever those are zero or negative.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal sealed class FormTextField : TextElement6, ICloneable
{
    /// <summary>
    /// Fallback dimensions set by every constructor and read through Height2/Width2 wherever the
    /// inherited Height()/Width() is not positive.
    /// </summary>
    private float height;
    private float width;
    private float paddingLeft;
    private float paddingTop;
    /// <summary>
    /// A value of zero or less leaves the widget without a length limit; a positive value is also
    /// written with the text in WriteTo.
    /// </summary>
    private int maxLength;
    /// <summary>
    /// Cell count written for the Comb kind; when it is zero or less, WriteTo uses the current text
    /// length instead.
    /// </summary>
    private int combCount;
    /// <summary>
    /// Only written to XML for the Password kind.
    /// </summary>
    private char maskChar;
    private TextFieldKind kind;
    /// <summary>
    /// CreateControl dereferences this without a null check, so it must be assigned before that
    /// call; WriteTo accepts null.
    /// </summary>
    internal LayoutContainer group;
    private string text = string.Empty;
    private Bounds margin = new Bounds(0f, 0f, 0f, 0f);
    /// <summary>
    /// WriteBorderMeasures and CreateControl use this without null checks, so replacing it with
    /// null through Style(TextBlock3) breaks those paths.
    /// </summary>
    private TextBlock3 style = new TextBlock3();

    /// <summary>
    /// Every constructor sets the fallback size, the field name, left alignment and a 3-point left
    /// and top margin; overloads add an initial value and/or a kind, and the kind otherwise keeps
    /// the enum default.
    /// </summary>
    public FormTextField(string name, SizeF size)
    {
        Height3(size.Height);
        Width3(size.Width);
        SetText(name);
        HorizontalAlignment(HorizontalAlign3.Left);
        Margin().SetLeft(3f);
        Margin().SetTop(3f);
    }

    public FormTextField(string name, SizeF size, string value)
    {
        Height3(size.Height);
        Width3(size.Width);
        SetText(name);
        Text3(value);
        HorizontalAlignment(HorizontalAlign3.Left);
        Margin().SetLeft(3f);
        Margin().SetTop(3f);
    }

    public FormTextField(string name, SizeF size, string value, TextFieldKind fieldKind)
    {
        Height3(size.Height);
        Width3(size.Width);
        SetText(name);
        Text3(value);
        Kind(fieldKind);
        HorizontalAlignment(HorizontalAlign3.Left);
        Margin().SetLeft(3f);
        Margin().SetTop(3f);
    }

    public FormTextField(string name, SizeF size, TextFieldKind fieldKind)
    {
        Height3(size.Height);
        Width3(size.Width);
        SetText(name);
        Kind(fieldKind);
        HorizontalAlignment(HorizontalAlign3.Left);
        Margin().SetLeft(3f);
        Margin().SetTop(3f);
    }

    public FormTextField(string name, float fieldWidth, float fieldHeight)
    {
        Height3(fieldHeight);
        Width3(fieldWidth);
        SetText(name);
        HorizontalAlignment(HorizontalAlign3.Left);
        Margin().SetLeft(3f);
        Margin().SetTop(3f);
    }

    public FormTextField(string name, float fieldWidth, float fieldHeight, string value)
    {
        Height3(fieldHeight);
        Width3(fieldWidth);
        SetText(name);
        Text3(value);
        HorizontalAlignment(HorizontalAlign3.Left);
        Margin().SetLeft(3f);
        Margin().SetTop(3f);
    }

    public FormTextField(string name, float fieldWidth, float fieldHeight, TextFieldKind fieldKind)
    {
        Height3(fieldHeight);
        Width3(fieldWidth);
        SetText(name);
        Kind(fieldKind);
        HorizontalAlignment(HorizontalAlign3.Left);
        Margin().SetLeft(3f);
        Margin().SetTop(3f);
    }

    public FormTextField(string name, float fieldWidth, float fieldHeight, string value, TextFieldKind fieldKind)
    {
        Height3(fieldHeight);
        Width3(fieldWidth);
        SetText(name);
        Text3(value);
        Kind(fieldKind);
        HorizontalAlignment(HorizontalAlign3.Left);
        Margin().SetLeft(3f);
        Margin().SetTop(3f);
    }

    public TextBlock3 Style()
    {
        return this.style;
    }

    public void Style(TextBlock3 value)
    {
        this.style = value;
    }

    public TextFieldKind Kind()
    {
        return this.kind;
    }

    public void Kind(TextFieldKind value)
    {
        this.kind = value;
    }

    public Bounds Margin()
    {
        return this.margin;
    }

    /// <summary>
    /// A null argument is ignored, so the margin is never null after construction.
    /// </summary>
    public void Margin(Bounds value)
    {
        if (value != null)
            this.margin = value;
    }

    public void Height3(float value)
    {
        this.height = value;
    }

    public float Height2()
    {
        return this.height;
    }

    public void Width3(float value)
    {
        this.width = value;
    }

    public float Width2()
    {
        return this.width;
    }

    public void PaddingLeft(float value)
    {
        this.paddingLeft = value;
    }

    public float PaddingLeft()
    {
        return this.paddingLeft;
    }

    public void PaddingTop(float value)
    {
        this.paddingTop = value;
    }

    public float PaddingTop()
    {
        return this.paddingTop;
    }

    public void Text3(string value)
    {
        this.text = value;
    }

    public string Text2()
    {
        return this.text;
    }

    public int MaxLength()
    {
        return this.maxLength;
    }

    public void MaxLength(int value)
    {
        this.maxLength = value;
    }

    public int CombCount()
    {
        return combCount;
    }

    public void CombCount(int value)
    {
        combCount = value;
    }

    public char MaskChar()
    {
        return this.maskChar;
    }

    public void MaskChar(char value)
    {
        this.maskChar = value;
    }

    internal void WriteTo(XmlDocumentWriter writer, Encoding2 mode)
    {
        // The generated name combines a fixed prefix with the writer's ObjectNumber and is stored
        // on the field, so later writes reuse it.
        if (GetText() == String.Empty || GetText() == null)
            SetText(StringResolver.Decode(-75954660) + writer.ObjectNumber.ToString());

        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75570566));
        writer.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), GetText());

        // For password and comb fields the inherited dimensions are overwritten with the fallbacks
        // when not positive, so the spacing, GetSize and CreateControl all see the fallback values
        // afterwards.
        if (Kind() == TextFieldKind.Password || Kind() == TextFieldKind.Comb)
        {
            if (Height() <= 0f)
                Height(Height2());
            if (Width() <= 0f)
                Width(Width2());
        }

        WriteBorderMeasures(writer, mode);
        writer.WriteOrientation(Rotation(), GetOwner(), Wrap());

        if (Kind() == TextFieldKind.Password)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add(StringResolver.Decode(-75952558), MaskChar().ToString());
            writer.WriteFullElement(StringResolver.Decode(-75951365), parameters, Margins(), 0, Margin());
        }
        else if (Kind() == TextFieldKind.Comb)
        {
            // Example: with CombCount 0 and text "12345" the element gets 5 cells; null or empty
            // text gives 0.
            if (CombCount() > 0)
                writer.WriteFullElement(StringResolver.Decode(-75951384), null, Margins(), CombCount(), Margin());
            else
            {
                int length = 0;
                if (Text2() != null)
                    if (Text2() != String.Empty)
                        length = Text2().Length;

                writer.WriteFullElement(StringResolver.Decode(-75951384), null, Margins(), length, Margin());
            }

        }
        else if (Kind() == TextFieldKind.Multiline)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add(StringResolver.Decode(-75952574), StringResolver.Decode(-75684756));
            writer.WriteElementWithOptions(StringResolver.Decode(-75951384), parameters, Margins(), Margin());
        }
        else
            writer.WriteElementWithOptions(StringResolver.Decode(-75951384), null, Margins(), Margin());

        // An empty text is still written when maxLength is positive, so the limit is recorded;
        // with no text and no limit nothing is written.
        if (Text2() != null && Text2() != String.Empty)
            writer.WriteCountedText(Text2(), maxLength);
        else if (maxLength > 0)
            writer.WriteCountedText(String.Empty, maxLength);

        WriteTo(writer);

        if (Style() != null)
            Style().WriteXml(writer);

        // required for static annotation
        if (this.group != null && this.group.renderMode == Encoding2.Static)
        {
            writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75952321));
            writer.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75952950), StringResolver.Decode(-75950235));

            writer.CurrentWriter().WriteEndElement();
        }

        // Closes the field element opened at the start of the method.
        writer.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Always uses dynamic mode, so spacing is written from the resolved size with zero padding.
    /// </summary>
    internal void WriteTo2(XmlDocumentWriter writer)
    {
        this.WriteTo(writer, Encoding2.Dynamic);
    }

    /// <summary>
    /// Sets the widget's kind flags, font, read-only state, border, length limit, alignment, value
    /// and visibility, then draws the style and assigns rotated bounds; the returned widget is the
    /// IFieldContainer itself.
    /// </summary>
    internal PropertyNode CreateControl(PdfPage4 page, RectangleF bounds, string fontName)
    {
        IFieldContainer textBox = new IFieldContainer((DocumentCanvas)page, fontName);

        switch (Kind())
        {
            case TextFieldKind.Password:
                textBox.SetPassword(true);
                break;
            case TextFieldKind.Multiline:
                textBox.SetMultiline(true);
                break;
            case TextFieldKind.Comb:
                // A comb field gets no flag here; only MaxLength is applied to it below.
                break;
        }

        // Without a font the widget falls back to regular 10-point Helvetica.
        if (Font() == null)
            textBox.SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
        else
            textBox.SetFont(Font());

        // The widget becomes read-only when the text wraps or the owning group keeps together or
        // has been measured.
        if (Wrap() || group.IsKeepTogether() || group.isMeasured)
            textBox.SetReadOnly(true);

        if (Margins() != null)
            Margins().ApplyTo((WidgetAnnotation)textBox);

        if (Border() != DeviceColor.GetEmpty())
            textBox.SetBorderColor(Border());

        if (MaxLength() > 0)
            textBox.SetMaxLength(MaxLength());

        SizeF textBoxSize = GetSize();

        textBox.Popup().SetVerticalAlignment((VerticalAlignment)VerticalAlignment());
        textBox.SetTextAlignment(MapAlignment(HorizontalAlignment()));
        if (Text2() != String.Empty)
            textBox.SetValue(Text2());

        // An invisible field still gets a widget, marked hidden, so it stays in the form.
        if (GetOwner() == Visibility.Invisible)
            textBox.SetVisibility(AnnotationVisibility.Hidden);

        // Example: bounds at (100, 200), format left 2, top 3, right 2, bottom 3 and a size of 150
        // by 20 give a rectangle at (102, 203) of 146 by 14.
        RectangleF rect = new RectangleF();
        rect.Location = new PointF(bounds.Location.X + GetFormat().Left(), bounds.Location.Y + GetFormat().Top());
        rect.Size = new SizeF(textBoxSize.Width - (GetFormat().Right() + GetFormat().Left()), 
            textBoxSize.Height - (GetFormat().Top() + GetFormat().Bottom()));

        // Style drawing is skipped for invisible fields, but the bounds are still arranged.
        if (GetOwner() != Visibility.Invisible)
            Style().DrawRotated((DocumentCanvas)page, rect, RotationDegrees());

        // ArrangeBounds adjusts the rectangle for the rotation, and the same angle is stored on
        // the widget's characteristics.
        textBox.SetBounds(ArrangeBounds(rect, Rotation(), Style()));
        textBox.Model().Characteristics().SetRotation(RotationDegrees());
        return textBox;
    }

    /// <summary>
    /// Picks a border size, either the style thickness on both axes or the measured text size, then
    /// writes spacing only when the border side is top, bottom, left or right. Static mode passes
    /// both inherited and fallback sizes plus padding, and dynamic mode passes the resolved size
    /// with zero padding. The style thickness is then set to that size's height for top and bottom
    /// borders or its width for left and right, so it changes only when it started at zero or less.
    /// </summary>
    private void WriteBorderMeasures(XmlDocumentWriter writer, Encoding2 mode)
    {
        SizeF textBoxSize = new SizeF();
        if (Style().Thickness() > 0f)
        {
            float thickness = Style().Thickness();
            textBoxSize.Height = thickness;
            textBoxSize.Width = thickness;
        }
        else textBoxSize = Style().MeasureText();

        float useHeight = Height();
        float useWidth = Width();

        if (Height() <= 0f)
            useHeight = Height2();

        if (Width() <= 0f)
            useWidth = Width2();

        if (Style().BorderSide() == Alignment3.Bottom ||
            Style().BorderSide() == Alignment3.Top)
        {
            if (mode == Encoding2.Static)
                writer.WriteSpacingAll(Height(), Width(), Height2(), Width2(), PaddingLeft(), PaddingTop());
            else
                writer.WriteSpacingAll(useHeight, useWidth, 0f, 0f, 0f, 0f);
            Style().Thickness(textBoxSize.Height);
            return;
        }
        else if (Style().BorderSide() == Alignment3.Left ||
            Style().BorderSide() == Alignment3.Right)
        {
            if (mode == Encoding2.Static)
                writer.WriteSpacingAll(Height(), Width(), Height2(), Width2(), PaddingLeft(), PaddingTop());
            else
                writer.WriteSpacingAll(useHeight, useWidth, 0f, 0f, 0f, 0f);

            Style().Thickness(textBoxSize.Width);
        }
    }

    /// <summary>
    /// Example: inherited width 0, Width2 of 120 and height 18 give 120 by 18, and a 90 or 270
    /// degree rotation swaps this to 18 by 120.
    /// </summary>
    internal SizeF GetSize()
    {
        SizeF size = new SizeF();
        if (Height() > 0f)
            size.Height = Height();
        else
            size.Height = Height2();

        if (Width() > 0f)
            size.Width = Width();
        else
            size.Width = Width2();

        if (Rotation() == global::Rotation.RotateAngle270 || Rotation() == global::Rotation.RotateAngle90)
            size = new SizeF(size.Height, size.Width);

        return size;
    }

    public object Clone()
    {
        // MemberwiseClone copies the margin and group references as they are; only the style is
        // replaced with its own clone, so editing the copy's style leaves this field's style
        // unchanged.
        FormTextField field = (FormTextField)this.MemberwiseClone();
        field.Style((TextBlock3)this.Style().Clone());
        return field;
    }
}
