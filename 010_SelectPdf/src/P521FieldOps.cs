/// <summary>
/// Implements arithmetic in the field of integers modulo the P-521 prime 2^521 − 1. Each element is
/// a uint[17] with sixteen full 32-bit words and the top 9 bits in word 16, which is why 511 (2^9 −
/// 1) appears as the top-word limit throughout. Multiplication and squaring first form a 33-word
/// product through MultiplyRaw or SquareRaw, then fold it back to 17 words with ModReduceWide.
/// Because 2^521 ≡ 1 mod p, bits above position 521 are added onto the low bits rather than divided
/// out.
/// </summary>
internal sealed class P521FieldOps
{
    /// <summary>
    /// The modulus in the same 17-word layout as an element; the comparisons below keep results
    /// under it.
    /// </summary>
    internal static readonly uint[] PrimeModulus;

    public static void ModAdd(uint[] x, uint[] y, uint[] z)
    {
        uint c = BigIntMath.sdp(16, x, y, z) + x[16] + y[16];
        // A top word above 511, or exactly 511 when sdw holds for z against PrimeModulus, means
        // the sum has reached the prime. It is folded by adding what sds returns and masking back
        // to 9 bits.
        if (c > 511u || (c == 511u && BigIntMath.sdw(16, z, PrimeModulus)))
        {
            c += BigIntMath.sds(16, z);
            c &= 511u;
        }
        z[16] = c;
    }

    public static void ModAddAssign(uint[] x, uint[] z)
    {
        uint c = BigIntMath.sdr(16, x, z) + x[16];
        if (c > 511u || (c == 511u && BigIntMath.sdw(16, z, PrimeModulus)))
        {
            c += BigIntMath.sds(16, z);
            c &= 511u;
        }
        z[16] = c;
    }

    public static uint[] DecodeElement(BigNumber x)
    {
        uint[] z = BigIntMath.sdp(521, x);
        // A 521-bit input can still equal or exceed the prime, so it is brought into range once
        // here.
        if (BigIntMath.sdw(17, z, PrimeModulus))
        {
            BigIntMath.sdt(17, z);
        }
        return z;
    }

    public static void ModHalve(uint[] x, uint[] z)
    {
        uint x16 = x[16];
        uint c = BigIntMath.sdp(16, x, x16, z);
        // The halved top word takes x16's upper bits plus the bits in c shifted down by 23, which
        // is 32 − 9.
        z[16] = x16 >> 1 | c >> 23;
    }

    public static void ModNegate(uint[] x, uint[] z)
    {
        // A zero input is passed on with PrimeModulus in place of x, so zero stays zero.
        if (IsZero(x) != 0)
        {
            BigIntMath.sdv(17, PrimeModulus, PrimeModulus, z);
        }
        else
        {
            BigIntMath.sdv(17, PrimeModulus, x, z);
        }
    }

    public static int IsZero(uint[] x)
    {
        uint d = 0u;
        for (int i = 0; i < 17; i++)
        {
            d |= x[i];
        }
        // Clears the sign bit but keeps d nonzero, so d − 1 is negative only for d = 0. For d =
        // 0x80000000, d becomes 0x40000000, and (d − 1) >> 31 gives 0.
        d = d >> 1 | d & 1u;
        return ((int)d - 1) >> 31;
    }

    public static void ModMultiply(uint[] x, uint[] y, uint[] z)
    {
        uint[] tt = BigIntMath.sdp(33);
        MultiplyRaw(x, y, tt);
        ModReduceWide(tt, z);
    }

    public static void ModInvert(uint[] x, uint[] z)
    {
        // A zero input is passed on with PrimeModulus in place of x.
        if (IsZero(x) != 0)
        {
            BigIntMath.sdv(17, PrimeModulus, PrimeModulus, z);
        }
        else
        {
            ModularMath2.gre(PrimeModulus, x, z);
        }
    }

    public static void RandomElement(RandomSource2 random, uint[] z)
    {
        // 68 bytes fill exactly 17 words.
        byte[] bytes = new byte[68];
        do
        {
            random.NextBytes(bytes);
            ArrayCopy.xyh(bytes, 0, z, 0, 17);
            // Keeps 9 bits so the candidate is below 2^521. The loop then retries while sdy on z
            // and PrimeModulus returns 0.
            z[16] &= 511u;
        }
        while (BigIntMath.sdy(17, z, PrimeModulus) == 0);
    }

    public static void RandomNonZeroElement(RandomSource2 random, uint[] z)
    {
        // Repeats until IsZero reports a nonzero draw.
        do
        {
            RandomElement(random, z);
        }
        while (IsZero(z) != 0);
    }

    public static void ModReduceWide(uint[] xx, uint[] z)
    {
        uint xx32 = xx[32];
        uint c = BigIntMath.sdp(16, xx, 16, 9, xx32, z, 0) >> 23;
        c += xx32 >> 9;
        c += BigIntMath.sdp(16, xx, z);
        if (c > 511u || (c == 511u && BigIntMath.sdw(16, z, PrimeModulus)))
        {
            c += BigIntMath.sds(16, z);
            c &= 511u;
        }
        z[16] = c;
    }

    public static void ReduceTopBits(uint[] z)
    {
        uint z16 = z[16];
        // Moves the bits above 9 in the top word down into the low words, then applies the same
        // final wrap as the additions.
        uint c = BigIntMath.sdq(16, z16 >> 9, z) + (z16 & 511u);
        if (c > 511u || (c == 511u && BigIntMath.sdw(16, z, PrimeModulus)))
        {
            c += BigIntMath.sds(16, z);
            c &= 511u;
        }
        z[16] = c;
    }

    public static void ModSquare(uint[] x, uint[] z)
    {
        uint[] tt = BigIntMath.sdp(33);
        SquareRaw(x, tt);
        ModReduceWide(tt, z);
    }

    /// <summary>
    /// Squares n times, so z = x^(2^n). For example, n = 3 gives x^8. Any n ≤ 1 still squares once.
    /// </summary>
    public static void ModPow(uint[] x, int n, uint[] z)
    {
        uint[] tt = BigIntMath.sdp(33);
        SquareRaw(x, tt);
        ModReduceWide(tt, z);
        while (--n > 0)
        {
            SquareRaw(z, tt);
            ModReduceWide(tt, z);
        }
    }

    public static void ModSubtract(uint[] x, uint[] y, uint[] z)
    {
        int c = BigIntMath.sdv(16, x, y, z) + (int)(x[16] - y[16]);
        // A negative c is a borrow below zero. It is folded back using sdq's result and kept to 9
        // bits.
        if (c < 0)
        {
            c += BigIntMath.sdq(16, z);
            c &= 511;
        }
        z[16] = (uint)c;
    }

    public static void ModDouble(uint[] x, uint[] z)
    {
        uint x16 = x[16];
        uint c = BigIntMath.sdq(16, x, x16 << 23, z) | x16 << 1;
        z[16] = c & 511u;
    }

    protected static void MultiplyRaw(uint[] x, uint[] y, uint[] zz)
    {
        Multiplier.uht(x, y, zz);
        uint x16 = x[16];
        uint y16 = y[16];
        // Both top words are below 2^9, so x16·y16 is below 2^18 and fits in zz[32] together with
        // the cross terms.
        zz[32] = BigIntMath.sdp(16, x16, y, y16, x, zz, 16) + x16 * y16;
    }

    protected static void SquareRaw(uint[] x, uint[] zz)
    {
        Multiplier.uht(x, zz);
        uint x16 = x[16];
        // In a square the cross term between the top word and the rest occurs twice, hence x16 <<
        // 1.
        zz[32] = BigIntMath.sdq(16, x16 << 1, x, 0, zz, 16) + x16 * x16;
    }
}
