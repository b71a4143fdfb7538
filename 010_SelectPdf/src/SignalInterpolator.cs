/*
 * Combines a field element with a big-number exponent using a precomputed table of positive and
 * negative entries and a list of packed signed digits. The digits are processed from the last
 * entry in the list to the first. After each table step, the fgz(int) step is applied as many
 * times as the digit's count field says.
 */
using System;

sealed class SignalInterpolator
    : InterpolatorBase
{
    protected override FieldElement2 Interpolate(FieldElement2 element, BigNumber exponent)
    {
        int logSize = MathUtil.uxe(exponent.jjl());

        SlotTable table = MathUtil.uxe(element, logSize, true);
        FieldElement2[] pos = table.GetPrimaryItems();
        FieldElement2[] neg = table.GetSecondaryItems();
        int n = table.GetLimit();

        // Each entry packs a signed digit in its high 16 bits and a count in its low 16 bits. For
        // example, 0x00030002 gives b = 3 and e = 2.
        int[] bases = MathUtil.uxe(n, exponent);

        // This starting value is the result when the digit list is empty.
        FieldElement2 result = element.rwu().fml();

        int len = bases.Length;

        int rowPos;

        if (len > 1)
        {
            int base_ = bases[--len];
            int b = base_ >> 16;
            int e = base_ & ushort.MaxValue;

            int bAbs = System.Math.Abs(b);
            FieldElement2[] ms = (b < 0) ? neg : pos;

            // A small leading digit is rebuilt from two table entries, and e is reduced by the low
            // bits this covers. Otherwise the digit is read directly.
            if (bAbs * 4 < (1 << n))
            {
                int high = 32 - BitMath.CountLeadingZeros(bAbs);
                int low = n - high;

                int mask = bAbs ^ (1 << (high - 1));

                rowPos = ((1 << (n - 1)) - 1) >> 1;
                int rowNeg = ((mask << low) + 1) >> 1;

                result = ms[rowPos].fgz(ms[rowNeg]);
                e -= low;
            }
            else
            {
                // Entries are looked up at half the digit's magnitude, so digit 5 reads index 2. A
                // negative digit uses the secondary array.
                result = ms[bAbs >> 1];
            }

            result = result.fgz(e);
        }

        while (len > 0)
        {
            int base_ = bases[--len];

            int b = base_ >> 16;
            int e = base_ & ushort.MaxValue;
            int bAbs = System.Math.Abs(b);
            FieldElement2[] ms = (b < 0) ? neg : pos;

            rowPos = bAbs >> 1;

            // Every digit after the first is combined into the running result with fhb before its
            // count is applied.
            result = result.fhb(ms[rowPos]);

            result = result.fgz(e);
        }

        return result;
    }
}
