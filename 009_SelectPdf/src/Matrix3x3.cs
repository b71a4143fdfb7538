/*
 * Holds nine matrix values read in row order from a nine-item numeric array, and offers an
 * identity test, export as a boxed array and point transformation. The constructor rejects any
 * other count. Transform multiplies the matrix by the column vector (x, y, w) and returns all
 * three components.
 */
using System;
using System.Collections.Generic;

///<summary>
/// Represents the transformation matrix.
///</summary>
internal sealed class Matrix3x3
{
    double mx11, mx12, mx13, mx21, mx22, mx23, mx31, mx32, mx33;

    internal Matrix3x3(ObjectArray2 array)
    {
        // Only the count is checked; an item that is not a NumericValue makes the as-cast null and
        // the FloatValue call then throws.
        if (array.GetCount() != 9)
        {
            throw new InvalidOperationException();
        }
        // Values pass through float, so they carry single precision even though the fields are
        // double.
        mx11 = ((array[0] as NumericValue).FloatValue());
        mx12 = ((array[1] as NumericValue).FloatValue());
        mx13 = ((array[2] as NumericValue).FloatValue());
        mx21 = ((array[3] as NumericValue).FloatValue());
        mx22 = ((array[4] as NumericValue).FloatValue());
        mx23 = ((array[5] as NumericValue).FloatValue());
        mx31 = ((array[6] as NumericValue).FloatValue());
        mx32 = ((array[7] as NumericValue).FloatValue());
        mx33 = ((array[8] as NumericValue).FloatValue());
    }

    internal double M11()
    {
        return mx11;
    }

    internal double M12()
    {
        return mx12;
    }

    internal double M13()
    {
        return mx13;
    }

    internal double M21()
    {
        return mx21;
    }

    internal double M22()
    {
        return mx22;
    }

    internal double M23()
    {
        return mx23;
    }

    internal double M31()
    {
        return mx31;
    }

    internal double M32()
    {
        return mx32;
    }

    internal double M33()
    {
        return mx33;
    }

    /// <summary>
    /// Determines if the object is identity.
    /// </summary>
    /// <returns></returns>
    internal bool IsIdentity()
    {
        // Comparison is exact, so a value such as 0.9999999 left by rounding makes the test false.
        if (mx11 == 1d && mx12 == 0d && mx13 == 0d &&
            mx21 == 0d && mx22 == 1d && mx23 == 0d && mx31 == 0d && mx32 == 0d && mx33 == 1d)
        {
            return true;
        }
        return false;
    }

    internal IList<object> ToArray()
    {
        // Boxed doubles in the same row order the constructor reads.
        return new object[] { mx11, mx12, mx13, mx21, mx22, mx23, mx31, mx32, mx33 };
    }

    ///<summary>
    ///Applies the matrix transform to the point.
    ///</summary>
    ///<param name="x">The X coordinate.</param>
    /// <param name="y">The Y coordinate.</param>
    /// <param name="w">The Z coordinate.</param>
    internal double[] Transform(double x, double y, double w)
    {
        double[] result = new double[3];
        // Example: the identity with (3, 4, 1) returns (3, 4, 1); nothing is divided by result[2],
        // so the caller gets homogeneous coordinates.
        result[0] = mx11 * x + mx12 * y + mx13 * w;
        result[1] = mx21 * x + mx22 * y + mx23 * w;
        result[2] = mx31 * x + mx32 * y + mx33 * w;

        return result;
    }
}
