/*
 * Holds a non-empty string key together with four required objects, and supports deep copying. The
 * constructor rejects a null or empty key, or any null object, with a plain Exception. Paired
 * getter and setter methods then expose each value. Clone copies the entry and replaces each of
 * the four objects with that object's own Clone.
 */
using System;

internal sealed class CacheEntry
    : ICloneable
{
    public CacheEntry(string key, PdfArray data, NamedAction tags, NamedAttribute meta, PdfElement2 options)
    {
        // The key is checked for null before its Length is read. All null checks share one
        // message, and the empty-key check has its own.
        if (key == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (key.Length == 0)
        {
            throw new Exception(StringResolver.Decode(-75891585));
        }
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (tags == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (meta == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (options == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        _key = key;
        _data = data;
        _tags = tags;
        _meta = meta;
        _options = options;
    }

    public PdfArray Data()
    {
        return _data;
    }

    public void Data(PdfArray data)
    {
        // Assigns only when a different instance is passed. Unlike the constructor, none of the
        // setters rejects null.
        if (!(System.Object.ReferenceEquals(_data, data))) { _data = data; }
    }

    public string Key()
    {
        return _key;
    }

    public void Key(string key)
    {
        // Compares by string value, so an equal key held in a different instance is not stored.
        if (_key != key) { _key = key; }
    }

    public PdfElement2 Options()
    {
        return _options;
    }

    public void Options(PdfElement2 options)
    {
        if (!(System.Object.ReferenceEquals(_options, options))) { _options = options; }
    }

    public NamedAction Tags()
    {
        return _tags;
    }

    public void Tags(NamedAction tags)
    {
        if (!(System.Object.ReferenceEquals(_tags, tags))) { _tags = tags; }
    }

    internal NamedAttribute Meta()
    {
        return _meta;
    }

    internal void Meta(NamedAttribute meta)
    {
        if (!(System.Object.ReferenceEquals(_meta, meta))) { _meta = meta; }
    }

    public object Clone()
    {
        // MemberwiseClone copies the key reference, which is enough for an immutable string. The
        // other four fields are replaced with clones, so each must be non-null. The as cast yields
        // null if a Clone returns another type.
        CacheEntry selfClone = this.MemberwiseClone() as CacheEntry;
        selfClone._data = _data.Clone() as PdfArray;
        selfClone._tags = _tags.Clone() as NamedAction;
        selfClone._meta = _meta.Clone() as NamedAttribute;
        selfClone._options = _options.Clone() as PdfElement2;
        return selfClone;
    }
    /// <summary>
    /// These fields are hidden from debugger variable windows, so read them through the accessor
    /// methods.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfArray _data;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string _key;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfElement2 _options;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private NamedAction _tags;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private NamedAttribute _meta;
}
