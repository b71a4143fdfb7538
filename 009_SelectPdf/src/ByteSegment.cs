/*
 * Keeps a private copy of part of a byte array together with the source it came from.
 */
using System;

internal sealed class ByteSegment : ByteSource2
{
    private readonly ByteSource2 inner;

    private readonly byte[] bytes;

    internal ByteSegment(ByteSource2 inner, byte[] data, int offset, int length)
    {
        if (data == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75933696));
        }
        this.inner = inner;
        // Copies length bytes starting at offset, so later changes to data do not reach the
        // segment.
        bytes = new byte[length];
        Array.Copy(data, offset, bytes, 0, length);
    }

    internal byte[] CopyBytes()
    {
        // Hands out a clone so callers cannot alter the stored bytes.
        return (byte[])bytes.Clone();
    }

    internal ByteSource2 GetInner()
    {
        return inner;
    }
}
