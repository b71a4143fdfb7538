/*
 * Wraps a NamedObjectTable whose name is kept as a TextString entry; the constructor and
 * SetNameValue reject a null name with an exception.
 */
using System;


internal sealed class NamedAction : NamedObjectTable
{
    public NamedAction(string name)
    {
        if (name == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        Name(name);
    }

    /// <summary>
    /// Returns null when the entry is missing or is not a TextString.
    /// </summary>
    public string Name()
    {
        TextString value = GetItem(StringResolver.Decode(-75527467)) as TextString;
        if (value == null)
        {
            return null;
        }
        return value.xoq();
    }

    public void Name(string name)
    {
        TextString value = GetItem(StringResolver.Decode(-75527467)) as TextString;
        string current;
        if (value == null)
        {
            current = null;
        }
        else
        {
            current = value.xoq();
        }
        // A new entry is written only when the stored text differs from the given name.
        if (current != name)
        {
            SetNameValue(name);
        }
    }

    private void SetNameValue(string name)
    {
        if (name == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        TextString value = new TextString(name);
        AddNamedItem(StringResolver.Decode(-75896981), value);
    }
}
