/*
 * Static helpers for transforms and geometry: a horizontal text offset, a bit test, Euclidean
 * distance, exception-free enum parsing, and the axis-aligned bounds of a transformed rectangle.
 */
using System;

internal static class GeometryHelper
{
    /// <summary>
    /// The offset is (leading × width + x + y) scaled by spacing read as a percentage. It is
    /// applied as a pure X translation multiplied on the left of the given transform. Example:
    /// leading 2, width 10, x 3, y 1 and spacing 50 give (20+3+1) × 0.5 = 12.
    /// </summary>
    public static AffineTransform ComputeTransform(AffineTransform transform, TextElement4 text)
    {
        double num = (text.GetLeading() * text.GetWidth() + text.GetX() + text.GetY()) * (text.GetSpacing() / 100.0);
        return new AffineTransform(1.0, 0.0, 0.0, 1.0, num, 0.0) * transform;
    }

    /// <summary>
    /// C# keeps only the low five bits of an int shift count, so bit 32 tests bit 0 again.
    /// </summary>
    public static bool IsBitSet(int value, byte bit)
    {
        return (value & 1 << bit) != 0;
    }

    public static double Distance(PointD first, PointD second)
    {
        return Math.Sqrt((first.GetX() - second.GetX()) * (first.GetX() - second.GetX()) + (first.GetY() - second.GetY()) * (first.GetY() - second.GetY()));
    }

    /// <summary>
    /// Any exception from Enum.Parse, including null or unknown text, becomes false with the
    /// default value. Numeric text parses even when no member has that value.
    /// </summary>
    public static bool TryParseEnum<TEnum>(string text, out TEnum value, bool ignoreCase) where TEnum : struct
    {
        bool result;
        try
        {
            value = (TEnum)((object)Enum.Parse(typeof(TEnum), text, ignoreCase));
            result = true;
        }
        catch
        {
            value = default(TEnum);
            result = false;
        }
        return result;
    }

    /// <summary>
    /// An identity transform returns the rectangle unchanged. Otherwise all four corners are
    /// transformed, since a rotation can move any of them to an extreme, and the result spans their
    /// smallest and largest X and Y.
    /// </summary>
    public static DoubleRect TransformBounds(DoubleRect rect, AffineTransform transform)
    {
        bool flag = transform.IsIdentity();
        DoubleRect result;
        if (flag)
        {
            result = rect;
        }
        else
        {
            PointD[] array = new PointD[]
            {
                new PointD(rect.Left(), rect.Top()),
                new PointD(rect.Right(), rect.Top()),
                new PointD(rect.Right(), rect.Bottom()),
                new PointD(rect.Left(), rect.Bottom())
            };
            GeometryHelper.TransformPoints(transform, array);
            double num = Math.Min(Math.Min(array[0].GetX(), array[1].GetX()), Math.Min(array[2].GetX(), array[3].GetX()));
            double num2 = Math.Max(Math.Max(array[0].GetX(), array[1].GetX()), Math.Max(array[2].GetX(), array[3].GetX()));
            double num3 = Math.Min(Math.Min(array[0].GetY(), array[1].GetY()), Math.Min(array[2].GetY(), array[3].GetY()));
            double num4 = Math.Max(Math.Max(array[0].GetY(), array[1].GetY()), Math.Max(array[2].GetY(), array[3].GetY()));
            result = new DoubleRect(new PointD(num, num3), new PointD(num2, num4));
        }
        return result;
    }

    /// <summary>
    /// Overwrites each point in place, so the caller's array holds the transformed coordinates
    /// afterwards.
    /// </summary>
    private static void TransformPoints(AffineTransform transform, PointD[] points)
    {
        int i = 0;
        while (i < points.Length)
        {
            PointD transformed = transform.TransformPoint(points[i]);
            points[i].SetX(transformed.GetX());
            points[i].SetY(transformed.GetY());
            i++;
        }
    }
}
