/*
 * Computes modulo Prime with six 32-bit words per value, least significant word first, and 12-word
 * values for full products. Each operation first forms the raw result, then corrects it when a
 * carry left the top word, or when the top word is all ones and zgu(z, Prime) holds. The
 * correction is AddComplement, which adds 2^64 + 1, the value the code uses for 2^192 modulo
 * Prime. The 12-word operations correct in the same way with WidePrime and WidePrimeComplement.
 * MultiplyMod, Square and SquareRepeated bring 12-word products back to six words through
 * ReduceWide.
 */
using System;

internal sealed class ModularField
{
    internal readonly static uint[] Prime;

    private readonly static uint[] WidePrime;

    private readonly static uint[] WidePrimeComplement;

	/// <summary>
	/// The top-word test comes first, so the full comparison with Prime runs only when word 5 is
	/// all ones.
	/// </summary>
	public static void AddMod(uint[] x, uint[] y, uint[] z)
	{
		if (GfArithmetic.zgq(x, y, z) != 0u
			|| (z[5] == uint.MaxValue && GfArithmetic.zgu(z, Prime)))
		{
			AddComplement(z);
		}
	}

	/// <summary>
	/// Works on 12 words; the correction applies WidePrimeComplement to the low words and hands any
	/// carry to sdr.
	/// </summary>
	public static void SubtractMod(uint[] x, uint[] y, uint[] z)
	{
		if (BigIntMath.sdp(12, x, y, z) != 0u
			|| (z[11] == uint.MaxValue && BigIntMath.sdx(12, z, WidePrime)))
		{
			if (BigIntMath.sdp(WidePrimeComplement.Length, WidePrimeComplement, z) != 0u)
			{
				BigIntMath.sdr(12, z, WidePrimeComplement.Length);
			}
		}
	}

	public static void ReduceOnce(uint[] x, uint[] z)
	{
		if (BigIntMath.sdr(6, x, z) != 0u
			|| (z[5] == uint.MaxValue && GfArithmetic.zgu(z, Prime)))
		{
			AddComplement(z);
		}
	}

	public static uint[] FromBytes(BigNumber x)
    {
        uint[] z = BigIntMath.sdp(6 * 32, x);

        if (z[5] == uint.MaxValue)
        {
            if (GfArithmetic.zgu(z, Prime)) {
                GfArithmetic.zgv(Prime, z);
            }
        }

		return z;
	}

	/// <summary>
	/// For odd x, Prime is added first. Prime is odd, so the sum is even and halves exactly, and
	/// the carry c from that addition goes to sdq as the bit above word 5.
	/// </summary>
	public static void Halve(uint[] x, uint[] z)
	{
		if ((x[0] & 1) == 0)
		{
			BigIntMath.sdp(6, x, 0u, z);
		}
		else
		{
            uint c = GfArithmetic.zgq(x, Prime, z);

			BigIntMath.sdq(6, z, c);
		}
	}

	public static void Negate(uint[] x, uint[] z)
	{
		ModularMath2.gre(Prime, x, z);
	}

    /// <summary>
    /// Returns -1 when all six words are zero and 0 otherwise, without branching on the data. ORing
    /// the words leaves d non-zero exactly when some word is. The step (d &gt;&gt; 1) | (d &amp; 1)
    /// keeps that property but clears the top bit, so d - 1 is negative only for d = 0, and the
    /// arithmetic shift by 31 spreads that sign. Example: 0x80000000 becomes 0x40000000, d - 1 is
    /// positive, and the result is 0.
    /// </summary>
    public static int IsZero(uint[] x)
    {
        uint d = 0;
        for (int i = 0; i < 6; ++i)
        {
            d |= x[i];
        }
        d = (d >> 1) | (d & 1);
        return (int)(d - 1) >> 31;
    }

	/// <summary>
	/// The scratch from zgr() must hold at least 12 words, since ReduceWide reads xx[11].
	/// </summary>
	public static void MultiplyMod(uint[] x, uint[] y, uint[] z)
	{
		uint[] tt = GfArithmetic.zgr();

		GfArithmetic.zgt(x, y, tt);
		ReduceWide(tt, z);
	}

	public static void MultiplyReduce(uint[] x, uint[] y, uint[] z)
	{
		if (GfArithmetic.zgs(x, y, z) != 0u
			|| (z[11] == uint.MaxValue && BigIntMath.sdx(12, z, WidePrime)))
		{
			if (BigIntMath.sdp(WidePrimeComplement.Length, WidePrimeComplement, z) != 0u)
			{
				BigIntMath.sdr(12, z, WidePrimeComplement.Length);
			}
		}
	}

	public static void Normalize(uint[] x, uint[] z)
	{
		if(IsZero(x) != 0)
		{
            GfArithmetic.zgu(Prime, Prime, z);
		}
		else
		{
			GfArithmetic.zgu(Prime, x, z);
		}
	}

    /// <summary>
    /// Each attempt consumes 24 bytes and fills z[0] to z[5]. The loop repeats while sdy(6, z,
    /// Prime) returns 0, so the number of reads from random is not fixed.
    /// </summary>
    public static void GenerateRandom(RandomSource2 random, uint[] z)
    {
        byte[] bb = new byte[24];
        do
        {
            random.NextBytes(bb);
            ArrayCopy.xyh(bb, 0, z, 0, 6);
        }
        while (BigIntMath.sdy(6, z, Prime) == 0);
    }

    /// <summary>
    /// Also rejects an all-zero result, using IsZero's -1.
    /// </summary>
    public static void GenerateNonZeroRandom(RandomSource2 random, uint[] z)
    {
        do
        {
            GenerateRandom(random, z);
        }
        while (IsZero(z) != 0);
    }

    /// <summary>
    /// Folds words 6 to 11 into words 0 to 5 using 2^192 ≡ 2^64 + 1. c1 and c2 hold running sums of
    /// high words that are added into each pair of low words. Word 2 is kept in t2 because the
    /// carry out of word 5 wraps back into words 0 and 2 and must be added before word 2 is stored.
    /// </summary>
    public static void ReduceWide(uint[] xx, uint[] z)
    {
        ulong c1, c2;
        ulong x_0 = xx[6];
        ulong x_1 = xx[7];
        ulong x_2 = xx[8];
        ulong x_3 = xx[9];
        ulong x_4 = xx[10];
        ulong x_5 = xx[11];
        c1 = x_0 + x_4;
        c2 = x_1 + x_5;
        ulong c = 0;
        c += xx[0] + c1;
        uint z_0 = (uint)c; c >>= 32;
        c += xx[1] + c2;
        z[1] = (uint)c; c >>= 32;
        c1 += x_2;
        c2 += x_3;
        c += xx[2] + c1;
        ulong t2 = (uint)c;
        c >>= 32;
        c += xx[3] + c2;
        z[3] = (uint)c; c >>= 32;
        c1 -= x_0;
        c2 -= x_1;
        c += xx[4] + c1;
        z[4] = (uint)c; c >>= 32;
        c += xx[5] + c2;
        z[5] = (uint)c; c >>= 32;
        t2 += c;
        c += z_0;
        z[0] = (uint)c;
        c >>= 32;
        if (c != 0)
        {
            c += z[1];
            z[1] = (uint)c;
            t2 += c >> 32;
        }
        z[2] = (uint)t2; c = t2 >> 32;
        // A carry left above word 2 goes to sdr(6, z, 3); a non-zero return from it, or an
        // all-ones top word with zgu(z, Prime) true, triggers one AddComplement.
        if ((c != 0 && BigIntMath.sdr(6, z, 3) != 0u)
            || (z[5] == uint.MaxValue && GfArithmetic.zgu(z, Prime)))
        {
            AddComplement(z);
        }
    }

    /// <summary>
    /// Adds x at word 0 and again at word 2, that is x·(2^64 + 1), the value of x carried out of
    /// word 5. When x is 0 the additions are skipped, but the final check still runs.
    /// </summary>
    public static void AddSmall(uint x, uint[] z)
    {
        ulong c = 0;
        if (x != 0)
        {
            c += (ulong)z[0] + x; z[0] = (uint)c;
            c >>= 32;
            if (c != 0)
            {
                c += z[1]; z[1] = (uint)c;
                c >>= 32;
            }
            c += (ulong)z[2] + x; z[2] = (uint)c;
            c >>= 32;
        }
        if ((c != 0 && BigIntMath.sdr(6, z, 3) != 0u)
            || (z[5] == uint.MaxValue && GfArithmetic.zgu(z, Prime)))
        {
            AddComplement(z);
        }
    }

    public static void Square(uint[] x, uint[] z)
    {
        uint[] tt = GfArithmetic.zgr();

        GfArithmetic.zgs(x, tt);
        ReduceWide(tt, z);
    }

    /// <summary>
    /// The first squaring happens before the loop, so count 3 gives three squarings and any count
    /// below 2 gives exactly one.
    /// </summary>
    public static void SquareRepeated(uint[] x, int count, uint[] z)
    {
        uint[] tt = GfArithmetic.zgr();

        GfArithmetic.zgs(x, tt);
        ReduceWide(tt, z);

        while (--count > 0)
        {
            GfArithmetic.zgs(z, tt);
            ReduceWide(tt, z);
        }
    }

    /// <summary>
    /// When zgu(x, y, z) returns non-zero, SubtractComplement takes 2^64 + 1 away from z.
    /// </summary>
    public static void ConditionalSubtract(uint[] x, uint[] y, uint[] z)
    {
        if (GfArithmetic.zgu(x, y, z) != 0)
        {
            SubtractComplement(z);
        }
    }
	
	public static void AddConditional(uint[] x, uint[] y, uint[] z)
	{
		if (BigIntMath.sdv(12, x, y, z) != 0)
		{
			if (BigIntMath.sdu(WidePrimeComplement.Length, WidePrimeComplement, z) != 0)
			{
				BigIntMath.sdp(12, z, WidePrimeComplement.Length);
			}
		}
	}

	public static void Double(uint[] x, uint[] z)
	{
		if (BigIntMath.sdq(6, x, 0u, z) != 0u
			|| (z[5] == uint.MaxValue && GfArithmetic.zgu(z, Prime)))
		{
			AddComplement(z);
		}
	}

    /// <summary>
    /// Adds 1 at word 0 and 1 at word 2, that is 2^64 + 1. Word 1 changes only when word 0 carries,
    /// and a carry out of word 2 is passed to sdr(6, z, 3).
    /// </summary>
    private static void AddComplement(uint[] z)
    {
        long c = (long)z[0] + 1; z[0] = (uint)c;
        c >>= 32;
        if (c != 0)
        {
            c += z[1]; z[1] = (uint)c;
            c >>= 32;
        }
        c += (long)z[2] + 1; z[2] = (uint)c;
        c >>= 32;
        if (c != 0)
        {
            BigIntMath.sdr(6, z, 3);
        }
    }

    /// <summary>
    /// Mirror of AddComplement: takes 1 from word 0 and from word 2, borrowing through word 1 only
    /// when word 0 wraps. The signed long keeps c at -1 after the shift, so the borrow carries on.
    /// </summary>
    private static void SubtractComplement(uint[] z)
    {
        long c = (long)z[0] - 1;
        z[0] = (uint)c;
        c >>= 32;
        if (c != 0)
        {
            c += z[1]; z[1] = (uint)c;
            c >>= 32;
        }
        c += (long)z[2] - 1; z[2] = (uint)c;
        c >>= 32;
        if (c != 0)
        {
            BigIntMath.sdp(6, z, 3);
        }
    }
}
