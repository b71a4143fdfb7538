/*
 * Binds a text value to an entry inside a nested property bag. The getter and the setter look up a
 * keyed reference in this annotation's properties, resolve it through the DocumentWriter2 to a
 * PropertyBag3, and read or write its text entry.
 */
using System;

internal sealed class ContextBinding3 : Annotation3
{
    private DocumentWriter2 _document;

    private string _value;

    /// <summary>
    /// Initializes an instance of ContextBinding3 class.
    /// </summary>
    internal ContextBinding3(PropertyBag3 properties, DocumentWriter2 document, string value)
        : base(properties, document)
    {
        if (value == null)
        {
            throw new ArgumentNullException("value");
        }

        SetProperties(properties);
        _document = document;
    }

    public string Value()
    {
        return ReadValue();
    }

    public void Value(string value)
    {
        _value = value;
        // If the reference entry is absent, only _value is set, and Value() still returns an empty
        // string.
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75685348)))
        {
            (_document.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75685348))) as PropertyBag3).SetText(StringResolver.Decode(-75563713), _value);
            // After the nested bag changes, this annotation's own properties are marked dirty.
            GetProperties().MarkDirty();
        }
    }

    private string ReadValue()
    {
        string text = string.Empty;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75685348)))
        {
            // Expects the resolved object to be a PropertyBag3 holding a TextValue under the text
            // key.
            text = ((_document.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75685348))) as PropertyBag3).GetValue(StringResolver.Decode(-75563713)) as TextValue).GetContent().ToString();
        }
        return text;
    }
}
