/*
 * Computes CRC-32 checksums from a lookup table over byte arrays, over a span of a stream read in
 * chunks, or one byte at a time. BuildCrcTable produces such a 256-entry table for any
 * right-shifting polynomial.
 */
using System;

internal sealed class Crc32
{
    private static readonly uint[] crcTable;

    [System.CLSCompliant(false)]
    public static uint ComputeCrc(byte[] data, int offset, int count, uint crc)
    {
        if (data == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75759005));
        }
        // Inverting on entry and exit lets calls chain: pass the previous result as crc, and the
        // answer equals one call over the joined bytes; start with 0.
        crc = ~crc;
        for (int index = offset, end = offset + count; index < end; index++)
        {
            uint entry = crcTable[((int)crc ^ data[index]) & 0xFF];
            crc = (crc >> 8) ^ entry;
        }
        return ~crc;
    }

    [System.CLSCompliant(false)]
    public static uint ComputeStreamCrc(System.IO.Stream stream, int length)
    {
        if (stream == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75758978));
        }
        int remaining;
        uint crc = 0;
        remaining = length;
        int available = (int)(stream.Length - stream.Position);
        // Rejects a negative length or more bytes than remain after the current position; the
        // stream is read from where it stands.
        if (available < length || length < 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75758987));
        }

        int read;
        // Since remaining never exceeds available, each chunk of at most 4096 bytes fits this
        // buffer.
        byte[] buffer = new byte[Math.Min(available, 4096)];
        while (remaining > 0)
        {
            int chunk = Math.Min(remaining, 4096);
            read = stream.Read(buffer, 0, chunk);
            if (read == 0)
            {
                throw new BadArchiveException(StringResolver.Decode(-75759104));
            }
            crc = ComputeCrc(buffer, 0, read, crc);
            remaining -= read;
        }
        return crc;
    }

    [System.CLSCompliant(false)]
    public static uint[] BuildCrcTable(uint polynomial)
    {
        uint[] table = new uint[256];
        for (uint value = 0; value < 256; value++)
        {
            uint entry = value;
            for (uint bit = 8; bit >= 1; bit--)
            {
                if ((entry & 1) != 0)
                {
                    entry = (entry >> 1) ^ polynomial;
                }
                else
                {
                    entry >>= 1;
                }
            }
            table[value] = entry;
        }
        return table;
    }

    internal uint UpdateCrc(uint crc, uint value)
    {
        // A single table step without the inversions of ComputeCrc; value must be below 256 or the
        // index leaves the table.
        return (crc >> 8) ^ crcTable[(crc & 255) ^ value];
    }
}
