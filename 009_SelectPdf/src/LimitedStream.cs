/*
 * Exposes only a fixed number of bytes from a wrapped stream, counting them down as they are read
 * and throwing EndOfStreamException if the inner stream ends first. Callers can read one byte at a
 * time, in blocks, or take everything left at once with ReadExact or ReadRemaining. All of these
 * paths share the remaining counter. Each one calls ReleaseResources(true) as soon as the counter
 * reaches zero, and the constructor does the same for a zero length.
 */
using System;
using System.IO;

internal sealed class LimitedStream : StreamWrapper
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int originalLength;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int remaining;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private byte[] emptyBuffer = new byte[0];

    internal LimitedStream(Stream stream, int length) : base(stream, length)
    {
        // A negative limit is rejected, so the counter always starts at zero or above.
        if (length < 0) {
            throw new ArgumentException(StringResolver.Decode(-75586170));
        }
        originalLength = length;
        remaining = length;
        if (length == 0) {
            ReleaseResources(true);
        }
    }
    internal int GetRemaining()
    {
        return remaining;
    }
    public override int ReadByte()
    {
        // Once the limit is spent, this returns -1 without touching the inner stream, even if that
        // stream has more data.
        if (remaining == 0) {
            return -1;
        }
        int value = inner.ReadByte();
        if (value < 0) {
            throw new EndOfStreamException(StringResolver.Decode(-75586799));
        }
        remaining = remaining - 1;
        if (remaining == 0) {
            ReleaseResources(true);
        }
        return value;
    }
    public override int Read(byte[] buffer, int offset, int count)
    {
        if (remaining == 0) {
            return 0;
        }
        // For example, a request for 100 bytes with 30 remaining asks the inner stream for at most
        // 30; if it returns 12, then 18 remain.
        int toRead = Math.Min(count, remaining);
        int read = inner.Read(buffer, offset, toRead);
        if (read < 1) {
            throw new EndOfStreamException(StringResolver.Decode(-75586765));
        }
        remaining = remaining - read;
        if (remaining == 0) {
            ReleaseResources(true);
        }
        return read;
    }
    internal void ReadExact(byte[] buffer)
    {
        // The buffer must match what is left exactly: with 16 remaining, only a 16-byte buffer is
        // accepted.
        if (remaining != buffer.Length) {
            throw new ArgumentException(StringResolver.Decode(-75586799));
        }
        remaining = remaining - ReadFully(inner, buffer, 0, buffer.Length);
        if (remaining != 0) {
            throw new EndOfStreamException(StringResolver.Decode(-75586765));
        }
        ReleaseResources(true);
    }
    internal byte[] ReadRemaining()
    {
        // When nothing is left, the same empty array instance is returned on every call.
        if (remaining == 0) {
            return emptyBuffer;
        }
        byte[] data = new byte[remaining];
        remaining = remaining - ReadFully(inner, data, 0, data.Length);
        if (remaining != 0) {
            throw new EndOfStreamException(StringResolver.Decode(-75586765));
        }
        ReleaseResources(true);
        return data;
    }
    /// <summary>
    /// Keeps calling Read until count bytes arrive or the source returns nothing. It returns the
    /// total, and callers compare that with what they asked for.
    /// </summary>
    private int ReadFully(Stream source, byte[] buffer, int offset, int count)
    {
        int read;
        int total = 0;
        for (; total < count; total += read) {
            read = source.Read(buffer, offset + total, count - total);
            if (read < 1) {
                break;
            }
        }
        return total;
    }
}
