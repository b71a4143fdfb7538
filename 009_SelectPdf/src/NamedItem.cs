/*
 * Represents one entry of a choice field's option list, with a required name and an optional
 * display name that falls back to the name when it is null. Changing either value rewrites the
 * owning field's option array: the matching pair is replaced by a new pair, the stored value is
 * updated and the field is marked dirty. The setters use owner and document, which only the
 * four-argument constructor assigns; an item without an owner changes only its own values.
 */
using System;

internal sealed class NamedItem
{
    private string name;

    private string displayName;

    private ListSelectionBase owner;
    private DocumentWriter2 document;

    /// <summary>
    /// The first argument becomes the name and the second the display name, as in the two-argument
    /// constructor.
    /// </summary>
    internal NamedItem(string displayvalue, string datavalue, ListSelectionBase formfield, DocumentWriter2 doc) : this(displayvalue, datavalue)
    {
        this.owner = formfield;
        this.document = doc;
    }

    public NamedItem(string textvalue, string datavalue)
    {
        if (textvalue == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75570277));
        }

        this.name = textvalue;
        this.displayName = datavalue;
    }

    public string GetName()
    {
        return this.name;
    }

    public void SetName(string value)
    {
        this.ChangeName(value);
    }

    public string GetDisplayName()
    {
        if (this.displayName != null)
        {
            return this.displayName;
        }
        else
        {
            return this.GetName();
        }
    }

    public void SetDisplayName(string value)
    {
        this.ChangeDisplayName(value);
    }

    private void ChangeName(string textvalue)
    {
        if (textvalue == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75665529));
        }

        // Setting the current value again changes nothing, and the field is not marked dirty.
        if (this.name != textvalue)
        {
            PropertyBag3 optiarrayObj = this.owner?.GetProperties();
            if (optiarrayObj != null && optiarrayObj.ContainsKey2(StringResolver.Decode(-75578241)))
            {
                ObjectArray2 optiarr = this.document.WriteObject(optiarrayObj.GetValue(StringResolver.Decode(-75578241))) as ObjectArray2;
                // The replacement pair keeps the current display name first and puts the new name
                // second.
                ObjectArray2 parentopti = new ObjectArray2();
                parentopti.Add(new TextValue(this.displayName));
                parentopti.Add(new TextValue(textvalue));

                // Entries are matched on their second element. After the first match, name already
                // holds the new value, so later entries that still carry the old name are not
                // replaced.
                for (int i = 0; i < optiarr.GetCount(); i++)
                {
                    ObjectArray2 subarr = this.document.WriteObject(optiarr[i]) as ObjectArray2;
                    if ((this.document.WriteObject(subarr[1]) as TextValue).acky() == this.name)
                    {
                        this.name = textvalue;
                        optiarr.RemoveAt(i);
                        optiarr.Insert(i, parentopti);
                    }
                }

                // The edited array is written back as a direct entry, and the field is marked
                // dirty only when an option array exists.
                optiarrayObj.SetEntry(StringResolver.Decode(-75578241), optiarr);

                this.owner.SetDirty2(true);
            }

            this.name = textvalue;
        }
    }

    private void ChangeDisplayName(string text)
    {
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75570282));
        }

        // Mirrors ChangeName: entries are matched on their first element against the current
        // display name, and the replacement pair is [new text, name].
        if (this.displayName != text)
        {
            PropertyBag3 optiarrayObj = this.owner?.GetProperties();
            if (optiarrayObj != null && optiarrayObj.ContainsKey2(StringResolver.Decode(-75578241)))
            {
                ObjectArray2 optiarr = this.document.WriteObject(optiarrayObj.GetValue(StringResolver.Decode(-75578241))) as ObjectArray2;
                ObjectArray2 parentopti = new ObjectArray2();
                parentopti.Add(new TextValue(text));
                parentopti.Add(new TextValue(this.name));

                for (int i = 0; i < optiarr.GetCount(); i++)
                {
                    ObjectArray2 subarr = this.document.WriteObject(optiarr[i]) as ObjectArray2;
                    if ((this.document.WriteObject(subarr[0]) as TextValue).acky() == this.displayName)
                    {
                        this.displayName = text;
                        optiarr.RemoveAt(i);
                        optiarr.Insert(i, parentopti);
                    }
                }

                optiarrayObj.SetEntry(StringResolver.Decode(-75578241), optiarr);

                this.owner.SetDirty2(true);
            }

            this.displayName = text;
        }
    }
}
