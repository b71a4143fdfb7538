/// <summary>
/// Takes a byte from the inherited reader, finds the matching ScriptEntryList entry for it, and
/// lets that entry build the result from this reader.
/// </summary>
internal sealed class ResolvedObject : ByteReader2
{
    private readonly ScriptEntryList entries;

    public ResolvedObject(byte[] data, ScriptEntryList entries) : base(data)
    {
        this.entries = entries;
    }

    public object Resolve()
    {
        byte item = __nfeff59a10fd578a8d682374e(0);
        return entries.FindMatch(item).__n571666f6911a6b258aaf354b(this);
    }
}
