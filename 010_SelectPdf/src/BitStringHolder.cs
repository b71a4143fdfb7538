/*
 * Holds a big integer stored with a bit-length prefix. The stream constructor reads a two-byte
 * big-endian count and then that many bits' worth of bytes. The other constructor accepts a value
 * only if its jjw() is not negative. Encode and WriteBits write the same two-part form back.
 */
using System;

internal sealed class BitStringHolder : Component
{
    private readonly BigNumber data;

    public BitStringHolder(ByteSource source)
    {
        if (source == null)
        {
            throw new ArgumentNullException("in");
        }
        // The two bytes form a 16-bit count that is rounded up to whole bytes, for example 0x01
        // 0x09 gives 265, and (265 + 7) / 8 = 34 bytes.
        byte[] by = new byte[((source.ReadByte() << 8 | source.ReadByte()) + 7) / 8];
        source.ljm(by);
        data = new BigNumber(1, by);
    }

    public BitStringHolder(BigNumber value)
    {
        if (value == null)
        {
            throw new ArgumentNullException("data");
        }
        if (value.jjw() < 0)
        {
            throw new ArgumentException("in", "data");
        }
        data = value;
    }

    public BigNumber GetBits()
    {
        return data;
    }

    public override void Encode(ByteWriter2 writer)
    {
        // The cast to short keeps only the low 16 bits, which matches the two-byte prefix the
        // reading constructor expects.
        writer.hdw((short)data.jjl());
        writer.qeg(data.jjq());
    }

    /// <summary>
    /// Writes the same output as Encode, for a caller that holds a bare BigNumber.
    /// </summary>
    internal static void WriteBits(ByteWriter2 writer, BigNumber value)
    {
        writer.hdw((short)value.jjl());
        writer.qeg(value.jjq());
    }
}
