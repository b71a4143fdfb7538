/// <summary>
/// Holds an index, a length, an unsigned offset and a WorkState source behind get and set methods,
/// with no validation or link between them.
/// </summary>
internal sealed class SeekState
{
    private int index;
    private int length;
    /// <summary>
    /// Unsigned, so unlike index and length it cannot be negative.
    /// </summary>
    private uint offset;
    private WorkState source;

    internal int GetIndex()
    {
        return this.index;
    }

    internal void SetIndex(int value)
    {
        this.index = value;
    }

    internal int GetLength()
    {
        return this.length;
    }

    internal void SetLength(int value)
    {
        this.length = value;
    }

    internal uint GetOffset()
    {
        return this.offset;
    }

    internal void SetOffset(uint value)
    {
        this.offset = value;
    }

    internal WorkState GetSource()
    {
        return this.source;
    }

    internal void SetSource(WorkState value)
    {
        this.source = value;
    }
}
