/*
 * Keeps a weight array whose values lie in 0..1 and provides static helpers for fractions and
 * colour blending. SetWeights sends its input through ValidateLength, so the first non-empty array
 * fixes the length that every later array must match. ReduceAll finds the largest common step of a
 * set of fractions: it works in thousandths and folds ReduceFraction over the values, and
 * ReduceFraction uses a binary greatest-common-divisor routine. InterpolateColor blends two
 * DeviceColors one channel at a time with Lerp, in RGB, grayscale or CMYK.
 */
using System;

internal abstract class SampleMath
{
    public float[] GetWeights()
    {
        return this.weights;
    }

    /// <summary>
    /// Any value below 0 or above 1 is replaced by 0, not clamped. ValidateLength returns the array
    /// it is given, so the caller's own array is changed in place and then stored.
    /// </summary>
    public void SetWeights(float[] values)
    {
        if (values == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621514));
        }
        float[] array = this.ValidateLength(values) as float[];
        for (int i = 0; i < array.Length; i++)
        {
            if (array[i] < 0f || array[i] > 1f)
            {
                array[i] = 0f;
            }
        }
        this.weights = array;
    }

    protected int GetExpectedLength()
    {
        return this.expectedLength;
    }

    /// <summary>
    /// Folds ReduceFraction across the array from left to right, so the result is the common step
    /// of all the values. It stops early at 0.001, because a divisor of 1 cannot shrink any
    /// further. Example: {0.5, 0.75, 0.25} gives 0.25 after the first pair, and then stays 0.25.
    /// </summary>
    protected static float ReduceAll(float[] values)
    {
        if (values == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621626));
        }
        if (values.Length < 1)
        {
            throw new ArgumentException(StringResolver.Decode(-75621603), StringResolver.Decode(-75621577));
        }
        float num = values[0];
        if (values.Length > 1)
        {
            int i = 1;
            int num2 = values.Length;
            while (i < num2)
            {
                num = SampleMath.ReduceFraction(values[i], num);
                if (num == 0.001f)
                {
                    break;
                }
                i++;
            }
        }
        return num;
    }

    /// <summary>
    /// Both values are truncated to whole thousandths, with a floor of 1, so an input of 0 becomes
    /// 1 and the divisor routine never sees zero. Example: 0.5 and 0.75 become 500 and 750, their
    /// divisor is 250, and the result is 0.25.
    /// </summary>
    protected static float ReduceFraction(float first, float second)
    {
        if (first < 0f || first > 1f)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75622206));
        }
        if (second < 0f || second > 1f)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75622183));
        }
        int num = (int)Math.Max(1f, first * 1000f);
        int num2 = (int)Math.Max(1f, second * 1000f);
        return (float)SampleMath.GreatestCommonDivisor(num, num2) / 1000f;
    }

    /// <summary>
    /// Binary (Stein) algorithm. Shared factors of two are removed and counted in num, each value
    /// is then made odd, and the smaller is subtracted from the larger until the difference is
    /// zero. Example: 12 and 18 become 6 and 9 with num=1, then 3 and 9, then 3 and 3, giving
    /// 3&lt;&lt;1 = 6.
    /// </summary>
    protected static int GreatestCommonDivisor(int first, int second)
    {
        if (first <= 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75622188), StringResolver.Decode(-75622173));
        }
        if (second <= 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75622249), StringResolver.Decode(-75622173));
        }
        // A divisor of 1 cannot be reduced, so the loops are skipped.
        if (first == 1 || second == 1)
        {
            return 1;
        }
        int num = 0;
        while (SampleMath.BothEven(first, second))
        {
            num++;
            first >>= 1;
            second >>= 1;
        }
        while ((first & 1) <= 0)
        {
            first >>= 1;
        }
        while ((second & 1) <= 0)
        {
            second >>= 1;
        }
        for (;;)
        {
            if (first > second)
            {
                int num2 = second;
                second = first;
                first = num2;
            }
            second -= first;
            if (second == 0)
            {
                break;
            }
            while ((second & 1) <= 0)
            {
                second >>= 1;
            }
        }
        // Puts back the factors of two that were shared by both inputs.
        return first << num;
    }

    private static bool BothEven(int first, int second)
    {
        int num = 1;
        int num2 = first;
        // True only when the low bit of both values is zero.
        return (num & ((num2 & 1) <= 0 ? 1 : 0) & ((second & 1) <= 0 ? 1 : 0)) != 0;
    }

    private static bool IsEven(int value)
    {
        return (value & 1) <= 0;
    }

    /// <summary>
    /// Each channel is blended on its own at the same position. A colour space other than the three
    /// handled throws ArgumentException.
    /// </summary>
    internal static DeviceColor InterpolateColor(double position, DeviceColor start, DeviceColor end, ColorSpace3 colorSpace)
    {
        switch (colorSpace)
        {
            case ColorSpace3.RGB:
                {
                    float num = (float)SampleMath.Lerp(position, (double)start.GetRedNormalized(), (double)end.GetRedNormalized());
                    float num2 = (float)SampleMath.Lerp(position, (double)start.GetGreenNormalized(), (double)end.GetGreenNormalized());
                    float num3 = (float)SampleMath.Lerp(position, (double)start.GetBlueNormalized(), (double)end.GetBlueNormalized());
                    return new DeviceColor(num, num2, num3);
                }

            case ColorSpace3.GrayScale:
                {
                    float num = (float)SampleMath.Lerp(position, (double)start.GetGrayValue(), (double)end.GetGrayValue());
                    return new DeviceColor(num);
                }

            case ColorSpace3.CMYK:
                {
                    float num = (float)SampleMath.Lerp(position, (double)start.GetRedValue(), (double)end.GetRedValue());
                    float num2 = (float)SampleMath.Lerp(position, (double)start.FormatRgbNormalized(), (double)end.FormatRgbNormalized());
                    float num3 = (float)SampleMath.Lerp(position, (double)start.GetBlueValue(), (double)end.GetBlueValue());
                    float num4 = (float)SampleMath.Lerp(position, (double)start.GetBlackValue(), (double)end.GetBlackValue());
                    return new DeviceColor(num, num2, num3, num4);
                }

            default:
                throw new ArgumentException(StringResolver.Decode(-75622238));
        }
    }

    /// <summary>
    /// The two endpoints return the input exactly, so no rounding creeps in there. Position is not
    /// clamped, so values outside 0..1 extrapolate. Example: position 0.25 from 10 to 30 gives 10 +
    /// 0.25*20 = 15.
    /// </summary>
    internal static double Lerp(double position, double start, double end)
    {
        double result = 0.0;
        if (position == 0.0)
        {
            result = start;
        }
        else if (position == 1.0)
        {
            result = end;
        }
        else
        {
            result = start + position * (end - start);
        }
        return result;
    }

    /// <summary>
    /// While no length has been recorded (0), the incoming length is recorded. After that, any
    /// array of a different length throws. An empty array leaves the length unrecorded.
    /// </summary>
    protected Array ValidateLength(Array values)
    {
        if (values == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75622323));
        }
        int num = values.Length;
        if (num < 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75622312), StringResolver.Decode(-75622288));
        }
        if (this.GetExpectedLength() <= 0)
        {
            this.expectedLength = num;
        }
        else if (num != this.GetExpectedLength())
        {
            throw new ArgumentException(StringResolver.Decode(-75622385), StringResolver.Decode(-75621514));
        }
        return values;
    }

    /// <summary>
    /// Zero until ValidateLength records the first non-empty length.
    /// </summary>
    private int expectedLength;

    /// <summary>
    /// Null until SetWeights is called. GetWeights returns this same array, not a copy.
    /// </summary>
    private float[] weights;
}
