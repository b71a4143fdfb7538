/// <summary>
/// Carries a data array together with a tag, flags, kind and length, each reached by a get and set
/// pair that stores the value as given. Being a struct, it is copied on assignment, so setting a
/// field on a copy leaves the original unchanged, though both copies share the same data array.
/// Nothing ties the stored length to the array's size.
/// </summary>
internal struct ChunkHeader
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    byte[] m_data;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    byte m_tag;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    byte m_flags;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    byte m_kind;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    uint m_length;

    internal byte[] GetData()
    {
        return this.m_data;
    }

    internal void SetData(byte[] value)
    {
        this.m_data = value;
    }

    internal byte GetTag()
    {
        return this.m_tag;
    }

    internal void SetTag(byte value)
    {
        this.m_tag = value;
    }

    internal byte GetFlags()
    {
        return this.m_flags;
    }

    internal void SetFlags(byte value)
    {
        this.m_flags = value;
    }

    internal byte GetKind()
    {
        return this.m_kind;
    }

    internal void SetKind(byte value)
    {
        this.m_kind = value;
    }

    internal uint GetLength()
    {
        return this.m_length;
    }

    internal void SetLength(uint value)
    {
        this.m_length = value;
    }
}
