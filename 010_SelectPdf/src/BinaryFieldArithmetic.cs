/*
 * Implements arithmetic on 233-bit field elements held as four 64-bit words. Addition is word-wise
 * XOR. Products and squares first go into eight-word scratch buffers, and ReduceModulus then folds
 * them back to four words modulo x^233 + x^74 + 1. KaratsubaMultiply repacks operands into 59-bit
 * limbs, gathers nine limb products from AccumulateProduct and spreads the result back to 64-bit
 * words. The XorInto variants skip reduction, so several terms can be summed and reduced once.
 */
#pragma warning disable
using System;

internal sealed class BinaryFieldArithmetic
{
    /// <summary>
    /// Field addition is carry-free XOR. Each word is read before it is written at the same index,
    /// so z may be the same array as x or y.
    /// </summary>
    public static void AddElements(ulong[] x, ulong[] y, ulong[] z)
    {
        ulong[] result = z;
        for (int i = 0; i < 4; ++i)
        {
            result[i] = x[i] ^ y[i];
        }
    }

    public static void AddWideElements(ulong[] xx, ulong[] yy, ulong[] zz)
    {
        ulong[] result = zz;
        for (int i = 0; i < 8; ++i)
        {
            result[i] = xx[i] ^ yy[i];
        }
    }

    /// <summary>
    /// Flipping bit 0 adds the constant 1, so z becomes x + 1; the other words are copied
    /// unchanged.
    /// </summary>
    public static void CopyWithUnitTerm(ulong[] x, ulong[] z)
    {
        ulong[] result = z;
        result[0] = x[0] ^ 1UL;
        z[1] = x[1];
        z[2] = x[2];
        z[3] = x[3];
    }

    private static void AddInPlace(ulong[] x, ulong[] z)
    {
        ulong[] result = z;
        result[0] ^= x[0];
        z[1] ^= x[1];
        z[2] ^= x[2];
        z[3] ^= x[3];
    }

    public static ulong[] CreateRandomElement(BigNumber value)
    {
        return BigIntMath.sdq(233, value);
    }

    /// <summary>
    /// Each pass squares z twice, reducing after each square, and then XORs x in. Because i steps
    /// 1, 3, …, 231, the loop runs 116 passes.
    /// </summary>
    public static void ExponentiateChain(ulong[] x, ulong[] z)
    {
        ulong[] defaultC = FieldElementFactory.otm();
        FieldElementFactory.otj(x, z);
        for (int i = 1; i < 233; i += 2)
        {
            SpreadSquareWords(z, defaultC);
            ReduceModulus(defaultC, z);
            SpreadSquareWords(z, defaultC);
            ReduceModulus(defaultC, z);
            AddInPlace(x, z);
        }
    }

    public static void InvertElement(ulong[] x, ulong[] z)
    {
        if (FieldElementFactory.otk(x))
        {
            throw new InvalidOperationException();
        }

        ulong[] defaultC = FieldElementFactory.otl();
        ulong[] defaultD = FieldElementFactory.otl();
        // Writing e(k) for x^(2^k − 1), the steps build e(2), e(3), e(6), e(7), e(14), e(28),
        // e(29), e(58), e(116) and e(232), each by squaring an earlier value k times and
        // multiplying. The last squaring gives x^(2^233 − 2), which is the inverse of x in this
        // field.
        SquareElement(x, defaultC);
        MultiplyElements(defaultC, x, defaultC);
        SquareElement(defaultC, defaultC);
        MultiplyElements(defaultC, x, defaultC);
        SquareRepeatedly(defaultC, 3, defaultD);
        MultiplyElements(defaultD, defaultC, defaultD);
        SquareElement(defaultD, defaultD);
        MultiplyElements(defaultD, x, defaultD);
        SquareRepeatedly(defaultD, 7, defaultC);
        MultiplyElements(defaultC, defaultD, defaultC);
        SquareRepeatedly(defaultC, 14, defaultD);
        MultiplyElements(defaultD, defaultC, defaultD);
        SquareElement(defaultD, defaultD);
        MultiplyElements(defaultD, x, defaultD);
        SquareRepeatedly(defaultD, 29, defaultC);
        MultiplyElements(defaultC, defaultD, defaultC);
        SquareRepeatedly(defaultC, 58, defaultD);
        MultiplyElements(defaultD, defaultC, defaultD);
        SquareRepeatedly(defaultD, 116, defaultC);
        MultiplyElements(defaultC, defaultD, defaultC);
        SquareElement(defaultC, z);
    }

    public static void MultiplyElements(ulong[] x, ulong[] y, ulong[] z)
    {
        ulong[] tmp = FieldElementFactory.otm();
        KaratsubaMultiply(x, y, tmp);
        ReduceModulus(tmp, z);
    }

    /// <summary>
    /// Adds the unreduced product into the wide accumulator zz, so callers can sum several products
    /// and reduce once.
    /// </summary>
    public static void MultiplyXorInto(ulong[] x, ulong[] y, ulong[] zz)
    {
        ulong[] tmp = FieldElementFactory.otm();
        KaratsubaMultiply(x, y, tmp);
        AddWideElements(zz, tmp, zz);
    }

    /// <summary>
    /// Bit n ≥ 233 is replaced by bits n − 233 and n − 159. For word 7, bit k is bit 448 + k, which
    /// lands at 215 + k (x3 &lt;&lt; 23, x4 &gt;&gt; 41) and at 289 + k (x4 &lt;&lt; 33, x5
    /// &gt;&gt; 31). Folding runs from the top down so that bits pushed into x5 and x4 are folded
    /// again.
    /// </summary>
    public static void ReduceModulus(ulong[] xx, ulong[] z)
    {
        const ulong M41 = 2199023255551UL;

        // All words are read into locals first, so z may alias the start of xx.
        ulong x0 = xx[0], x1 = xx[1], x2 = xx[2], x3 = xx[3], x4 = xx[4], x5 = xx[5], x6 = xx[6], x7 = xx[7];

        x3 ^= x7 << 23;
        x4 ^= (x7 >> 41) ^ (x7 << 33);
        x5 ^= x7 >> 31;
        x2 ^= x6 << 23;
        x3 ^= (x6 >> 41) ^ (x6 << 33);
        x4 ^= x6 >> 31;
        x1 ^= x5 << 23;
        x2 ^= (x5 >> 41) ^ (x5 << 33);
        x3 ^= x5 >> 31;
        x0 ^= x4 << 23;
        x1 ^= (x4 >> 41) ^ (x4 << 33);
        x2 ^= x4 >> 31;

        // Bits 233 and up that remain in x3 return at bit 0 and at bit 74, which is bit 10 of word
        // 1. M41 keeps the 41 bits below 233 = 3 × 64 + 41.
        ulong t = x3 >> 41;
        z[0] = x0 ^ t;
        z[1] = x1 ^ (t << 10);
        z[2] = x2;
        z[3] = x3 & M41;
    }

    public static void ReduceWordAt(ulong[] z, int offset)
    {
        int index = offset + 3;
        ulong top = z[index];
        ulong t = top >> 41;
        z[offset] ^= t;
        z[offset + 1] ^= t << 10;
        z[index] = top & 2199023255551UL;
    }

    /// <summary>
    /// The low 32-bit halves of the onp results form e0 and e1, and the high halves form c0 and c1.
    /// c is XORed with itself shifted by 37, with the top 27 bits spilling into c2, and is then
    /// XORed into the scratch at offsets 32, 117 and 191 before reduction. e0 and e1 are added
    /// last.
    /// </summary>
    public static void DeinterleaveAndReduce(ulong[] x, ulong[] z)
    {
        ulong w0 = x[0];
        ulong w1 = x[1];
        ulong u0 = BitPacking.onp(w0);
        ulong u1 = BitPacking.onp(w1);
        ulong e0 = u0 & 0xFFFFFFFFu | (u1 & 0xFFFFFFFFu) << 32;
        ulong c0 = (u0 >> 32) | (u1 & 18446744069414584320uL);
        ulong w2 = x[2];
        ulong w3 = x[3];
        ulong u2 = BitPacking.onp(w2);
        ulong u3 = BitPacking.onp(w3);
        ulong e1 = u2 & 0xFFFFFFFFu | (u3 & 0xFFFFFFFFu) << 32;
        ulong c1 = (u2 >> 32) | (u3 & 18446744069414584320uL);
        ulong c2 = c1 >> 27;
        c1 ^= (c0 >> 27) | (c1 << 37);
        c0 ^= c0 << 37;
        ulong[] tmp = FieldElementFactory.otm();
        int[] offsets = new int[3]
        {
            32,
            117,
            191
        };
        for (int i = 0; i < offsets.Length; i++)
        {
            int offset = offsets[i];
            int word = offset >> 6;
            int bit = offset & 0x3F;
            tmp[word] ^= c0 << bit;
            // C# masks ulong shift counts to six bits, so >> -bit acts as >> (64 − bit). Here bit
            // is 32, 53 or 63, and offset 191 writes up to tmp[5].
            tmp[word + 1] ^= (c1 << bit) | (c0 >> -bit);
            tmp[word + 2] ^= (c2 << bit) | (c1 >> -bit);
            tmp[word + 3] ^= c2 >> -bit;
        }

        ReduceModulus(tmp, z);
        z[0] ^= e0;
        z[1] ^= e1;
    }

    public static void SquareElement(ulong[] x, ulong[] z)
    {
        ulong[] tmp = FieldElementFactory.otm();
        SpreadSquareWords(x, tmp);
        ReduceModulus(tmp, z);
    }

    public static void SquareXorInto(ulong[] x, ulong[] zz)
    {
        ulong[] tmp = FieldElementFactory.otm();
        SpreadSquareWords(x, tmp);
        AddWideElements(zz, tmp, zz);
    }

    /// <summary>
    /// The first squaring is unconditional and the loop adds count − 1 more; for example, count 3
    /// gives three squarings. A count of 0 or less still squares once.
    /// </summary>
    public static void SquareRepeatedly(ulong[] x, int count, ulong[] z)
    {
        ulong[] tmp = FieldElementFactory.otm();
        SpreadSquareWords(x, tmp);
        ReduceModulus(tmp, z);
        while (--count > 0)
        {
            SpreadSquareWords(z, tmp);
            ReduceModulus(tmp, z);
        }
    }

    public static uint ComputeTraceBit(ulong[] x)
    {
        return (uint)((x[0] ^ (x[2] >> 31)) & 1);
    }

    /// <summary>
    /// Limb i starts at bit 59·i, so limb 1 gives its low 5 bits to the top of word 0 and the rest
    /// to word 1. Eight limbs give 472 bits, enough for a 465-bit product.
    /// </summary>
    protected static void SpreadToLimbs(ulong[] zz)
    {
        ulong z0 = zz[0];
        ulong z1 = zz[1];
        ulong z2 = zz[2];
        ulong z3 = zz[3];
        ulong z4 = zz[4];
        ulong z5 = zz[5];
        ulong z6 = zz[6];
        ulong z7 = zz[7];
        zz[0] = z0 ^ (z1 << 59);
        zz[1] = (z1 >> 5) ^ (z2 << 54);
        zz[2] = (z2 >> 10) ^ (z3 << 49);
        zz[3] = (z3 >> 15) ^ (z4 << 44);
        zz[4] = (z4 >> 20) ^ (z5 << 39);
        zz[5] = (z5 >> 25) ^ (z6 << 34);
        zz[6] = (z6 >> 30) ^ (z7 << 29);
        zz[7] = z7 >> 35;
    }

    /// <summary>
    /// The last limb is not masked; it holds bits 177 to 232, which fit in 56 bits.
    /// </summary>
    protected static void CompressFromLimbs(ulong[] x, ulong[] z)
    {
        const ulong M59 = 576460752303423487L;

        ulong x0 = x[0];
        ulong x1 = x[1];
        ulong x2 = x[2];
        ulong x3 = x[3];
        z[0] = x0 & M59;
        z[1] = ((x0 >> 59) ^ (x1 << 5)) & M59;
        z[2] = ((x1 >> 54) ^ (x2 << 10)) & M59;
        z[3] = (x2 >> 49) ^ (x3 << 15);
    }

    /// <summary>
    /// Uses nine AccumulateProduct calls instead of sixteen: four limb products, two pair-sum
    /// products, then three more on the pair sums. Every step XORs into zz, so zz must start at
    /// zero.
    /// </summary>
    protected static void KaratsubaMultiply(ulong[] x, ulong[] y, ulong[] zz)
    {
        ulong[] xs = new ulong[4];
        ulong[] ys = new ulong[4];
        ulong[] table = new ulong[8];
        CompressFromLimbs(x, xs);
        CompressFromLimbs(y, ys);
        AccumulateProduct(table, xs[0], ys[0], zz, 0);
        AccumulateProduct(table, xs[1], ys[1], zz, 1);
        AccumulateProduct(table, xs[2], ys[2], zz, 2);
        AccumulateProduct(table, xs[3], ys[3], zz, 3);
        for (int i = 5; i > 0; --i)
        {
            zz[i] ^= zz[i - 1];
        }

        AccumulateProduct(table, xs[0] ^ xs[1], ys[0] ^ ys[1], zz, 1);
        AccumulateProduct(table, xs[2] ^ xs[3], ys[2] ^ ys[3], zz, 3);
        for (int j = 7; j > 1; --j)
        {
            zz[j] ^= zz[j - 2];
        }

        ulong x02 = xs[0] ^ xs[2];
        ulong x13 = xs[1] ^ xs[3];
        ulong y02 = ys[0] ^ ys[2];
        ulong y13 = ys[1] ^ ys[3];
        AccumulateProduct(table, x02 ^ x13, y02 ^ y13, zz, 3);
        ulong[] middle = new ulong[3];
        AccumulateProduct(table, x02, y02, middle, 0);
        AccumulateProduct(table, x13, y13, middle, 1);
        ulong m0 = middle[0];
        ulong m1 = middle[1];
        ulong m2 = middle[2];
        zz[2] ^= m0;
        zz[3] ^= m0 ^ m1;
        zz[4] ^= m2 ^ m1;
        zz[5] ^= m2;
        SpreadToLimbs(zz);
    }

    /// <summary>
    /// u holds y times each 3-bit value 1 to 7. u[0] is never written and must stay zero from
    /// allocation. x is consumed six bits at a time as two lookups; bits shifted past 64 collect in
    /// h. The product of up to 117 bits is XORed in as a 59-bit limb at zOff and the rest at zOff +
    /// 1.
    /// </summary>
    protected static void AccumulateProduct(ulong[] u, ulong x, ulong y, ulong[] z, int zOff)
    {
        const ulong M59 = 576460752303423487L;

        u[1] = y;
        u[2] = u[1] << 1;
        u[3] = u[2] ^ y;
        u[4] = u[2] << 1;
        u[5] = u[4] ^ y;
        u[6] = u[3] << 1;
        u[7] = u[6] ^ y;
        uint j = (uint)x;
        ulong g = u[j & 7] ^ (u[(j >> 3) & 7] << 3);
        ulong h = 0UL;
        for (int k = 54; k > 0; k -= 6)
        {
            j = (uint)(x >> k);
            ulong term = u[j & 7] ^ (u[(j >> 3) & 7] << 3);
            g ^= term << k;
            h ^= term >> -k;
        }

        z[zOff] ^= g & M59;
        z[zOff + 1] ^= (g >> 59) ^ (h << 5);
    }

    protected static void SpreadSquareWords(ulong[] x, ulong[] zz)
    {
        BitPacking.ono(x, 0, 4, zz, 0);
    }
}
