/*
 * Combo box form field whose text may be typed in when the Edit flag is set. Construction sets the
 * Combo flag. WriteFieldData takes the first item as the field's value and caption, paints a frame
 * or outline, writes the default appearance (color and font) as LabelRenderer does and, when
 * overridden, draws the chosen text inset into the bounds.
 */
using System;
using System.Drawing;
using System.Text;

/// <summary>
/// Represents an editable combo box form field.
/// </summary>
internal sealed class EditableComboBox : ItemListControl, IEditable, ILineSource, IFormField2
{
    public bool Editable
    {
        // Reads one bit of the flag set; the setter below changes only that bit and leaves the
        // other flags as they were.
        get { return (GetFlags() & ComboFlags.Edit) != 0; }
        set
        {
            if (value)
            {
                SetFlags(GetFlags() | ComboFlags.Edit);
            }
            else
            {
                SetFlags(GetFlags() & ~ComboFlags.Edit);
            }
        }
    }
    public EditableComboBox(PdfPage2 page, RectangleF bounds, string[] value, Font2 label) : base(page, bounds, value, label)
    {
        SetFlags(GetFlags() | ComboFlags.Combo);
    }
    protected override void WriteFieldData(Document2 field)
    {
        // An empty item list gives an empty value and caption rather than failing.
        string selectedItem = (Items().Length == 0) ? string.Empty : Items()[0];
        SetValue(selectedItem);
        SetCaption(selectedItem);

        if (PaintStyle().GetStyleKind() == default)
        {
            PaintFrame(GetSource().GetGraphics());
        }
        else
        {
            PaintOutline(GetSource().GetGraphics());
        }

        var items = new System.Text.StringBuilder();
        // The page graphics must be a DocumentLayout, because the as cast gives null otherwise and
        // the next line uses it.
        var app = GetSource().GetGraphics() as DocumentLayout;
        var fontResource = app.GetTransform();
        app.WriteCellPlain(fontResource, PaintStyle().GetFormat(), items);
        app.WriteElementContent(DataSource(), items);
        AddNamedItem(StringResolver.Decode(-75519733), new TextString(items.ToString()));

        // System.Collections.Comparer.Default compares strings using the current culture. This
        // sort runs after the value was chosen, and before RebuildContent writes the options.
        if (Sort()) Array.Sort(Items(), System.Collections.Comparer.Default);

        if (HasOverride())
        {
            var rc = GetBuilder().GetBounds();
            rc.X += 2f;
            // Centers one line of text vertically; with a height of 20 and a line height of 12,
            // the text starts 4 units below the top, and it starts 2 units in from the left.
            rc.Y += (rc.Height - DataSource().GetLineHeight()) / 2f;
            app.DrawStringAt(rc.X, rc.Y, selectedItem, DataSource());
        }
    }
}
