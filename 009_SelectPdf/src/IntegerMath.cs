/*
 * Small integer routines: the floor of the base-2 logarithm, and the least common multiple and
 * greatest common divisor of two values or of an array. The array forms work from the last element
 * toward the first. They start from the last two elements and call the two-value form at each
 * step.
 */
using System;
using System.Diagnostics;

/// <summary>
///integer helpers
/// </summary>
internal sealed class IntegerMath
{
    #region consts
    #endregion

    #region members
    #endregion

    #region events
    #endregion

    #region constructors
    #endregion

    #region properties
    #endregion

    #region methods
    /// <summary>
    ///integer base-2 logarithm
    /// </summary>
    public static int Log2(int x)
    {
        if (x <= 0)
            throw new System.ArgumentException(x + 
            " is not a valid value for lg2.");
        int y;
        // Counts right shifts until x reaches 0, starting from -1. For x = 8 the values are 8, 4,
        // 2, 1, giving y = 3; x = 9 also gives 3, the floor.
        for (y = -1; x > 0; ++y)
            x = x >> 1;
        return y;
    }

    /// <summary>
    /// get LCM of a and b.
    /// </summary>
    public static int Lcm(int a, int b)
    {
        if (a <= 0 || b <= 0)
            throw new System.ArgumentException("Invalid value for LCM.");
        int va, vb;
        if (a > b)
        {
            va = a;
            vb = b;
        }
        else
        {
            va = b;
            vb = a;
        }
        // Tries multiples of the larger value until one divides by the smaller. For 4 and 6, va =
        // 6: 6*1 fails, and 6*2 = 12 divides by 4, so the result is 12. A match always comes by j
        // = vb, since va*vb is a common multiple.
        for (int j = 1; j <= vb; j++)
            if ((va * j) % vb == 0)
                return j * va;
        return -1;
    }
    /// <summary>
    /// get LCM of s
    /// </summary>
    public static int Lcm(int[] s)
    {
        System.Diagnostics.Debug.Assert(s.Length > 0);
        // The array needs at least two elements. The first pair used, the last two elements, is
        // checked by the two-value form, and earlier entries are checked inside the loop.
        int lcm = Lcm(s[s.Length - 1], s[s.Length - 2]);
        for (int i = s.Length - 3; i >= 0; i--)
        {
            if (s[i] <= 0)
                throw new System.ArgumentException("Invalid value in array.");
            lcm = Lcm(lcm, s[i]);
        }
        return lcm;
    }
    /// <summary>
    ///greatest common divisor of a and b 
    /// </summary>
    public static int Gcd(int a, int b)
    {
        if (a < 0 || b < 0)
            throw new System.ArgumentException("Invalid value for GCD.");
        int va, vb;
        if (a > b) 
        { 
            va = a; 
            vb = b; 
        } 
        else 
        {
            va = b; 
            vb = a; 
        }
        if (vb == 0)
            return va;
        // Euclid's algorithm on the ordered pair. For 12 and 18, va = 18 and vb = 12; the pairs
        // then go 12 and 6, then 6 and 0, giving 6.
        for(int tmp ; vb != 0 ; vb = tmp)
        {
            tmp = va % vb;
            va = vb;
        }
        return va;
    }

    /// <summary>
    /// return GCD of s.
    /// </summary>
    public static int Gcd(int[] s)
    {
        System.Diagnostics.Debug.Assert(s.Length > 0);
        // Works from the end in the same way as the LCM form; a zero in the array passes the
        // check, and only negative values throw.
        int gcd = IntegerMath.Gcd(s[s.Length - 1], s[s.Length - 2]);
        for (int i = s.Length - 3; i >= 0; i--)
        {
            if (s[i] < 0)
                throw new System.ArgumentException("Invalid value in array.");
            gcd = IntegerMath.Gcd(gcd, s[i]);
        }
        return gcd;
    }
    #endregion
}
