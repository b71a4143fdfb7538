/// <summary>
/// Base for dictionary records that add their own type, length and name entries before writing. The
/// type entry goes in at construction, while length and name are added in WriteTo. Each entry is
/// added only when no entry under that key exists yet, so any entry a subclass set earlier is kept.
/// </summary>
internal abstract class RecordBase : NamedObjectTable {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ObjectUri name;
    protected abstract int GetLength();
    public RecordBase() {
        AddTypeEntry();
    }
    protected internal ObjectUri EnsureDictionary() {
        if (name == null) {
            name = new ObjectUri();
        }
        return name;
    }
    protected internal string GetName() {
        if (name == null) {
            return null;
        }
        return name.GetPath();
    }
    protected internal void SetName(string value) {
        // Replaces the stored name only when none exists or its path differs, so setting the same
        // value again keeps the current object.
        if (name == null || name.GetPath() != value) {
            name = new ObjectUri(value);
        }
    }
    public override void WriteTo(CompressingWriter writer) {
        if (writer == null) {
            throw new System.Exception(StringResolver.Decode(-75901133));
        }
        // GetLength runs here, at write time, not at construction. A null writer throws before any
        // entry is added.
        AddLengthEntry();
        AddDictionaryEntry();
        base.WriteTo(writer);
    }
    protected virtual void AddLengthEntry() {
        if (!ContainsName(StringResolver.Decode(-75622443))) {
            FixedValue length = new FixedValue((long)GetLength());
            AddNamedItem(StringResolver.Decode(-75622443), length);
        }
    }
    protected virtual void AddDictionaryEntry() {
        // EnsureDictionary creates the name on demand, so the second test never fails and the
        // entry is always added unless one is already present.
        if (!ContainsName(StringResolver.Decode(-75528125)) && EnsureDictionary() != null) {
            AddNamedItem(StringResolver.Decode(-75528125), EnsureDictionary());
        }
    }
    private void AddTypeEntry() {
        if (!ContainsName(StringResolver.Decode(-75527449))) {
            ObjectUri type = new ObjectUri(StringResolver.Decode(-75622437));
            AddNamedItem(StringResolver.Decode(-75527449), type);
        }
    }
}
