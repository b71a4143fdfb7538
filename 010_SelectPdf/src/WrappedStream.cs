/*
 * Adapts a StreamCloser to System.IO.Stream as a forward-only stream. Reads, writes, flushes and
 * disposal are forwarded to the wrapped object. Length, position, seeking and resizing throw
 * NotSupportedException. CanRead and CanWrite both negate the same rlf() call, so they always
 * agree.
 */
using System;

sealed class WrappedStream : global::System.IO.Stream
{
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly StreamCloser inner;
    internal WrappedStream(StreamCloser inner) : base()
    {
        this.inner = inner;
    }
    public override bool CanRead
    {
        get
        {
            return !inner.rlf();
        }
    }
    public override bool CanSeek
    {
        get
        {
            return false;
        }
    }
    public override bool CanWrite
    {
        get
        {
            return !inner.rlf();
        }
    }
    /// <summary>
    /// Only an explicit Dispose (disposing true) forwards to jma. A finalizer call skips it, and
    /// the base disposal always runs afterwards.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
        if (disposing)
        {
            inner.jma();
        }

        base.Dispose(disposing);
    }

    public override void Flush()
    {
        inner.rle();
    }

    public override long Length
    {
        get
        {
            throw new global::System.NotSupportedException();
        }
    }
    public override long Position
    {
        get
        {
            throw new global::System.NotSupportedException();
        }
        set
        {
            throw new global::System.NotSupportedException();
        }
    }
    public override int Read(byte[] buffer, int offset, int count)
    {
        return inner.rko(buffer, offset, count);
    }
    /// <summary>
    /// A one-byte buffer goes through Read so the same forwarding applies. A result of zero or less
    /// means end of stream and returns -1; otherwise the byte comes back as 0 to 255.
    /// </summary>
    public override int ReadByte()
    {
        byte[] buffer = new byte[1];
        if (Read(buffer, 0, 1) <= 0)
        {
            return -1;
        }

        return buffer[0];
    }
    public override long Seek(long offset, global::System.IO.SeekOrigin origin)
    {
        throw new global::System.NotSupportedException();
    }
    public override void SetLength(long value)
    {
        throw new global::System.NotSupportedException();
    }
    public override void Write(byte[] buffer, int offset, int count)
    {
        inner.rkk(buffer, offset, count);
    }

    public override void WriteByte(byte value)
    {
        byte[] buffer = new byte[1];
        buffer[0] = value;
        inner.rkk(buffer, 0, 1);
    }
}
