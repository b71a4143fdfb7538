/// <summary>
/// Keeps an ordered list of form fields for a Document2 and, beside it, a lazily created PdfArray
/// change log of additions and removals. Lookup by name uses a name-to-index cache that is only a
/// hint: each hit is checked against the list, and a linear scan refreshes it. Add, Remove and
/// AddItem update the list and the change log together, while AppendChanges logs every incoming
/// item but lists only those not already present. Null arguments and null or empty names raise
/// exceptions with resolved messages.
/// </summary>
internal sealed class PropertyCollection : NotifyingList, IFormFieldList, System.Collections.ICollection, System.Collections.IEnumerable, System.Collections.IList
{
    /// <summary>
    /// Created on first use by GetChangeLog; each add and remove method here updates it.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfArray changeLog;

    /// <summary>
    /// Maps a name to the index where it was last found; entries go stale when the list changes,
    /// hence the checks in the indexer.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Hashtable nameIndexCache = new System.Collections.Hashtable();

    public PropertyCollection(Document2 document) : base(document)
    {
    }

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public IFormField2 this[string name]
    {
        get
        {
            if (name == null || name == string.Empty)
            {
                throw new System.Exception(StringResolver.Decode(-75903441));
            }
            object cachedIndex = nameIndexCache[name];
            // A cached index is used only if it is still below Count and the field there still has
            // this name; otherwise the scan finds the first match and caches it, or returns null
            // when none exists.
            if (cachedIndex == null || (int)cachedIndex >= Count || ItemAt((int)cachedIndex).Name() != name)
            {
                for (int index = 0; index < Count; index++)
                {
                    IFormField2 field = ItemAt(index);
                    if (field.Name() == name)
                    {
                        nameIndexCache[name] = index;
                        return field;
                    }
                }
                return null;
            }
            return ItemAt((int)cachedIndex);
        }
    }

    public IFormField2 ItemAt(int index)
    {
        return base[index] as IFormField2;
    }

    internal PdfArray GetChangeLog()
    {
        if (changeLog == null)
        {
            changeLog = new PdfArray();
        }
        return changeLog;
    }

    /// <summary>
    /// Null and empty names get distinct messages; all matches come back in list order, as an empty
    /// array when none match.
    /// </summary>
    public IFormField2[] GetAllByName(string name)
    {
        if (name == null)
        {
            throw new System.Exception(StringResolver.Decode(-75903435));
        }
        if (name == string.Empty)
        {
            throw new System.Exception(StringResolver.Decode(-75903018));
        }
        System.Collections.ArrayList matches = new System.Collections.ArrayList();
        for (int index = 0, count = Count; index < count; index++)
        {
            IFormField2 field = ItemAt(index);
            if (field.Name() == name)
            {
                matches.Add(field);
            }
        }
        return matches.ToArray(typeof(IFormField2)) as IFormField2[];
    }

    public void SetAllByName(string name, object value)
    {
        if (name == null)
        {
            throw new System.Exception(StringResolver.Decode(-75903435));
        }
        if (name == string.Empty)
        {
            throw new System.Exception(StringResolver.Decode(-75903018));
        }
        if (value == null)
        {
            throw new System.Exception(StringResolver.Decode(-75902992));
        }
        // Each matching field receives the same value object.
        foreach (IFormField2 field in GetAllByName(name))
        {
            field.SetValue(value);
        }
    }

    public IFormFieldEnumerator CreateEnumerator()
    {
        return new CurrentItemEnumerator(this);
    }

    public void Remove(IFormField2 field)
    {
        if (field == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        // A drawable field is attached to the owner before it leaves the list; the change log is
        // then asked to remove a fresh wrapper around the field.
        if (field is DrawableElement2 element)
        {
            element.AttachHost(Owner());
        }
        base.RemoveItem(field as PdfObject);
        WrappedSource wrapped = new WrappedSource(field as PdfObject);
        GetChangeLog().RemoveItem(wrapped);
    }

    public void Add(IFormField2 field)
    {
        if (field == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        // A nameless field must be a DrawableElement2: for any other type the as-cast yields null
        // and the call throws NullReferenceException.
        if (field.Name() == null || field.Name().Length == 0)
        {
            (field as DrawableElement2).ApplyHostBounds(Owner());
        }
        AddItem(field as PdfObject);
        GetChangeLog().AddItem(new WrappedSource(field as PdfObject));
    }

    internal void AddItem(FormFieldControl control)
    {
        if (control == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        // Goes straight to InnerList, skipping the nameless-field handling in Add.
        InnerList.Add(control);
        GetChangeLog().AddItem(new WrappedSource(control));
    }

    public void AddRange(IFormField2[] fields)
    {
        if (fields == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        // Fields go through Add one by one, so a null entry throws after the earlier ones are
        // already in the list and the log.
        int index = 0, count = fields.Length;
        while (index < count)
        {
            Add(fields[index]);
            index++;
        }
    }

    internal void AppendChanges(PdfArray items)
    {
        if (items == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        for (int index = 0, count = items.Count; index < count; index++)
        {
            PdfObject item = items[index];
            // Items already in the list are not listed again, but every item, duplicates included,
            // is appended to the change log.
            if (!ContainsItem(item))
            {
                InnerList.Add(item);
            }
            GetChangeLog().AddItem(item);
        }
    }

    /// <summary>
    /// The explicit IList members call the base helpers instead of Remove, so Remove's owner attach
    /// and change-log update are not done by this code.
    /// </summary>
    void System.Collections.IList.Clear()
    {
        RemoveAllItems();
    }

    void System.Collections.IList.RemoveAt(int index)
    {
        RemoveItemAt(index);
    }
}
