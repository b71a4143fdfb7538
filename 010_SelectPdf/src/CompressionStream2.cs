/*
 * Presents a zlib engine as a write-only Stream. Each Write hands the caller's bytes to the
 * engine, which compresses or decompresses them depending on which constructor was used. Every
 * chunk the engine produces goes straight to the wrapped stream through one reused 512-byte
 * buffer. Reading, seeking and Length all throw NotSupportedException. Writes use the mode set by
 * SetFlushMode. FinishOutput then drains the engine with mode 4 and flushes the wrapped stream.
 * ReleaseZStream ends and drops the engine, so it must come last, because every other engine call
 * needs zStream.
 */
using System;
using System.IO;
using System.Diagnostics;
internal sealed class CompressionStream2 : Stream
{
    /// <summary>
    /// Mode passed to every Deflate or Inflate call made from Write; it stays 0 until SetFlushMode
    /// changes it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    protected int flushMode;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    protected bool compressing;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    protected Stream baseStream;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    protected bool finished;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    protected DeflateStream zStream = new DeflateStream();
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    protected byte[] outputBuffer = new byte[512];
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    protected byte[] singleByteBuffer = new byte[1];
    public CompressionStream2(Stream stream)
    {
        this.baseStream = stream;
        this.zStream.InitInflate();
        this.compressing = false;
    }

    public CompressionStream2(Stream stream, int level, bool noWrap)
    {
        this.baseStream = stream;
        this.zStream.InitDeflateNoWrap(level, noWrap);
        this.compressing = true;
    }

    public sealed override bool CanRead
    {
        get
        {
            return false;
        }
    }

    public sealed override bool CanSeek
    {
        get
        {
            return false;
        }
    }

    public sealed override bool CanWrite
    {
        get
        {
            return !this.finished;
        }
    }

    public void ReleaseZStream()
    {
        if (this.zStream == null)
        {
            return;
        }

        // The end call must match the direction chosen in the constructor before the engine is
        // released. Nulling the field makes any later call here return early.
        if (this.compressing)
        {
            this.zStream.EndDeflate();
        }
        else
        {
            this.zStream.EndInflate();
        }

        this.zStream.Release();
        this.zStream = null;
    }

    public void FinishOutput()
    {
        do
        {
            this.zStream.OutputBuffer = this.outputBuffer;
            this.zStream.OutputOffset = 0;
            this.zStream.AvailableOutput = this.outputBuffer.Length;
            // Unlike Write, this accepts status 1 as well as 0. Any other status throws with the
            // engine's Message appended.
            int status = this.compressing ? this.zStream.Deflate(4) : this.zStream.Inflate(4);
            if (status != 1 && status != 0)
            {
                throw new IOException((this.compressing ? StringTable.GetString(-1703357723) : StringTable.GetString(-1703357714)) + StringTable.GetString(-1703357700) + this.zStream.Message);
            }

            int count = this.outputBuffer.Length - this.zStream.AvailableOutput;
            if (count > 0)
            {
                this.baseStream.Write(this.outputBuffer, 0, count);
            }
        }
        while (this.zStream.AvailableInput > 0 || this.zStream.AvailableOutput == 0);
        this.Flush();
    }

    public override void Flush()
    {
        this.baseStream.Flush();
    }

    public int GetFlushMode()
    {
        return this.flushMode;
    }

    public void SetFlushMode(int mode)
    {
        this.flushMode = mode;
    }

    public sealed override long Length
    {
        get
        {
            throw new NotSupportedException();
        }
    }

    public sealed override long Position
    {
        get
        {
            throw new NotSupportedException();
        }

        set
        {
            throw new NotSupportedException();
        }
    }

    public sealed override int Read(byte[] buffer, int offset, int count)
    {
        throw new NotSupportedException();
    }

    public sealed override long Seek(long offset, SeekOrigin origin)
    {
        throw new NotSupportedException();
    }

    public sealed override void SetLength(long value)
    {
        throw new NotSupportedException();
    }

    public long GetTotalIn()
    {
        return this.zStream.TotalInBytes;
    }

    public long GetTotalOut()
    {
        return this.zStream.TotalOutBytes;
    }

    public override void Write(byte[] buffer, int offset, int count)
    {
        if (count == 0)
        {
            return;
        }

        // The caller's array is handed to the engine with its offset and count. A zero count
        // returned early above, so the engine never runs on empty input.
        this.zStream.InputBuffer = buffer;
        this.zStream.InputOffset = offset;
        this.zStream.AvailableInput = count;
        // A pass that fills all 512 bytes runs again. For example, 1200 bytes of output come out
        // as 512, 512 and 176, and the loop stops after the third pass because 336 bytes of room
        // were left and no input remains.
        do
        {
            this.zStream.OutputBuffer = this.outputBuffer;
            this.zStream.OutputOffset = 0;
            this.zStream.AvailableOutput = this.outputBuffer.Length;
            // Only status 0 counts as success during a write; anything else throws.
            if ((this.compressing ? this.zStream.Deflate(this.flushMode) : this.zStream.Inflate(this.flushMode)) != 0)
            {
                throw new IOException((this.compressing ? StringTable.GetString(-1703357723) : StringTable.GetString(-1703357714)) + StringTable.GetString(-1703357700) + this.zStream.Message);
            }

            this.baseStream.Write(this.outputBuffer, 0, this.outputBuffer.Length - this.zStream.AvailableOutput);
        }
        while (this.zStream.AvailableInput > 0 || this.zStream.AvailableOutput == 0);
    }

    public override void WriteByte(byte value)
    {
        // The shared one-byte array avoids an allocation on every call.
        this.singleByteBuffer[0] = value;
        this.Write(this.singleByteBuffer, 0, 1);
    }
}
