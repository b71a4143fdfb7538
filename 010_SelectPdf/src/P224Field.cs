/*
 * Arithmetic modulo Prime on 224-bit values held as seven 32-bit words, least significant word
 * first. Double-width products use 14-word arrays. Multiply and Square form the wide product in a
 * temporary from adc.krl and fold it back with Reduce. Most operations end with the same check: if
 * a carry left the top word, or the top word is all ones and a comparison with Prime passes, a
 * fixed correction with 6803 brings the result back into range.
 */
using System;

#pragma warning disable CS1591
#pragma warning disable CS0618
#pragma warning disable CS1573

internal sealed class P224Field
{
    internal static readonly uint[] Prime;
    private static readonly uint[] ExtPrime;
    private static readonly uint[] ExtPrimeInverse;

    public static void AddMod(uint[] x, uint[] y, uint[] z)
    {
        if (adc.krk(x, y, z) != 0 || z[6] == uint.MaxValue && adc.krn(z, Prime))
        {
            BigIntMath.sdp(7, 6803u, z);
        }
    }

    public static void MultiplyWide(uint[] x, uint[] y, uint[] zz)
    {
        if (BigIntMath.sdp(14, x, y, zz) != 0 || zz[13] == uint.MaxValue && BigIntMath.sdx(14, zz, ExtPrime))
        {
            if (BigIntMath.sdp(ExtPrimeInverse.Length, ExtPrimeInverse, zz) != 0)
            {
                BigIntMath.sdr(14, zz, ExtPrimeInverse.Length);
            }
        }
    }

    public static void SubtractMod(uint[] x, uint[] z)
    {
        if (BigIntMath.sdr(7, x, z) != 0 || z[6] == uint.MaxValue && adc.krn(z, Prime))
        {
            BigIntMath.sdp(7, 6803u, z);
        }
    }

    public static uint[] FromBigNumber(BigNumber x)
    {
        uint[] z = BigIntMath.sdp(224, x);
        if (z[6] == uint.MaxValue)
        {
            if (adc.krn(z, Prime))
            {
                adc.krp(Prime, z);
            }
        }
        return z;
    }

    /// <summary>
    /// An even value is simply shifted down. An odd value has Prime added first so the sum is even,
    /// and the carry c from that addition is fed into the shift so the top bit is kept.
    /// </summary>
    public static void Halve(uint[] x, uint[] z)
    {
        if ((x[0] & 1) == 0)
        {
            BigIntMath.sdp(7, x, 0u, z);
        }
        else
        {
            uint c = adc.krk(x, Prime, z);
            BigIntMath.sdq(7, z, c);
        }
    }

    public static void Negate(uint[] x, uint[] z)
    {
        if (FromBytes(x) != 0)
        {
            adc.krn(Prime, Prime, z);
        }
        else
        {
            adc.krn(Prime, x, z);
        }
    }

    /// <summary>
    /// Returns -1 when all seven words are zero and 0 otherwise, without branching on the data.
    /// Folding bit 0 into the shifted value keeps any nonzero d nonzero while clearing its top bit,
    /// so d - 1 is negative only for d = 0.
    /// </summary>
    public static int FromBytes(uint[] x)
    {
        uint d = 0;
        for (int i = 0; i < 7; ++i)
        {
            d |= x[i];
        }
        d = (d >> 1) | (d & 1);
        return (int)(d - 1) >> 31;
    }

    public static void Multiply(uint[] x, uint[] y, uint[] z)
    {
        uint[] tt = adc.krl();
        adc.krm(x, y, tt);
        Reduce(tt, z);
    }

    public static void MultiplyNarrow(uint[] x, uint[] y, uint[] zz)
    {
        if (adc.kro(x, y, zz) != 0 || zz[13] == uint.MaxValue && BigIntMath.sdx(14, zz, ExtPrime))
        {
            if (BigIntMath.sdp(ExtPrimeInverse.Length, ExtPrimeInverse, zz) != 0)
            {
                BigIntMath.sdr(14, zz, ExtPrimeInverse.Length);
            }
        }
    }

    public static void Invert(uint[] x, uint[] z)
    {
        if (FromBytes(x) != 0)
        {
            adc.krn(Prime, Prime, z);
        }
        else
        {
            ModularMath2.gre(Prime, x, z);
        }
    }

    public static void GenerateRandom(RandomSource2 r, uint[] z)
    {
        byte[] bytes = new byte[7 * 4];
        // Draws 28 random bytes, exactly seven words, and repeats until the comparison of z with
        // Prime is nonzero.
        do
        {
            r.NextBytes(bytes);
            ArrayCopy.xyh(bytes, 0, z, 0, 7);
        }
        while (BigIntMath.sdy(7, z, Prime) == 0);
    }

    public static void GenerateNonZero(RandomSource2 r, uint[] z)
    {
        // Repeats while FromBytes reports an all-zero value, so the returned z is never zero.
        do
        {
            GenerateRandom(r, z);
        }
        while (FromBytes(z) != 0);
    }

    public static void Reduce(uint[] xx, uint[] z)
    {
        // Folds the upper seven words of the 14-word value into the lower seven through adc.krk
        // with 6803. The leftover carry cc is folded once more before the final range check.
        ulong cc = adc.krk(6803u, xx, 7, xx, 0, z, 0);
        if (adc.krk(6803u, cc, z, 0) != 0 ||
            z[6] == uint.MaxValue && adc.krn(z, Prime))
        {
            BigIntMath.sdp(7, 6803u, z);
        }
    }

    public static void FromSmall(uint x, uint[] z)
    {
        if ((x != 0 && adc.krk(6803u, x, z, 0) != 0) ||
            (z[6] == uint.MaxValue && adc.krn(z, Prime)))
        {
            BigIntMath.sdp(7, 6803u, z);
        }
    }

    public static void Square(uint[] x, uint[] z)
    {
        uint[] tt = adc.krl();
        adc.kro(x, tt);
        Reduce(tt, z);
    }

    public static void SquareRepeated(uint[] x, int n, uint[] z)
    {
        uint[] tt = adc.krl();
        adc.kro(x, tt);
        Reduce(tt, z);
        // Squares n times in total; any n of 1 or less gives a single squaring. Example: n = 3
        // gives one square before the loop and two inside it.
        while (--n > 0)
        {
            adc.kro(z, tt);
            Reduce(tt, z);
        }
    }

    public static void ModSubtract(uint[] x, uint[] y, uint[] z)
    {
        if (adc.krn(x, y, z) != 0)
        {
            BigIntMath.sdr(7, 6803u, z);
        }
    }

    public static void SubtractWide(uint[] xx, uint[] yy, uint[] zz)
    {
        if (BigIntMath.sdv(14, xx, yy, zz) != 0)
        {
            if (BigIntMath.sdu(ExtPrimeInverse.Length, ExtPrimeInverse, zz) != 0)
            {
                BigIntMath.sdp(14, zz, ExtPrimeInverse.Length);
            }
        }
    }

    public static void Double(uint[] x, uint[] z)
    {
        if (BigIntMath.sdq(7, x, 0u, z) != 0
            || z[6] == uint.MaxValue && adc.krn(z, Prime))
        {
            BigIntMath.sdp(7, 6803u, z);
        }
    }
}
