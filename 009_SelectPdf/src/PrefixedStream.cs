using System;
using System.Diagnostics;
using System.IO;

/// <summary>
/// Stream that hands out a byte read ahead from the inner stream.
/// </summary>
internal sealed class PrefixedStream : StreamWrapper
{
    /// <summary>
    /// Byte read ahead from the inner stream, or -1 at the end.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int next;

    /// <summary>
    /// Whether reads are passed through to the base stream.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Boolean passThrough = true;

    /// <summary>
    /// Creates a new stream over the given stream.
    /// </summary>
    /// <param name="stream"><see cref="T:System.IO.Stream" /> to read from.</param>
    /// <param name="size">Size passed to the base stream.</param>
    internal PrefixedStream(Stream stream, int size) : base(stream,size)
    {
        next = ReadNext();
        CheckEnd();
    }

    /// <summary>
    /// Sets whether reads are passed through.
    /// </summary>
    /// <param name="value">The new setting.</param>
    internal void SetPassThrough(Boolean value)
    {
        passThrough = value;

        if (passThrough)
        {
            CheckEnd();
        }
    }

    /// <summary>
    /// Checks for the end marker.
    /// </summary>
    /// <returns>Whether the end was reached.</returns>
    private Boolean CheckEnd()
    {
        if (next == 0)
        {
            // The end marker must be followed by a zero byte.
            if (ReadNext() != 0)
            {
                throw new IOException(StringResolver.Decode(-75586543));
            }

            next = -1;
            ReleaseResources(true);
            return true;
        }
        return next < 0;
    }

    /// <summary>
    /// Reads bytes, starting with the byte read ahead.
    /// </summary>
    /// <param name="buffer">Buffer to fill.</param>
    /// <param name="offset">Offset in the buffer.</param>
    /// <param name="count">Number of bytes to read.</param>
    public override int Read(byte[] buffer, int offset, int count)
    {
        if (passThrough || count <= 1)
        {
            return base.Read(buffer, offset, count);
        }

        if (next < 0)
        {
            return 0;
        }

        int i = aqbiRead(buffer, offset, count);
        if (i <= 0)
        {
            throw new EndOfStreamException();
        }

        buffer[offset] = (byte)next;

        next = ReadNext();
        return i + 1;
    }

    private int aqbiRead(byte[] buffer, int offset, int count)
    {
        return inner.Read(buffer, offset + 1, count - 1);
    }

    /// <summary>
    /// Reads the byte read ahead and reads the following one.
    /// </summary>
    /// <returns>The byte, or -1 at the end.</returns>
    public override int ReadByte()
    {
        if (passThrough && CheckEnd())
        {
            return -1;
        }

        int i = next;
        next = ReadNext();
        return i;
    }

    /// <summary>
    /// Reads one byte from the inner stream.
    /// </summary>
    private int ReadNext()
    {
        int i = inner.ReadByte();
        if (i < 0)
        {
            throw new EndOfStreamException();
        }
        return i;
    }
}
