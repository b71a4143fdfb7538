/// <summary>
/// Passes reads through from the source stream and writes every byte obtained to the copy stream in
/// the same order. Disposing releases both streams through ListFactory.gjp.
/// </summary>
internal sealed class TeeStream : ads
{
    private readonly System.IO.Stream source;
    private readonly System.IO.Stream copy;
    public TeeStream(System.IO.Stream source, System.IO.Stream copy)
    {
        this.source = source;
        this.copy = copy;
    }
    protected override void Dispose(bool disposing)
    {
        if (disposing)
        {
            ListFactory.gjp(source);
            ListFactory.gjp(copy);
        }
        base.Dispose(disposing);
    }
    public override int Read(byte[] buffer, int offset, int count)
    {
        int read = source.Read(buffer, offset, count);
        // Only the count actually read is copied, so a zero-length read at end of stream writes
        // nothing.
        if (read > 0)
        {
            copy.Write(buffer, offset, read);
        }
        return read;
    }
    public override int ReadByte()
    {
        int value = source.ReadByte();
        // The -1 returned at end of stream is never written to the copy.
        if (value >= 0)
        {
            copy.WriteByte((byte )value);
        }
        return value;
    }
}
