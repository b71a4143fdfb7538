/*
 * Holds the settings of one text or number input and emits them in two ways. These settings are
 * size, padding, a numeric value, precision, data type, an optional format script and a frame.
 * WriteXml writes one XML element for the field: it fills in a generated name when the text is
 * empty, picks a value type from the data type and format script, and adds script, frame and
 * static-layout markup. BuildControl instead creates a text-field widget on a page, applies font,
 * alignment, border, visibility and read-only rules, draws the frame and places the widget inside
 * the parent bounds, offset by the format's insets.
 */
using System;
using System.Drawing;

/// <summary>
/// A text input element that is written to XML and rendered as a text field
/// </summary>
internal sealed class XmlTextElement : TextElement6
{
    int precision;
    DataType2 dataType;
    internal LayoutContainer layoutContainer;
    /// <summary>
    /// NaN means no value is set: WriteXml then writes an empty value and BuildControl sets no
    /// initial field text.
    /// </summary>
    double value = double.NaN;
    /// <summary>
    /// Padding starts at zero on every side, and both constructors then set left and top to 3.
    /// </summary>
    Bounds padding = new Bounds(0.0f, 0.0f, 0.0f, 0.0f);
    TextBlock3 frame = new TextBlock3();
    string formatScript = string.Empty;
    string cssClass = string.Empty;

    /// <summary>
    /// constructor
    /// </summary>
    /// <param name="text">the text</param>
    /// <param name="size">size</param>
    public XmlTextElement(string text, SizeF size) : base()
    {
        this.Height = size.Height;
        this.Width = size.Width;

        this.SetText(text);

        this.HorizontalAlignment = HorizontalAlign3.Left;

        // default padding
        this.Padding.SetLeft(3);
        this.Padding.SetTop(3);
    }

    /// <summary>
    /// constructor
    /// </summary>
    /// <param name="text">the text</param>
    /// <param name="width">width</param>
    /// <param name="height">height</param>
    public XmlTextElement(string text, float width, float height) : base()
    {
        this.Height = height;
        this.Width = width;

        this.SetText(text);

        this.HorizontalAlignment = HorizontalAlign3.Left;

        // default padding
        this.Padding.SetLeft(3);
        this.Padding.SetTop(3);
    }

    public string CssClass
    {
        get
        {
            return this.cssClass;
        }
        set
        {
            // A null assignment is ignored, so this setter never makes CssClass null.
            if (value != null)
            {
                this.cssClass = value;
            }
        }
    }

    public TextBlock3 Frame
    {
        get
        {
            return this.frame;
        }
        set
        {
            this.frame = value;
        }
    }

    public Bounds Padding
    {
        get
        {
            return this.padding;
        }
        set
        {
            // A null assignment is ignored and Padding keeps its previous bounds.
            if (value != null)
            {
                this.padding = value;
            }
        }
    }

    public double Value
    {
        get
        {
            return this.value;
        }
        set
        {
            this.value = value;
        }
    }

    public int Precision
    {
        get
        {
            return this.precision;
        }
        set
        {
            this.precision = value;
        }
    }

    public DataType2 DataType
    {
        get
        {
            return this.dataType;
        }
        set
        {
            this.dataType = value;
        }
    }

    public string Text6()
    {
        return this.formatScript;
    }

    /// <summary>
    /// Stores the format script that Text6 returns; null is ignored, so an empty string means no
    /// script.
    /// </summary>
    public void Text5(string value)
    {
        if (value != null)
        {
            this.formatScript = value;
        }
    }

    internal void WriteXml(XmlDocumentWriter writer)
    {
        // An element without text gets a generated name made of a decoded prefix plus writer.atam,
        // and SetText keeps it so later calls reuse it.
        if (string.IsNullOrEmpty(this.GetText()))
        {
            this.SetText(StringResolver.Decode(-75954584) + writer.atam.ToString());
        }

        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75570566));
        writer.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), this.GetText());
        this.WriteSize(writer);

        if (this.CssClass != null)
        {
            if (this.CssClass != string.Empty)
            {
                writer.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75953841), this.CssClass);
            }
        }

        writer.WriteOrientation(this.Rotation, this.GetOwner(), this.Wrap);

        // A positive precision selects WriteFullElement, which also receives Precision; zero or a
        // negative value uses WriteElementWithOptions.
        if (this.Precision > 0)
        {
            writer.WriteFullElement(StringResolver.Decode(-75951474), null, this.Margins, this.Precision, this.Padding);
        }
        else
        {
            writer.WriteElementWithOptions(StringResolver.Decode(-75951474), null, this.Margins, this.Padding);
        }

        string typeName = this.DataType.ToString().ToLower();
        // Currency, Percent, or any element with a format script is written with the lowercase
        // Float name, "float"; other types use their own lowercase enum name, e.g. Integer gives
        // "integer".
        if (this.DataType == DataType2.Currency || this.DataType == DataType2.Percent || this.Text6() != string.Empty)
        {
            typeName = DataType2.Float.ToString().ToLower();
        }

        if (double.IsNaN(this.Value))
        {
            writer.WriteNamedValue(string.Empty, typeName, 0);
        }
        else
        {
            if (this.DataType == DataType2.Integer)
            {
                // Integer values are truncated toward zero and the result is stored back in Value,
                // e.g. 3.7 becomes 3 and -2.9 becomes -2.
                this.Value = (int)this.Value;
            }

            writer.WriteNamedValue(this.Value.ToString(System.Globalization.CultureInfo.InvariantCulture), typeName, 0);
        }

        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950637));
        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950612));
        // With no format script, the script text uses the lowercase data type name itself, not the
        // float substitution applied to typeName above.
        if (this.formatScript != string.Empty)
        {
            writer.CurrentWriter().WriteString(StringResolver.Decode(-75954566) + this.formatScript + StringResolver.Decode(-75684635));
        }
        else
        {
            writer.CurrentWriter().WriteString(StringResolver.Decode(-75954575) + this.DataType.ToString().ToLower() + StringResolver.Decode(-75668873));
        }

        writer.CurrentWriter().WriteEndElement();
        writer.CurrentWriter().WriteEndElement();

        this.WriteTo(writer);

        if (this.Frame != null)
        {
            this.Frame.WriteXml(writer);
        }

        // The extra element is written only when a layout container exists and renders in Static
        // mode.
        if (this.layoutContainer != null && this.layoutContainer.renderMode == Encoding2.Static)
        {
            writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75952321));
            writer.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75952950), StringResolver.Decode(-75950235));
            writer.CurrentWriter().WriteEndElement();
        }

        writer.CurrentWriter().WriteEndElement();
    }

    internal PropertyNode BuildControl(PdfPage4 page, RectangleF parentBounds, string fieldName)
    {
        IFieldContainer result = new IFieldContainer((DocumentCanvas)page, fieldName);

        result.Popup().icv((VerticalAlignment)this.VerticalAlignment);

        result.sle(this.MapAlignment(this.HorizontalAlignment));

        if (this.Font == null)
        {
            // Without a font, the field falls back to standard Helvetica at 10 points, regular.
            result.sle((MeasuredText)new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
        }
        else
        {
            result.sle(this.Font);
        }

        // Wrapped text, or a layout container that keeps content together or has been measured,
        // makes the field read-only.
        if (this.Wrap || (this.layoutContainer != null && (this.layoutContainer.IsKeepTogether() || this.layoutContainer.isMeasured)))
        {
            result.SetReadOnly(true);
        }

        if (this.Margins != null)
        {
            this.Margins.pss((WidgetAnnotation)result);
        }

        if (this.Border != DeviceColor.GetEmpty())
        {
            result.sln(this.Border);
        }

        if (this.GetOwner() == Visibility.Invisible)
        {
            result.sle(AnnotationVisibility.Hidden);
        }

        if (!double.IsNaN(this.Value))
        {
            result.htw(this.Value.ToString());
        }

        RectangleF textBounds = new RectangleF();
        SizeF size = this.RotatedSize;
        // The rectangle is inset by the format's values. For example, parent origin (100,200),
        // acfc 2, acfd 3, acfe 4, acff 5 and RotatedSize 80x20 give location (102,203) and size
        // (74,12).
        textBounds.Location = new PointF(parentBounds.Location.X + this.GetFormat().acfc(), parentBounds.Location.Y + this.GetFormat().acfd());
        textBounds.Size = new SizeF(size.Width - (this.GetFormat().acfe() + this.GetFormat().acfc()),
            size.Height - (this.GetFormat().acfd() + this.GetFormat().acff()));

        // An invisible element still gets a widget, marked hidden above, but its frame is not
        // drawn.
        if (this.GetOwner() != Visibility.Invisible)
        {
            this.Frame.DrawRotated((DocumentCanvas)page, textBounds, this.RotationDegrees);
        }

        // ArrangeBounds receives the inset rectangle, the rotation and the frame, and the widget
        // is then given RotationDegrees.
        result.SetBounds(this.ArrangeBounds(textBounds, this.Rotation, this.Frame));
        result.Model().mzx().hip(this.RotationDegrees);

        return result;
    }

    private void WriteSize(XmlDocumentWriter writer)
    {
        SizeF size;
        if (this.Frame == null)
        {
            return;
        }

        // A positive frame thickness is used as a square size; otherwise the size comes from the
        // frame's measured text.
        if (this.Frame.Thickness > 0f)
        {
            float thickness = this.Frame.Thickness;
            size = new SizeF(thickness, thickness);
        }
        else
        {
            size = this.Frame.MeasureText();
        }

        // A top or bottom frame takes its thickness from the size's height, e.g. measured 40x12
        // gives 12, and a left or right frame takes the width. Any other side writes nothing and
        // keeps its thickness.
        if (this.Frame.BorderSide == Alignment3.Bottom || this.Frame.BorderSide == Alignment3.Top)
        {
            writer.WriteSpacingAll(this.Height, this.Width, 0f, 0f, 0f, 0f);
            this.Frame.Thickness = size.Height;
            return;
        }

        if (this.Frame.BorderSide == Alignment3.Left || this.Frame.BorderSide == Alignment3.Right)
        {
            writer.WriteSpacingAll(this.Height, this.Width, 0f, 0f, 0f, 0f);
            this.Frame.Thickness = size.Width;
        }
    }

    public object CloneElement()
    {
        // MemberwiseClone is shallow, so the frame is cloned separately, while Padding,
        // layoutContainer and other reference fields stay shared with the original.
        XmlTextElement instance = (XmlTextElement)this.MemberwiseClone();
        instance.Frame = this.Frame.Clone() as TextBlock3;
        return instance;
    }
}
