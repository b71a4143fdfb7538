/// <summary>
/// Converts between a byte and its eight bits, least significant first, and tests one bit of an
/// int.
/// </summary>
internal static class BitHelper
{
    internal static bool TestBit(int value, byte bit)
    {
        return (value & (1 << bit)) != 0;
    }

    internal static byte[] ToBits(byte value)
    {
        var ret = new byte[8];
        for (int i = 0; i < 8; i++)
        {
            ret[i] = (byte)(value % 2);
            value /= 2;
        }

        return ret;
    }

    internal static byte FromBits(byte[] bits, int offset, int count)
    {
        byte ret = 0;

        int tp = 1;
        for (int i = 0; i < count; i++)
        {
            // Sums bits[offset+i] times 2^i, so the bits 1,0,1 give 5.
            ret += (byte)(bits[offset + i] * tp);
            tp *= 2;
        }

        return ret;
    }
}
