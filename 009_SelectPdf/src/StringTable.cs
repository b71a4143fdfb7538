/// <summary>
/// Returns the string for an index, reading it from the stream on first request and caching it in
/// an array that Apply sizes by the tag count.
/// </summary>
internal sealed class StringTable : SequenceDecoder {
    private string[] offsets;

    public string this[ushort v] {
        get {
            return LineString(v);
        }
    }

    private string ReadLine(BinaryDataReader2 p, uint offset, int size) {
        BinaryDataReader2 trans = p;
        // Saving and restoring the position keeps the shared reader where the caller left it.
        trans.PushPosition();

        // Stored offsets are relative to GetLimit().
        p.Seek(GetLimit() + offset, System.IO.SeekOrigin.Begin);
        string line = p.ReadString(size);

        p.PopPosition();

        return line;
    }

    private string LineString(int index) {
        if (offsets [index] == null)
            offsets[index] = ReadLine(Fetch(), GetValues()[index], ComputeDelta(index));
        return offsets[index];
    }

    public override void Apply(BinaryDataReader2 p) {
        base.Apply(p);
        // A count of 0 leaves the cache unallocated, so Apply must have set a nonzero count before
        // the indexer is used.
        if (GetTagNumber() == 0)
            return;
        offsets = new string[GetTagNumber()];
    }
}
