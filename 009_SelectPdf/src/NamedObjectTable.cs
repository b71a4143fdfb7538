/*
 * Implements a PDF dictionary object as a Hashtable from ObjectUri keys to PdfObject values, with
 * string-name overloads that wrap the name in a new ObjectUri. Key and value collections are built
 * lazily and cached, and every add, set, remove and clear drops those caches so they are rebuilt
 * on next use. Resolve runs once and replaces each entry with what the PdfWriter returns for it.
 * WriteTo serializes the table as an opening token, key-separator-value pairs and closing tokens,
 * while Clone, Release and Dispose handle the table and caches together.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Runtime.CompilerServices;

[Serializable]
internal class NamedObjectTable : PdfObject, ICloneable, IEnumerable, IDisposable, IObjectContainer
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool disposed;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool resolved;
    /// <summary>
    /// Set by the indexer setter and SetItem and not cleared anywhere in this class, so once either
    /// has been used, GetKeys and GetValues rebuild their collections on every call.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool modified;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Hashtable table;
    /// <summary>
    /// Caches of the table's keys and values; InvalidateCaches nulls them, and GetKeys and
    /// GetValues rebuild them on demand.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ItemCollection3 keys;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ImageFrameCollection values;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfConformance2 owner;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool enabled = true;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ColorMode2 resources;

    public NamedObjectTable()
    {
        CreateTable();
    }

    /// <summary>
    /// Makes a shallow copy: the new table holds the same key and value objects as the source, the
    /// caches start empty and enabled starts true.
    /// </summary>
    public NamedObjectTable(NamedObjectTable source)
    {
        if (source == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        table = source.table.Clone() as Hashtable;
    }

    public PdfConformance2 Owner
    {
        get { return owner; }
        set { owner = value; }
    }

    public bool IsEnabled
    {
        get { return enabled; }
        set { enabled = value; }
    }

    public ColorMode2 Resources
    {
        get { return resources; }
        set { resources = value; }
    }

    [IndexerName("Entry")]
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public PdfObject this[ObjectUri key] {
        get {
            if (key == null) {
                throw new Exception(StringResolver.Decode(-75901179));
            }
            // A missing key, or a stored value that is not a PdfObject, gives null.
            return table[key] as PdfObject;
        }
        set {
            if (key == null) {
                throw new Exception(StringResolver.Decode(-75901179));
            }
            modified = true;
            SetKeyed(key, value);
        }
    }

    public PdfObject GetItem(string name)
    {
        if (name == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return this[new ObjectUri(name)];
    }
    public void SetItem(string name, PdfObject value)
    {
        if (name == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (value == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        modified = true;
        SetNamed(name, value);
    }

    public ItemCollection3 GetKeys()
    {
        if (keys == null || modified) {
            keys = new ItemCollection3(table.Keys);
        }
        return keys;
    }

    public ImageFrameCollection GetValues()
    {
        if (values == null || modified) {
            values = new ImageFrameCollection(table.Values);
        }
        return values;
    }

    public int GetCount()
    {
        return table.Count;
    }

    public bool IsResolved
    {
        get { return resolved; }
    }

    public virtual void Dispose()
    {
        if (!disposed) {
            if (table != null) {
                // Each collection's items go through DisposeAll before the reference is dropped;
                // the disposed flag makes any further call do nothing.
                DisposeAll(table.Values);
                table = null;
            }
            if (keys != null) {
                DisposeAll(keys);
                keys = null;
            }
            if (values != null) {
                DisposeAll(values);
                values = null;
            }
            disposed = true;
        }
    }

    public bool ContainsKey(ObjectUri key)
    {
        if (key == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        //---------------------------------------------------------
        return table.Contains(key);
    }

    public bool ContainsName(string name)
    {
        if (name == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Empty names are refused separately from null ones in every name-based method.
        if (name.Length == 0) {
            throw new Exception(StringResolver.Decode(-75891585));
        }
        return table.Contains(ToKey(name));
    }

    /// <summary>
    /// Assigns through the Hashtable indexer, so an existing key is overwritten rather than
    /// rejected, exactly as SetKeyed does.
    /// </summary>
    public void AddItem(ObjectUri key, PdfObject value)
    {
        if (key == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (value == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        //---------------------------------------------------------
        table[key] = value;
        InvalidateCaches();
    }
    public void AddNamedItem(string name, PdfObject value)
    {
        if (name == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (name.Length == 0) {
            throw new Exception(StringResolver.Decode(-75891585));
        }
        if (value == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        //---------------------------------------------------------
        AddItem(ToKey(name), value);
    }

    public void SetKeyed(ObjectUri key, PdfObject value)
    {
        if (key == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (value == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        //---------------------------------------------------------
        table[key] = value;
        InvalidateCaches();
    }
    public void SetNamed(string name, PdfObject value)
    {
        if (name == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (name.Length == 0) {
            throw new Exception(StringResolver.Decode(-75891585));
        }
        if (value == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        //---------------------------------------------------------
        SetKeyed(ToKey(name), value);
    }

    /// <summary>
    /// Removing a key that is not present does nothing and leaves the caches intact.
    /// </summary>
    public void RemoveKey(ObjectUri key)
    {
        if (key == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        //---------------------------------------------------------
        if (!ContainsKey(key)) {
            return;
        }
        table.Remove(key);
        InvalidateCaches();
    }
    public void RemoveNamed(string name)
    {
        if (name == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (name.Length == 0) {
            throw new Exception(StringResolver.Decode(-75891585));
        }
        //---------------------------------------------------------
        if (!ContainsName(name)) {
            return;
        }
        ObjectUri key = ToKey(name);
        if (key == null) {
            return;
        }
        RemoveKey(key);
    }

    public void Clear()
    {
        table.Clear();
        InvalidateCaches();
    }

    private void InvalidateCaches()
    {
        keys = null;
        values = null;
    }

    public void Resolve(PdfWriter writer)
    {
        // resolved is set before the loop, so a second or re-entrant call returns at once.
        if (!resolved) {
            resolved = true;
            // Keys are copied into a fresh list first because SetKeyed below nulls the cached
            // collections. Replacing values keeps the count unchanged, so GetCount stays a valid
            // loop bound.
            ItemCollection3 keyList = new ItemCollection3(GetKeys());
            for (int i = 0; i < GetCount(); i++) {
                ObjectUri key = keyList[i];
                PdfObject value = this[key];
                // Values already wrapped are kept as they are, and a RevisionKey value has the
                // writer's result wrapped in WrappedSource.
                if (!(value is WrappedSource)) {
                    PdfObject written = writer.WriteObject(value);
                    if (value is RevisionKey) {
                        written = new WrappedSource(written);
                    }
                    SetKeyed(key, written);
                }
            }
        }
    }

    /// <summary>
    /// Unlike Dispose, this keeps the table reference and leaves disposed false, so the object
    /// stays usable and can be released again.
    /// </summary>
    public virtual void Release()
    {
        if (table != null) {
            DisposeAll(table.Values);
        }
        if (keys != null) {
            DisposeAll(keys);
            keys = null;
        }
        if (values != null) {
            DisposeAll(values);
            values = null;
        }
    }

    internal virtual void WriteItems(CompressingWriter writer)
    {
        writer.WriteString(StringResolver.Decode(-75751888));
        // Enumeration goes through DictionaryEntryEnumerator, whose items are cast to FormEntry;
        // Hashtable order is unspecified, so entries come out in no fixed order.
        foreach (FormEntry entry in this) {
            entry.GetKey().WriteTo(writer);
            writer.WriteString(StringResolver.Decode(-75665965));
            entry.GetValue().WriteTo(writer);
            writer.WriteString(StringResolver.Decode(-75751888));
        }
    }

    /// <summary>
    /// Each call makes a new ObjectUri, so a name lookup matches only if ObjectUri treats instances
    /// with the same name as equal keys.
    /// </summary>
    protected ObjectUri ToKey(string name)
    {
        return new ObjectUri(name);
    }

    /// <summary>
    /// Works like a foreach loop: it disposes every IDisposable item and then the enumerator
    /// itself, even when an item's Dispose throws.
    /// </summary>
    protected void DisposeAll(IEnumerable items)
    {
        IEnumerator enumerator = items.GetEnumerator();
        try {
            while (enumerator.MoveNext()) {
                object obj = enumerator.Current;
                if (obj is IDisposable) {
                    (obj as IDisposable).Dispose();
                }
            }
        } finally {
            IDisposable disposable = enumerator as IDisposable;
            if (disposable != null) {
                disposable.Dispose();
            }
        }
    }

    private void CreateTable()
    {
        table = new Hashtable();
    }

    public virtual void WriteTo(CompressingWriter writer)
    {
        if (writer == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        //---------------------------------------------------------
        writer.WriteString(StringResolver.Decode(-75578629));
        // An empty table writes only the opening and closing tokens.
        if (GetCount() > 0) {
            WriteItems(writer);
        }
        writer.WriteString(StringResolver.Decode(-75578640));
        writer.WriteString(StringResolver.Decode(-75751888));
    }

    public IEnumerator GetEnumerator()
    {
        return new DictionaryEntryEnumerator(table.GetEnumerator());
    }

    public virtual object Clone()
    {
        // MemberwiseClone shares owner, resources and flags with the original. Only the table is
        // cloned, and shallowly, and the caches are nulled so the copy rebuilds its own.
        NamedObjectTable copy = MemberwiseClone() as NamedObjectTable;
        copy.table = table.Clone() as Hashtable;
        copy.keys = null;
        copy.values = null;
        return copy;
    }
}
