/*
 * Wraps a stream so that a reader can put back one byte, which the next ReadByte or Read returns
 * before the inner stream is touched. Every other member forwards to InnerStream, so Seek,
 * Position and Length take no account of a byte that is waiting. A pushedByte of -1 means nothing
 * is waiting.
 */
using System.Diagnostics;
using System.IO;

internal sealed class PushBackStream : Stream
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int pushedByte = -1;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal Stream InnerStream;
    internal PushBackStream(Stream stream)
    {
        this.InnerStream = stream;
    }
    public override int ReadByte()
    {
        if (this.pushedByte != -1)
        {
            int result = this.pushedByte;
            this.pushedByte = -1;
            return result;
        }
        return this.InnerStream.ReadByte();
    }
    public override int Read(byte[] buffer, int offset, int count)
    {
        // With a byte waiting, only that one byte is returned even when count is larger, so
        // callers must loop; a count of 0 leaves the byte waiting.
        if (this.pushedByte != -1 && count > 0)
        {
            buffer[offset] = (byte)this.pushedByte;
            this.pushedByte = -1;
            return 1;
        }
        return this.InnerStream.Read(buffer, offset, count);
    }
    public void PushByte(int value)
    {
        // Masking keeps the stored value in 0..255, so it can never match the -1 marker, and
        // PushByte(-1) stores 255. A second push before a read replaces the first.
        this.pushedByte = (value & 255);
    }

    public override bool CanRead
    {
        get
        {
            return this.InnerStream.CanRead;
        }
    }
    public override bool CanSeek
    {
        get
        {
            return this.InnerStream.CanSeek;
        }
    }
    public override bool CanWrite
    {
        get
        {
            return this.InnerStream.CanWrite;
        }
    }
    public override long Length
    {
        get
        {
            return this.InnerStream.Length;
        }
    }
    public override long Position
    {
        get
        {
            return this.InnerStream.Position;
        }
        set
        {
            this.InnerStream.Position = value;
        }
    }
    public override void Close()
    {
        this.InnerStream.Close();
    }
    public override void Flush()
    {
        this.InnerStream.Flush();
    }
    public override long Seek(long offset, SeekOrigin origin)
    {
        return this.InnerStream.Seek(offset, origin);
    }
    public override void SetLength(long value)
    {
        this.InnerStream.SetLength(value);
    }
    public override void Write(byte[] buffer, int offset, int count)
    {
        this.InnerStream.Write(buffer, offset, count);
    }
    public override void WriteByte(byte value)
    {
        this.InnerStream.WriteByte(value);
    }
}
