/*
 * Converts CIE Lab component strings into System.Drawing colours and brushes. It uses a white
 * point, an optional black point and a range for the a and b components, all read from the colour
 * space parameters by LoadParameters. ToRgb maps a and b into -100..100 and applies the standard
 * Lab-to-XYZ inverse scaled by the white point. It then picks one of two fixed linear maps to RGB
 * by the white point's Z value. Parse sets alpha from the resulting colour's brightness.
 */
using System;
using System.Drawing;
using System.Globalization;

/// <summary>
/// CIE Lab color space.
/// </summary>
internal sealed class LabColorSpace : ContextHolder
{
    private ObjectArray2 _whitePoint;
    private ObjectArray2 _blackPoint;
    private ObjectArray2 _range;

    internal override int GetCount
    {
        get { return 3; }
    }

    internal override ObjectArray2 PrimaryContext
    {
        get { return _whitePoint; }
        set { _whitePoint = value; }
    }

    internal override ObjectArray2 SecondaryContext
    {
        get
        {
            // Defaults to a black point of 0, 0, 0 on first read when none was loaded.
            if (_blackPoint == null)
            {
                ObjectArray2 values = new ObjectArray2();
                values.Add(new NumericValue(0));
                values.Add(new NumericValue(0));
                values.Add(new NumericValue(0));
                _blackPoint = new ObjectArray2(values);
            }
            return _blackPoint;
        }
        set { _blackPoint = value; }
    }

    internal ObjectArray2 GetRanges()
    {
        return _range;
    }

    internal void SetRanges(ObjectArray2 range)
    {
        _range = range;
    }

    internal override Color Parse(string[] values)
    {
        double[] rgb = ToRgb(values);
        // Channels are clamped to 0..1, scaled to 0..255 and truncated by the byte cast, so a
        // channel of 0.5 becomes 127.
        Color color = Color.FromArgb(255, (byte)(Math.Max(0d, Math.Min(1d, rgb[0])) * 255d), (byte)(Math.Max(0d, Math.Min(1d, rgb[1])) * 255d), (byte)(Math.Max(0d, Math.Min(1d, rgb[2])) * 255d));
        // Alpha follows brightness: RGB 255, 0, 0 has brightness 0.5 and gets alpha 127. A colour
        // with brightness 0, which is black, stays fully opaque.
        if (color.GetBrightness() == 0f)
        {
            return Color.FromArgb(255, color);
        }
        return Color.FromArgb((byte)(255f * color.GetBrightness()), color);
    }

    internal override Color Parse(byte[] data, int offset)
    {
        return ColorParser.FromBytes(data, offset);
    }

    internal override Brush Parse(string[] values, PropertyBag properties)
    {
        using (Pen pen = new Pen(Parse(values)))
        {
            return pen.Brush;
        }
    }

    private double[] ToRgb(string[] values)
    {
        float lightness;
        // A value that fails to parse is read as 0, since TryParse leaves its result at 0 and the
        // return value is ignored. Parsing uses the invariant culture.
        float.TryParse(values[0], NumberStyles.Float, CultureInfo.InvariantCulture, out lightness);
        float a;
        float.TryParse(values[1], NumberStyles.Float, CultureInfo.InvariantCulture, out a);
        float b;
        float.TryParse(values[2], NumberStyles.Float, CultureInfo.InvariantCulture, out b);
        // _range holds a minimum and maximum for a, then for b, and has to be loaded before any
        // conversion.
        double scaledA = Normalize(new double[] { (_range[0] as NumericValue).FloatValue(), (_range[1] as NumericValue).FloatValue() }, (double)a);
        double scaledB = Normalize(new double[] { (_range[2] as NumericValue).FloatValue(), (_range[3] as NumericValue).FloatValue() }, (double)b);
        // Lightness is used as given, not rescaled. Example: L 100 gives fy = 116 / 116 = 1, so y
        // equals the white point's Y.
        double fx = (lightness + 16d) / 116d + scaledA / 500d;
        double fy = (lightness + 16d) / 116d;
        double fz = (lightness + 16d) / 116d - scaledB / 200d;
        double x = (PrimaryContext[0] as NumericValue).FloatValue() * Inverse(fx);
        double y = (PrimaryContext[1] as NumericValue).FloatValue() * Inverse(fy);
        double z = (PrimaryContext[2] as NumericValue).FloatValue() * Inverse(fz);
        // The white point's Z value chooses which linear map XyzToRgb applies.
        return XyzToRgb(x, y, z, (double)(PrimaryContext[2] as NumericValue).FloatValue());
    }

    private static double Inverse(double value)
    {
        if (value < 6d / 29d)
        {
            // Values below 6/29 are mapped linearly instead of cubed.
            return (value - 4d / 29d) * 0.12841854934601665;
        }
        return value * value * value;
    }

    private static double Normalize(double[] range, double value)
    {
        // Maps value from range to -100..100: with range -128..127, 127 gives 100 and -128 gives
        // -100. A zero span makes the result infinite or NaN.
        double span = range[1] - range[0];
        return (value - range[0]) / span * 200d - 100d;
    }

    private double[] XyzToRgb(double x, double y, double z, double whiteZ)
    {
        double[] rgb = new double[3];
        // A white point Z below 1 selects the first map. Otherwise the second map is used, with
        // each row also multiplied by its own factor.
        if (whiteZ < 1d)
        {
            rgb[0] = x * 3.1339 + y * -1.617 + z * -0.4906;
            rgb[1] = x * -0.9785 + y * 1.916 + z * 0.0333;
            rgb[2] = x * 0.072 + y * -0.229 + z * 1.4057;
        }
        else
        {
            rgb[0] = (x * 3.240449 + y * -1.537136 + z * -0.498531) * 0.830026;
            rgb[1] = (x * -0.969265 + y * 1.876011 + z * 0.041556) * 1.05452;
            rgb[2] = (x * 0.055643 + y * -0.204026 + z * 1.057229) * 1.1002999544143677;
        }
        return rgb;
    }

    /// <summary>
    /// Reads the white point, black point and range from the color space parameters.
    /// </summary>
    internal void LoadParameters(ObjectArray2 parameters)
    {
        // The second parameter may be a reference to the dictionary or the dictionary itself; both
        // paths read the same three entries.
        if (parameters[1] is ValueReference)
        {
            ValueReference reference = parameters[1] as ValueReference;
            if (reference != null)
            {
                if (reference.GetValue() is PropertyBag3)
                {
                    PropertyBag3 dictionary = reference.GetValue() as PropertyBag3;
                    // Entries absent from the dictionary leave the current field unchanged. A
                    // present entry that is not an ObjectArray2 sets the field to null through the
                    // as cast.
                    if (dictionary.ContainsKey2(StringResolver.Decode(-75501010)))
                    {
                        _whitePoint = dictionary.GetValue(StringResolver.Decode(-75501010)) as ObjectArray2;
                    }
                    if (dictionary.ContainsKey2(StringResolver.Decode(-75500958)))
                    {
                        _blackPoint = dictionary.GetValue(StringResolver.Decode(-75500958)) as ObjectArray2;
                    }
                    if (dictionary.ContainsKey2(StringResolver.Decode(-75501205)))
                    {
                        _range = dictionary.GetValue(StringResolver.Decode(-75501205)) as ObjectArray2;
                        return;
                    }
                }
            }
        }
        else if (parameters[1] is PropertyBag3)
        {
            PropertyBag3 dictionary = parameters[1] as PropertyBag3;
            if (dictionary.ContainsKey2(StringResolver.Decode(-75501010)))
            {
                _whitePoint = dictionary.GetValue(StringResolver.Decode(-75501010)) as ObjectArray2;
            }
            if (dictionary.ContainsKey2(StringResolver.Decode(-75500958)))
            {
                _blackPoint = dictionary.GetValue(StringResolver.Decode(-75500958)) as ObjectArray2;
            }
            if (dictionary.ContainsKey2(StringResolver.Decode(-75501205)))
            {
                _range = dictionary.GetValue(StringResolver.Decode(-75501205)) as ObjectArray2;
            }
        }
    }
}
