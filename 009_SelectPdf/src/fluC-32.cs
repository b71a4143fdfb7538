/*
 * Reads bytes from an in-memory array through a movable cursor that has a save and restore stack,
 * and defines a list or combo form field that is written to XML and turned into a PDF selection
 * control. The reader moves forward through ReadByte and jumps through Seek and SetPosition, while
 * PushPosition and PopPosition let a caller look ahead and then return. The field keeps its
 * options, selected index and selected value. WriteXml and WriteDimensions emit these together
 * with its style, and CreateControl copies them onto a page widget, setting read-only, hidden and
 * multi-select flags from the field's settings. Options must be set before a selected index,
 * because the index setter checks the current option count.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;

/// <summary>
/// Base for readers over a fixed byte array. The position is a long, but every access casts it to
/// int for indexing. SetPosition and Seek accept any value, and only the reads throw
/// IndexOutOfRangeException when the position falls outside the array.
/// </summary>
internal abstract class ByteReader2
{
    private readonly byte[] data;

    /// <summary>
    /// Saved positions for nested look-ahead; each pop restores the most recent push first.
    /// </summary>
    private readonly Stack<long> positionStack;

    private long position;

    public ByteReader2(byte[] bytes)
    {
        this.position = 0L;
        this.data = bytes;
        this.positionStack = new Stack<long>();
    }

    /// <summary>
    /// True when there is no array or the cursor is at or past the last byte, so a reader built on
    /// null reports end of data here instead of throwing.
    /// </summary>
    public bool EOF => this.data == null || this.GetPosition() >= this.GetLength();

    public int GetLength()
    {
        return this.data.Length;
    }

    public virtual long GetPosition()
    {
        return this.position;
    }

    public virtual void SetPosition(long value)
    {
        this.position = value;
    }

    public virtual void PushPosition()
    {
        this.positionStack.Push(this.position);
    }

    public virtual void PopPosition()
    {
        // Popping with no saved position leaves the cursor unchanged instead of throwing, so an
        // unbalanced pop has no effect.
        if (this.positionStack.Count > 0)
        {
            this.position = this.positionStack.Pop();
        }
    }

    public virtual byte ReadByte()
    {
        // Returns the byte at the current position and then advances by one. Reading at or past
        // the end throws IndexOutOfRangeException from the array access.
        long num = this.position;
        long num2 = num;
        this.position = num + 1L;
        return this.data[(int)num2];
    }

    public virtual byte PeekByte(int index)
    {
        // Looks ahead index bytes without moving the cursor, so PeekByte(0) is the byte that
        // ReadByte would return next.
        return this.data[(int)(this.position + (long)index)];
    }

    public int ReadBytes(byte[] buf, int count)
    {
        // Copies up to count bytes into buf starting at buf[0] and stops early at the end of the
        // data. The return value is how many were copied: with 3 bytes left and count 5 it returns
        // 3 and leaves buf[3] and buf[4] untouched.
        int num = 0;
        for (int i = 0; i < count; i++)
        {
            if (this.GetPosition() >= this.GetLength())
            {
                return num;
            }
            buf[i] = this.ReadByte();
            num++;
        }
        return num;
    }

    public int ReadBytesReversed(byte[] buf, int count)
    {
        // Works like ReadBytes but fills buf from buf[count-1] downward, which reverses the byte
        // order. On an early end the filled bytes sit at the top of buf: count 4 with 2 bytes left
        // sets buf[3] and buf[2] and returns 2.
        int num = 0;
        for (int i = count - 1; i >= 0; i--)
        {
            if (this.GetPosition() >= this.GetLength())
            {
                return num;
            }
            buf[i] = this.ReadByte();
            num++;
        }
        return num;
    }

    public virtual void Seek(long offset, SeekOrigin origin)
    {
        switch (origin)
        {
            case SeekOrigin.Begin:
                this.position = offset;
                break;
            case SeekOrigin.Current:
                this.position += offset;
                break;
            case SeekOrigin.End:
                // For End the offset is subtracted from the length, so Seek(1, End) on 10 bytes
                // puts the cursor at 9, the last byte.
                this.position = (long)this.GetLength() - offset;
                break;
        }
    }
}

internal sealed class LookupChars
{
    /// <summary>
    /// Each method returns one fixed control character, U+0000 and U+0001 respectively.
    /// </summary>
    public static char FirstLookupChar()
    {
        return "\0"[0];
    }

    public static char SecondLookupChar()
    {
        return "\u0001"[0];
    }
}

internal sealed class ChoiceField4 : TextElement6
{
    /// <summary>
    /// Single writes IsEditable as False in the XML, and Multiple turns on multi-select in the PDF
    /// control.
    /// </summary>
    private Cardinality selectionMode;

    /// <summary>
    /// Must be set before CreateControl runs, because that method reads its keep-together and
    /// measured flags.
    /// </summary>
    internal LayoutContainer parentForm;

    /// <summary>
    /// -1 means no index is chosen; CreateControl applies the index only when it differs from -1.
    /// </summary>
    private int selectedIndex = -1;

    /// <summary>
    /// Empty means no value is chosen. In CreateControl a non-empty value takes precedence over the
    /// index.
    /// </summary>
    private string selectedValue = string.Empty;

    private List<string> options = new List<string>();

    private TextBlock3 style = new TextBlock3();

    private object value;

    internal RectangleF bounds = RectangleF.Empty;

    private Bounds margin = new Bounds(0f, 0f, 0f, 0f);

    /// <summary>
    /// Every constructor sets the same 3-point left and top margin, and the overloads that take
    /// options store the given list itself.
    /// </summary>
    public ChoiceField4(string name, SizeF size)
    {
        this.Height(size.Height);
        this.Width(size.Width);
        this.SetText(name);
        this.GetMargin().SetLeft(3f);
        this.GetMargin().SetTop(3f);
    }

    public ChoiceField4(string name, SizeF size, List<string> options)
    {
        this.Height(size.Height);
        this.Width(size.Width);
        this.SetText(name);
        this.SetOptions(options);
        this.GetMargin().SetLeft(3f);
        this.GetMargin().SetTop(3f);
    }

    public ChoiceField4(string name, float width, float height)
    {
        this.Height(height);
        this.Width(width);
        this.SetText(name);
        this.GetMargin().SetLeft(3f);
        this.GetMargin().SetTop(3f);
    }

    public ChoiceField4(string name, float width, float height, List<string> options)
    {
        this.Height(height);
        this.Width(width);
        this.SetText(name);
        this.SetOptions(options);
        this.GetMargin().SetLeft(3f);
        this.GetMargin().SetTop(3f);
    }

    public Bounds GetMargin()
    {
        return this.margin;
    }

    public void SetMargin(Bounds value)
    {
        if (value != null)
        {
            this.margin = value;
        }
    }

    public object GetValue()
    {
        return this.value;
    }

    public void SetValue(object value)
    {
        string[] array;
        // Null is ignored. A List<string> becomes the options list itself, and a string[] is
        // appended to the existing options, so calling twice duplicates the entries. Any other
        // object is only stored.
        if (value != null)
        {
            this.value = value;
            if (this.value is List<string>)
            {
                this.SetOptions((List<string>)this.value);
                return;
            }
            if (this.value is string[])
            {
                array = (this.value as string[]);
                for (int i = 0; i < array.Length; i++)
                {
                    this.GetOptions().Add(array[i]);
                }
            }
        }
    }

    public TextBlock3 GetStyle()
    {
        return this.style;
    }

    public void SetStyle(TextBlock3 value)
    {
        this.style = value;
    }

    public List<string> GetOptions()
    {
        return this.options;
    }

    public void SetOptions(List<string> value)
    {
        if (value != null)
        {
            this.options = value;
        }
    }

    public int GetSelectedIndex()
    {
        return this.selectedIndex;
    }

    public void SetSelectedIndex(int value)
    {
        // Out-of-range values, including -1, are ignored. Options must therefore be filled first,
        // and this setter cannot clear the index back to -1.
        if (value >= 0 && value < this.options.Count)
        {
            this.selectedIndex = value;
        }
    }

    public string GetSelectedValue()
    {
        return this.selectedValue;
    }

    public void SetSelectedValue(string value)
    {
        if (value != null)
        {
            this.selectedValue = value;
        }
    }

    public Cardinality GetSelectionMode()
    {
        return this.selectionMode;
    }

    public void SetSelectionMode(Cardinality value)
    {
        this.selectionMode = value;
    }

    internal void WriteXml(XmlDocumentWriter stream)
    {
        // An unnamed field gets a generated name from the writer's atam value, and that name stays
        // on the field afterward.
        if (this.GetText() == string.Empty || this.GetText() == string.Empty)
        {
            this.SetText("Item_" + stream.atam.ToString());
        }
        stream.CurrentWriter().WriteStartElement("OptionItem");
        stream.CurrentWriter().WriteAttributeString("ItemName", this.GetText());
        this.WriteDimensions(stream);
        stream.WriteOrientation(this.Rotation(), this.GetOwner(), this.Wrap());
        // IsEditable is False only for Single selection; Multiple writes True.
        Dictionary<string, string> extraAttribs = new Dictionary<string, string>
            {
                {
                    "IsEditable",
                    (this.GetSelectionMode() == Cardinality.Single) ? "False" : "True"
                }
            };
        stream.WriteFullElement("ChoiceField", extraAttribs, this.Margins(), 0, this.GetMargin());
        stream.WriteList(this.GetOptions(), "Options");
        if (!string.IsNullOrEmpty(this.selectedValue))
        {
            // The selected value is written only when it is one of the options, so an unknown
            // value writes nothing.
            if (this.GetOptions().Contains(this.selectedValue))
            {
                stream.WriteCountedText(this.selectedValue, 0);
            }
        }
        else if (this.selectedIndex >= 0 && this.selectedIndex < this.GetOptions().Count)
        {
            stream.WriteCountedText(this.GetOptions()[this.selectedIndex], 0);
        }
        this.WriteTo(stream);
        if (this.GetStyle() != null)
        {
            // The style XML is nested inside the OptionItem element, before that element is
            // closed.
            this.GetStyle().WriteXml(stream);
        }
        stream.CurrentWriter().WriteEndElement();
    }

    internal PropertyNode CreateControl(PdfPage4 form, RectangleF drawRect, string pageName)
    {
        SelectionElement field = new SelectionElement(form, pageName);
        field.sle(this.MapAlignment(this.HorizontalAlignment()));
        // Without a font of its own, the control falls back to 10-point regular Helvetica.
        if (this.Font() == null)
        {
            field.sle(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
        }
        else
        {
            field.sle(this.Font());
        }
        // The control becomes read-only when wrapping is on or when the parent form is kept
        // together or already measured.
        if (this.Wrap() || this.parentForm.IsKeepTogether() || this.parentForm.isMeasured)
        {
            field.SetReadOnly(true);
        }
        if (this.GetOwner() == Visibility.Invisible)
        {
            field.sle(AnnotationVisibility.Hidden);
        }
        if (this.GetSelectionMode() == Cardinality.Multiple)
        {
            field.SetMultiSelect(true);
        }
        string item;
        // Each option is added with the same string as both its display text and its export value.
        foreach (string item2 in this.GetOptions())
        {
            item = item2;
            field.GetItems().aqdn(new TextPair(item, item));
        }
        if (this.GetSelectedIndex() != -1)
        {
            field.SetSelectedIndex(this.GetSelectedIndex());
        }
        // Applied after the index, so a non-empty selected value overrides it. A value that is not
        // among the options passes IndexOf's -1 to the control.
        if (this.GetSelectedValue() != string.Empty && this.GetSelectedValue() != null)
        {
            field.SetSelectedIndex(this.GetOptions().IndexOf(this.GetSelectedValue()));
        }
        RectangleF rect = default(RectangleF);
        SizeF size = this.RotatedSize();
        // The widget area starts at drawRect offset by two format values and is shrunk by four of
        // them from the rotated size. For example, a rotated size of 100 by 20 with acfc 2, acfe
        // 3, acfd 1 and acff 1 gives a 95 by 18 area at drawRect plus (2, 1).
        rect.Location = new PointF(drawRect.Location.X + this.GetFormat().acfc(), drawRect.Location.Y + this.GetFormat().acfd());
        rect.Size = new SizeF(size.Width - (this.GetFormat().acfe() + this.GetFormat().acfc()), size.Height - (this.GetFormat().acfd() + this.GetFormat().acff()));
        if (this.GetOwner() != Visibility.Invisible)
        {
            // The style is drawn onto the page only for visible fields, but the bounds below are
            // set in either case.
            this.GetStyle().DrawRotated(form, rect, this.RotationDegrees());
        }
        field.SetBounds(this.ArrangeBounds(rect, this.Rotation(), this.GetStyle()));
        field.Model().mzx().hip(this.RotationDegrees());
        if (this.Margins() != null)
        {
            this.Margins().pss(field);
        }
        // The border color is applied only when it is not the empty color.
        if (this.Border() != DeviceColor.GetEmpty())
        {
            field.sln(this.Border());
        }
        return field;
    }

    private void WriteDimensions(XmlDocumentWriter stream)
    {
        float num;
        if (this.GetStyle() != null)
        {
            // A style without a font borrows the field's font before measuring, which changes the
            // style object itself.
            if (this.GetStyle().Font() == null && this.Font() != null)
            {
                this.GetStyle().ashp(this.Font());
            }
            SizeF size2;
            size2 = default(SizeF);
            // A positive thickness gives a square size of that thickness; otherwise the measured
            // text size is used.
            if (this.GetStyle().Thickness() > 0f)
            {
                float num2;
                float num4 = num2 = this.GetStyle().Thickness();
                num = num4;
                size2.Height = num2;
                size2.Width = num;
            }
            else
            {
                size2 = this.GetStyle().MeasureText();
            }
            // For a top or bottom border side the style thickness becomes the height, and for left
            // or right it becomes the width. Any other side writes no spacing at all.
            if (this.GetStyle().BorderSide() == Alignment3.Bottom || this.GetStyle().BorderSide() == Alignment3.Top)
            {
                stream.WriteSpacing(this.Height(), this.Width(), 0f, 0f);
                this.GetStyle().Thickness(size2.Height);
                return;
            }
            if (this.GetStyle().BorderSide() == Alignment3.Left || this.GetStyle().BorderSide() == Alignment3.Right)
            {
                stream.WriteSpacing(this.Height(), this.Width(), 0f, 0f);
                this.GetStyle().Thickness(size2.Width);
                return;
            }
        }
        else
        {
            stream.WriteSpacing(this.Height(), this.Width(), 0f, 0f);
        }
    }

    public object Copy()
    {
        // MemberwiseClone shares the options list and parentForm with the original. The style is
        // cloned so that edits to the copy's style stay separate, which requires GetStyle not to
        // be null here.
        ChoiceField4 clone = (ChoiceField4)this.MemberwiseClone();
        clone.SetStyle(this.GetStyle().Clone() as TextBlock3);
        return clone;
    }
}
