/*
 * Builds hash codes by the multiply-by-31 scheme. Each value is first reduced to an int and then
 * folded in as 31 times the running code plus that int. The static overloads fold into a seed held
 * by the caller. An instance keeps its own running code, which its chainable Add methods update
 * and GetHashCode returns.
 */
using System;

/// <summary>
/// A number of C# idioms for implementing <c>Object.GetHashCode()</c>.
/// </summary>
sealed class HashCodeBuilder
{
    /// <summary>
    /// Starts at 1. Add(5) then Add(true) gives 31 * 1 + 5 = 36, then 31 * 36 + 1231 = 2347. A
    /// leading zero still moves the code from 1 to 31.
    /// </summary>
    private int hash = 1;
    public HashCodeBuilder() : base()
    {
    }
    public sealed override int GetHashCode()
    {
        return hash;
    }


    /// <summary>
    /// Accumulate <paramref name="value"/> into the running hash code.
    /// </summary>
    /// <param name="seed">
    /// the running hash code.
    /// </param>
    /// <param name="value">
    /// the <see cref="int"/> to accumulate.
    /// </param>
    /// <returns>
    /// the running hash code.
    /// </returns>
    public static int CombineHash(int seed, int value)
    {
        // In the default unchecked context, overflow wraps around, so large seeds can produce
        // negative codes rather than errors.
        return 31 * seed + value;
    }


    /// <summary>
    /// Accumulate <paramref name="value"/> into the running hash code.
    /// </summary>
    /// <param name="seed">
    /// the running hash code.
    /// </param>
    /// <param name="value">
    /// the <c>boolean</c> to accumulate.
    /// </param>
    /// <returns>
    /// the running hash code.
    /// </returns>
    public static int CombineHash(int seed, bool value)
    {
        // Two fixed, distinct constants stand for true and false, so the two values never give the
        // same contribution.
        int code = value ? 1231 : 1237;
        return CombineHash(seed, code);
    }


    /// <summary>
    /// Accumulate <paramref name="value"/> into the running hash code.
    /// </summary>
    /// <param name="seed">
    /// the running hash code.
    /// </param>
    /// <param name="value">
    /// the <c>long</c> to accumulate.
    /// </param>
    /// <returns>
    /// the running hash code.
    /// </returns>
    public static int CombineHash(int seed, long value)
    {
        // The upper 32 bits are XORed into the lower 32, so both halves affect the code;
        // 0x1_00000002 gives 1 XOR 2 = 3. The unsigned shift keeps the sign bit from being copied
        // into the upper bits.
        int code = (int)(value ^ (long)((ulong)value >> 32));
        return CombineHash(seed, code);
    }


    /// <summary>
    /// Accumulate <paramref name="value"/> into the running hash code.
    /// </summary>
    /// <param name="seed">
    /// the running hash code.
    /// </param>
    /// <param name="value">
    /// the <see cref="float"/> to accumulate.
    /// </param>
    /// <returns>
    /// the running hash code.
    /// </returns>
    public static int CombineHash(int seed, float value)
    {
        int code = DataHelper.SingleToInt32Bits(value);
        return CombineHash(seed, code);
    }


    /// <summary>
    /// Accumulate <paramref name="value"/> into the running hash code.
    /// </summary>
    /// <param name="seed">
    /// the running hash code.
    /// </param>
    /// <param name="value">
    /// the <c>double</c> to accumulate.
    /// </param>
    /// <returns>
    /// the running hash code.
    /// </returns>
    public static int CombineHash(int seed, double value)
    {
        // The 64-bit pattern is then folded through the long overload.
        long bits = DataHelper.DoubleToInt64Bits(value);
        return CombineHash(seed, bits);
    }


    /// <summary>
    /// Accumulate <paramref name="value"/> into the running hash code.
    /// </summary>
    /// <param name="seed">
    /// the running hash code.
    /// </param>
    /// <param name="value">
    /// the <see cref="object"/> to accumulate.
    /// </param>
    /// <returns>
    /// the running hash code.
    /// </returns>
    public static int CombineHash(int seed, object value)
    {
        // A null value throws NullReferenceException, because GetHashCode is called on it.
        return CombineHash(seed, value.GetHashCode());
    }

    public HashCodeBuilder Add(int value)
    {
        hash = CombineHash(hash, value);
        return this;
    }
    public HashCodeBuilder Add(long value)
    {
        hash = CombineHash(hash, value);
        return this;
    }
    public HashCodeBuilder Add(float value)
    {
        hash = CombineHash(hash, value);
        return this;
    }
    public HashCodeBuilder Add(double value)
    {
        hash = CombineHash(hash, value);
        return this;
    }
    public HashCodeBuilder Add(bool value)
    {
        hash = CombineHash(hash, value);
        return this;
    }
    public HashCodeBuilder Add(object value)
    {
        hash = CombineHash(hash, value);
        return this;
    }
}
