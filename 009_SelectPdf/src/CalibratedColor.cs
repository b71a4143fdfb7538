/*
 * Three-component calibrated colour space. ApplyProperties takes the second element of a colour
 * space array, either a dictionary or a reference to one, and copies up to four entries from it.
 * Three arrays go into primaryContext, secondaryContext and extra, and a fourth builds the tint
 * matrix. The Parse overloads turn component strings or bytes into a Color through ColorParser,
 * and the Brush overload wraps that colour. The private helpers convert XYZ to RGB, apply the sRGB
 * transfer curve and clamp values to the 0..1 range.
 */
using System;
using System.Drawing;

internal sealed partial class CalibratedColor : ContextHolder
{
    private ObjectArray2 primaryContext;

    private ObjectArray2 secondaryContext;

    private ObjectArray2 extra;

    private Matrix3x3 tint;

    internal override int GetCount()
    {
        return 3;
    }

    internal override ObjectArray2 PrimaryContext()
    {
        return primaryContext;
    }

    /// <param name="n"></param>
    internal override void PrimaryContext(ObjectArray2 n)
    {
        primaryContext = n;
    }

    /// <summary>
    /// When nothing was set, this falls back to the array [0 0 0], created once and then reused.
    /// </summary>
    internal override ObjectArray2 SecondaryContext()
    {
        if (secondaryContext == null)
        {
            ObjectArray2 values = new ObjectArray2();

            values.Add(new NumericValue(0));

            values.Add(new NumericValue(0));

            values.Add(new NumericValue(0));

            secondaryContext = new ObjectArray2(values);
        }

        return secondaryContext;
    }

    /// <param name="n"></param>
    internal override void SecondaryContext(ObjectArray2 n)
    {
        secondaryContext = n;
    }

    internal ObjectArray2 Extra()
    {
        return extra;
    }

    internal void Extra(ObjectArray2 value)
    {
        extra = value;
    }

    internal Matrix3x3 Tint()
    {
        return tint;
    }

    internal void Tint(Matrix3x3 value)
    {
        tint = value;
    }

    /// <param name="values"></param>
    /// <returns></returns>
    internal override Color Parse(string[] values)
    {
        Color color = ColorParser.FromDoubleArray(afot(values));

        return color;
    }

    /// <param name="data"></param>
    /// <param name="offset"></param>
    /// <returns></returns>
    internal override Color Parse(byte[] data, int offset)
    {
        Color color = ColorParser.FromBytes(data, offset);

        return color;
    }

    /// <param name="values"></param>
    /// <param name="properties"></param>
    /// <returns></returns>
    internal override Brush Parse(string[] values, PropertyBag properties)
    {
        // Builds a solid Brush from the parsed colour and returns it.
        Brush brush = new SolidBrush(Parse(values));

        return brush;
    }

    /// <param name="ptr"></param>
    internal void ApplyProperties(ObjectArray2 ptr)
    {
        // Both branches copy the same keys. A reference is followed through GetValue, and nothing
        // changes if it does not lead to a PropertyBag3. A missing key leaves its field as it was.
        // A value that is not an ObjectArray2 becomes null through the as cast.
        if (ptr[1] is ValueReference)
        {
            ValueReference pdfobjTag = ptr[1] as ValueReference;

            if (pdfobjTag != (ValueReference)null)
            {
                if ((pdfobjTag.GetValue() is PropertyBag3))
                {
                    PropertyBag3 alpha = pdfobjTag.GetValue() as PropertyBag3;

                    if (alpha.ContainsKey2(StringResolver.Decode(-75501010)))
                    {
                        primaryContext = alpha.GetValue(StringResolver.Decode(-75501010)) as ObjectArray2;
                    }

                    if (alpha.ContainsKey2(StringResolver.Decode(-75500958)))
                    {
                        secondaryContext = alpha.GetValue(StringResolver.Decode(-75500958)) as ObjectArray2;
                    }

                    if (alpha.ContainsKey2(StringResolver.Decode(-75746567)))
                    {
                        extra = alpha.GetValue(StringResolver.Decode(-75746567)) as ObjectArray2;
                    }

                    if (alpha.ContainsKey2(StringResolver.Decode(-75501347)))
                    {
                        ObjectArray2 n = alpha.GetValue(StringResolver.Decode(-75501347)) as ObjectArray2;

                        tint = new Matrix3x3(n);
                    }
                }
            }
        }
        else if ((ptr[1] is PropertyBag3))
        {
            PropertyBag3 alpha = ptr[1] as PropertyBag3;

            if (alpha.ContainsKey2(StringResolver.Decode(-75501010)))
            {
                primaryContext = alpha.GetValue(StringResolver.Decode(-75501010)) as ObjectArray2;
            }

            if (alpha.ContainsKey2(StringResolver.Decode(-75500958)))
            {
                secondaryContext = alpha.GetValue(StringResolver.Decode(-75500958)) as ObjectArray2;
            }

            if (alpha.ContainsKey2(StringResolver.Decode(-75746567)))
            {
                extra = alpha.GetValue(StringResolver.Decode(-75746567)) as ObjectArray2;
            }

            if (alpha.ContainsKey2(StringResolver.Decode(-75501347)))
            {
                ObjectArray2 n = alpha.GetValue(StringResolver.Decode(-75501347)) as ObjectArray2;

                tint = new Matrix3x3(n);
            }
        }
    }

    /// <param name="x"></param>
    /// <param name="y"></param>
    /// <param name="z"></param>
    /// <param name="whitePoint"></param>
    /// <returns></returns>
    private double[] XyzToRgb(double x, double y, double z, double whitePoint)
    {
        double[] rgb = new double[3];

        // A white point below 1 selects the first matrix. Otherwise the standard sRGB (D65) matrix
        // is used, so the D65 white (0.9505, 1, 1.089) gives a red of about 1.000.
        if (((whitePoint) < (1d)))
        {
            rgb[0] = (((x) * (3.1339)) + ((y) * (-1.617)) + ((z) * (-0.4906)));

            rgb[1] = (((x) * (-0.9785)) + ((y) * (1.916)) + ((z) * (0.0333)));

            rgb[2] = (((x) * (0.072)) + ((y) * (-0.229)) + ((z) * (1.4057)));
        }
        else
        {
            rgb[0] = (((x) * (3.2406)) + ((y) * (-1.5372)) + ((z) * (-0.4986)));

            rgb[1] = (((x) * (-0.9689)) + ((y) * (1.8758)) + ((z) * (0.0415)));

            rgb[2] = (((x) * (0.0557)) + ((y) * (-0.204)) + ((z) * (1.057)));
        }

        return rgb;
    }

    /// <param name="value"></param>
    /// <returns></returns>
    private double GammaCorrect(double value)
    {
        // This is the sRGB transfer curve, with exponent 1/2.4 above the linear segment. For
        // example, 0.002 gives 0.0258 and 0.5 gives about 0.735.
        if ((value <= 0.0031308))
        {
            return value * 12.92;
        }

        return ((1.055) * (Math.Pow(value, 0.4166666666666667))) - (0.055);
    }

    /// <param name="value"></param>
    /// <returns></returns>
    private double Clamp(double value)
    {
        // Limits the value to the range 0..1, so -0.2 becomes 0 and 1.3 becomes 1.
        return System.Math.Min(1d, Math.Max(0d, value));
    }
}
