/// <summary>
/// Reads bits one at a time, most significant first, from a ByteSource. buffer holds the current
/// byte and bitIndex the next bit to return, with -1 meaning a new byte is needed. After a 0xFF
/// byte, the next byte starts at bit 6, so its top bit is skipped.
/// </summary>
internal sealed class BitReader2 {

    internal ByteSource source;
    internal int buffer;
    internal int bitIndex = -1;

    public BitReader2(ByteSource a) {
        source = a;
    }

    public int ReadBit() {
        if (bitIndex < 0) {
            if ((buffer & 255) != 255) {
                buffer = source.ReadByte();
                bitIndex = 7;
            }
            else {
                buffer = source.ReadByte();
                bitIndex = 6;
            }
        }

        // For example, buffer 0xB4 (10110100) at bitIndex 7 returns 1 and leaves bitIndex at 6.
        return (buffer >> bitIndex--) & 1;
    }

    public bool HasMoreData() {
        if (bitIndex < 0 && (buffer & 255) == 255) {
            buffer = source.ReadByte();
            bitIndex = 6;
        }

        // Reports more data when the unread low bits differ from the same number of low bits of 85
        // (01010101); with bitIndex 2, the mask is 7 and the bits are compared with 85 >> 5 = 2.
        if (bitIndex >= 0 && (buffer & ((1 << (bitIndex + 1)) - 1)) != (85 >> (7 - bitIndex))) {
            return true;
        }

        if (buffer != -1) {
            if (buffer == 255 && bitIndex == 0) {
                if ((source.ReadByte() & 255) >= 128) {
                    return true;
                }
            }
            else if (source.ReadByte() != -1) {
                return true;
            }
        }

        return false;
    }

    internal void Reset() {
        buffer = 0;
        bitIndex = -1;
    }

    internal void Fill(byte[] a, int c, int e) {
        source.SetData(a, c, e);
        buffer = 0;
        bitIndex = -1;
    }
}
