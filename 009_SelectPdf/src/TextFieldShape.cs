/*
 * Represents a text-entry form field on a PDF page, holding its text, its own font object, input
 * flags and an optional length limit. The constructor checks its arguments and then stores the
 * text and font through the same setters that are used later. When the field is written,
 * WriteEntries adds the base entries, the length limit and a print flag. PrepareAppearance paints
 * the border and builds the default appearance string from the current transform, the paint color
 * and the font.
 */
using System;
using System.Drawing;
using System.Text;

internal sealed class TextFieldShape : DrawableElement2, IArcShape, IFormField2
{
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private Font2 font;

    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private int maxLength;

    public TextFieldShape(PdfPage2 panel, RectangleF location, string text, Font2 backport_font) : base(panel, location)
    {
        if (text == null)
        {
            throw new Exception("Parameter 'text' cannot be null");
        }
        if (backport_font == null)
        {
            throw new Exception("Parameter 'font' cannot be null");
        }
        // The text is kept by the base class through SetValue, so Text() and PrepareAppearance
        // read it back with GetValue.
        SetValue(text);
        Document(backport_font);
    }

    public string Text()
    {
        return GetValue();
    }

    public void Text(string value)
    {
        if (value == null)
        {
            throw new Exception("Parameter 'value' cannot be null");
        }
        SetValue(value);
    }

    public Font2 Document()
    {
        return font;
    }

    public void Document(Font2 value)
    {
        // The font is passed through DrawingHelpers.CloneFont unless it is the very object already
        // held; because the field starts null, the constructor's call always goes through
        // CloneFont.
        if (!object.ReferenceEquals(font, value))
        {
            font = DrawingHelpers.CloneFont(value);
        }
    }

    public bool Multiline()
    {
        return (GetFlags() & ComboFlags.Multiline) != 0;
    }

    public void Multiline(bool value)
    {
        // Multiline and Password share the flag word from GetFlags; each setter sets or clears
        // only its own bit and leaves the other flags as they were.
        if (value)
        {
            SetFlags((GetFlags() | ComboFlags.Multiline));
        }
        else
        {
            SetFlags((GetFlags() & ~ComboFlags.Multiline));
        }
    }

    public bool Password()
    {
        return (GetFlags() & ComboFlags.Password) != 0;
    }

    public void Password(bool value)
    {
        if (value)
        {
            SetFlags((GetFlags() | ComboFlags.Password));
        }
        else
        {
            SetFlags((GetFlags() & ~ComboFlags.Password));
        }
    }

    public int MaxLength()
    {
        return maxLength;
    }

    public void MaxLength(int value)
    {
        // A negative limit throws; 0 is allowed and means that no MaxLen entry is written.
        if (value < 0)
        {
            throw new Exception("OutOfRange");
        }
        if (maxLength != value)
        {
            maxLength = value;
        }
    }

    protected internal override string GetDescriptorKey()
    {
        return "TextField";
    }

    protected override void WriteEntries()
    {
        // The base entries are written first, then MaxLen when it is non-zero, then PrintoutFlag
        // with the value 0.
        base.WriteEntries();
        WriteMaxLength();
        AddNamedItem("PrintoutFlag",new FixedValue(0L));
    }

    protected override void PrepareAppearance(Document2 a)
    {
        if (GetValue() == null)
        {
            throw new Exception("DataRequired");
        }
        if (Document() == null)
        {
            throw new Exception("DataRequired");
        }
        // Mode 0 of the paint style draws a frame; any other mode draws an outline, both on the
        // source's graphics.
        if (PaintStyle().GetMode() == 0)
        {
            PaintFrame(GetSource().GetGraphics());
        }
        else
        {
            PaintOutline(GetSource().GetGraphics());
        }
        StringBuilder stringbuilder = new StringBuilder();

        // The source's graphics must be a DocumentLayout for the calls below to work.
        DocumentLayout fnf31 = GetSource().GetGraphics() as DocumentLayout;
        // The appearance string collects the transform and paint color first and then the font,
        // and is stored under DefaultAppearance.
        fnf31.WriteCellPlain(fnf31.GetTransform(), PaintStyle().GetColor(), stringbuilder);
        fnf31.WriteElementContent(Document(), stringbuilder);
        AddNamedItem("DefaultAppearance",new TextString(stringbuilder.ToString()));
    }

    private void WriteMaxLength()
    {
        // Example: MaxLength(10) writes MaxLen 10, while the default 0 writes nothing.
        if (maxLength != 0)
        {
            FixedValue integer = new FixedValue((long)maxLength);
            AddNamedItem("MaxLen",integer);
        }
    }
}
