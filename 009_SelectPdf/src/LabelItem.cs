/*
 * Node that holds a text label and mirrors it into its observers' entries, so the stored entry
 * follows every real change to the text.
 */
using System;

#nullable disable

public sealed class LabelItem : NodeBase
{
    string text = string.Empty;

    public LabelItem(string text)
    {
        // Null is rejected; an empty string matches the initial value, so SetText writes nothing
        // for it.
        if (text == null) throw new ArgumentNullException(StringResolver.Decode(-75577491));
        SetText(text);
    }

    public string GetText()
    {
        return text;
    }

    public void SetText(string value)
    {
        // The observers are written only when the value really changes.
        if (text != value)
        {
            text = value;
            this.GetObservers().SetText(StringResolver.Decode(-75577480), text);
        }
    }

    protected override void Initialize()
    {
        base.Initialize();
        // Writes the fixed name entry and the current text, so the text entry exists even if
        // SetText never changed anything.
        this.GetObservers().SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75577487)));
        this.GetObservers().SetEntry(StringResolver.Decode(-75577480), new TextValue(text));
    }
}
