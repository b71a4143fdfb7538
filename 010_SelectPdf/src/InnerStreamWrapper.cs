/*
 * Base for write-side streams layered over another stream. Subclasses define Write and Finish.
 * Reads, seeking, length and position pass straight to innerStream. Disposal calls Finish and then
 * disposes innerStream, so the wrapper owns the inner stream's lifetime.
 */
using System.Diagnostics;
using System.IO;

public abstract class InnerStreamWrapper : Stream
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    protected internal Stream innerStream;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private byte[] singleByte = new byte[1];

    public abstract override void Write(byte[] buffer, int offset, int count);

    public abstract void Finish();

    protected internal InnerStreamWrapper(Stream innerStream)
    {
        this.innerStream = innerStream;
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing)
        {
            // Finish runs while innerStream is still open, so its last output can still reach it.
            // A finalizer call with disposing false skips both steps.
            try
            {
                Finish();
            }
            finally
            {
                innerStream.Dispose();
            }
        }
        base.Dispose(disposing);
    }

    public override void Flush()
    {
        innerStream.Flush();
    }

    public virtual void WriteBytes(byte[] data)
    {
        Write(data, 0, data.Length);
    }

    public virtual void WriteSingleByte(int value)
    {
        // Only the low 8 bits are kept; for example, 0x1FF writes 0xFF.
        singleByte[0] = (byte)value;
        Write(singleByte, 0, 1);
    }

    public override long Seek(long offset, SeekOrigin origin)
    {
        // Seek, SetLength and Position act on innerStream directly, without passing through Write
        // or Finish.
        return innerStream.Seek(offset, origin);
    }

    public override void SetLength(long value)
    {
        innerStream.SetLength(value);
    }

    public override int Read(byte[] buffer, int offset, int count)
    {
        return innerStream.Read(buffer, offset, count);
    }

    public override bool CanRead
    {
        get { return innerStream.CanRead; }
    }

    public override bool CanSeek
    {
        get { return innerStream.CanSeek; }
    }

    public override bool CanWrite
    {
        get { return innerStream.CanWrite; }
    }

    public override long Length
    {
        get { return innerStream.Length; }
    }

    public override long Position
    {
        get { return innerStream.Position; }
        set { innerStream.Position = value; }
    }
}
