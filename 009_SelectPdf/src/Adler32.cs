/// <summary>
/// Computes the Adler-32 checksum over a slice of bytes, continuing from a previous value so that
/// data can be fed in pieces.
/// </summary>
internal sealed class Adler32
{
    /// <summary>
    /// At most 5552 bytes are summed between reductions, the largest count for which sum2 cannot
    /// exceed 32 bits.
    /// </summary>
    const int NMAX = 5552;

    const long BASE = 65521L;

    internal long Update(long adler1, byte[] s2, int offset, int len)
    {
        // A null array returns 1, the starting checksum, and ignores adler1.
        if (s2 == null)
        {
            return 1;
        }

        // The low half is the byte sum and the high half is the sum of those sums.
        long sum1 = adler1 & 0xffff;
        long sum2 = (adler1 >> 16) & 0xffff;

        while (len > 0)
        {
            int n = len < NMAX ? len : NMAX;
            len -= n;

            // Sixteen bytes are summed per pass, and the remainder loop finishes the block.
            for (; n >= 16; n -= 16)
            {
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
                sum1 += (s2[offset++] & 0xff);
                sum2 += sum1;
            }

            if (n != 0)
            {
                do
                {
                    sum1 += (s2[offset++] & 0xff);
                    sum2 += sum1;
                }
                while (--n != 0);
            }

            sum1 %= BASE;
            sum2 %= BASE;
        }

        // Starting from 1, the single byte 97 gives sums of 98 and 98, so the result is
        // 0x00620062; a zero len returns adler1 masked to its two halves.
        return sum2 << 16 | sum1;
    }
}
