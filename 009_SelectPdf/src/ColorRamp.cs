/*
 * Turns a gradient's colour stops and their weights into a PDF shading function object. With no
 * brush it samples the gradient at evenly spaced positions from 0 to 1 and packs the colours into
 * a byte array. For a GradientBrush2 with both anchors set, or for a PathShape, it builds one
 * interpolating curve per pair of neighbouring stops and stitches them together with bound and
 * encode arrays. Colours are held in colors and their positions come from the base class's
 * weights; both are read with the same index, so they run in parallel in ascending weight order.
 * Clone3 copies both arrays so a clone can change them independently.
 */
using System;
using System.Text;

/// <summary>
/// Represents a gradient paint that defines a gradient along the shape bound of object.
/// </summary>
internal sealed class ColorRamp : SampleMath
{
    /// <summary>
    /// Stop colours, matched by index to GetWeights(); GetColorAt reads both with the same index.
    /// </summary>
    private DeviceColor[] colors;
    /// <summary>
    /// Selects the output of CreateColorSpace: null gives sampled data, a gradient or path shape
    /// gives the stitched form; Clone3 shares it rather than copying it.
    /// </summary>
    private CloneableNode brush;
    internal ColorRamp(CloneableNode brush)
    {
        this.brush = brush;
    }
    public DeviceColor[] GetStops()
    {
        return colors;
    }
    public void SetStops(DeviceColor[] stops)
    {
        if (stops == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75601709));
        }
        // The stops are stored as whatever ValidateLength returns, cast back to DeviceColor[].
        colors = ValidateLength(stops) as DeviceColor[];
    }
    internal PropertyHolderBase CreateColorSpace(ColorSpace3 colorSpace)
    {
        float[] domain = { 0f, 1f };
        int componentCount = GetComponentCount(colorSpace);
        int maxValue = GetMaxSampleValue(colorSpace);
        // For RGB the range is [0,1,0,1,0,1], one 0-to-1 pair per component.
        float[] range = CreateRangeArray(componentCount, maxValue);
        NumericArrayWriter writer = null;
        if (brush == null)
        {
            int[] sizes = new int[1];
            float step = 1;
            int sampleCount;
            // Two stops need only the two end samples, at positions 0 and 1 with a step of 1.
            if (GetWeights().Length == 2)
            {
                sampleCount = 2;
            }
            else
            {
                float[] weights = GetWeights();
                // The step comes from the gaps between neighbouring weights, and the count covers
                // 0 to 1 inclusive: a step of 0.25 gives (int)(1/0.25)+1 = 5 samples at 0, 0.25,
                // 0.5, 0.75 and 1.
                float reduced = SampleMath.ReduceAll(GetDifferences(weights));
                step = reduced;
                sampleCount = (int) (1 / reduced) + 1;
            }
            sizes[0] = sampleCount;
            byte[] samples = CreateSamples(colorSpace, sampleCount, maxValue, step);
            writer = new NumericArrayWriter(domain, range, sizes, samples);
            return writer;
        }
        if (brush is GradientBrush2 || brush is PathShape)
        {
            GradientBrush2 gradient = brush as GradientBrush2;
            PathShape shape = brush as PathShape;
            // Only a GradientBrush2 whose anchor flags are Both, or any PathShape, takes the
            // stitched form; a gradient with other flags falls through to the code after this
            // block.
            if (gradient != null && gradient.GetAnchorFlags() == AnchorFlags.Both || shape != null)
            {
                FunctionColorSpace function = new FunctionColorSpace();
                ObjectArray2 functions = new ObjectArray2();
                StringBuilder bounds = new StringBuilder();
                StringBuilder encode = new StringBuilder();
                // One curve per pair of neighbouring stops, so 3 stops give 2 curves.
                for (int index = 1; index < GetWeights().Length; index++)
                {
                    InterpolatingCurve curve = new InterpolatingCurve(true);
                    curve.Target(new ObjectArray2(new float[] {0f, 1f}));
                    curve.Resource(new ObjectArray2(range));
                    // Each curve runs from the lower stop's normalized red, green and blue to the
                    // upper stop's.
                    float[] startColor = new float[] {GetStops()[index - 1].GetRedNormalized(), GetStops()[index - 1].GetGreenNormalized(), GetStops()[index - 1].GetBlueNormalized()};
                    float[] endColor = new float[] {GetStops()[index].GetRedNormalized(), GetStops()[index].GetGreenNormalized(), GetStops()[index].GetBlueNormalized()};
                    curve.Bag()[StringResolver.Decode(-75501956)] = new NumericValue(2);
                    curve.Bag()[StringResolver.Decode(-75685673)] = new NumericValue(1);
                    curve.Bag()[StringResolver.Decode(-75502052)] = new ObjectArray2(startColor);
                    curve.Bag()[StringResolver.Decode(-75502059)] = new ObjectArray2(endColor);
                    // Entries after the first are separated by spaces, because both strings are
                    // split on spaces further down.
                    if (index > 1)
                    {
                        bounds.Append(' ');
                        encode.Append(' ');
                    }
                    // Only interior weights become bounds, so there is one fewer bound than
                    // curves: weights 0, 0.4, 1 give the single bound 0.4.
                    if (index < GetWeights().Length - 1)
                    {
                        bounds.Append(GetWeights()[index]);
                    }
                    // The encode token depends on the brush kind and is read back with
                    // float.Parse, so it has to hold space-separated numbers.
                    if (gradient != null)
                    {
                        encode.Append(StringResolver.Decode(-75622758));
                    }
                    else if (shape != null)
                    {
                        encode.Append(StringResolver.Decode(-75622768));
                    }
                    ValueReference reference = new ValueReference(curve);
                    functions.Add(reference);
                }
                // Both strings are turned back into float arrays by splitting on spaces;
                // float.Parse uses the current culture, the same culture StringBuilder.Append used
                // to write the bounds.
                float[] encodeValues = new float[encode.ToString().Split(new char[]{' '}, StringSplitOptions.RemoveEmptyEntries).Length];
                float[] boundValues = new
                    float[bounds.ToString().Split(new char[] {' '}, StringSplitOptions.RemoveEmptyEntries).Length];
                for (int x = 0; x < encodeValues.Length; x++)
                {
                    encodeValues[x] = float.Parse(encode.ToString().Split(new char[] {' '}, StringSplitOptions.RemoveEmptyEntries)[x]);
                }
                for (int y = 0; y < boundValues.Length; y++)
                {
                    boundValues[y] = float.Parse(bounds.ToString().Split(new char[] {' '}, StringSplitOptions.RemoveEmptyEntries)[y]);
                }
                function.Bag()[StringResolver.Decode(-75622738)] = new ObjectArray2(boundValues);
                function.Bag()[StringResolver.Decode(-75622725)] = new ObjectArray2(encodeValues);
                // A range is attached to the stitched function only for a PathShape.
                if (shape != null)
                {
                    function.Resource(new ObjectArray2(range));
                }
                function.Target(new ObjectArray2(new float[] {0f, 1f}));
                function.Bag()[StringResolver.Decode(-75622732)] = functions;
                function.Bag()[StringResolver.Decode(-75501956)] = new NumericValue(3);
                return function;
            }
            // A gradient without both anchors has them set and the method returns null, so a later
            // call with the same brush takes the stitched branch.
            if (gradient != null)
            {
                gradient.SetAnchorFlags(AnchorFlags.Both);
            }
        }
        return writer;
    }
    internal ColorRamp Clone3()
    {
        // MemberwiseClone shares array references, so the stops and weights are replaced with
        // copies; brush stays shared.
        ColorRamp clone = MemberwiseClone() as ColorRamp;
        if (colors != null)
        {
            clone.SetStops(colors.Clone() as DeviceColor[]);
        }
        if (GetWeights() != null)
        {
            clone.SetWeights(GetWeights().Clone() as float[]);
        }
        return clone;
    }
    private static float[] CreateRangeArray(int componentCount, float maxValue)
    {
        float[] range = new float[componentCount * 2];
        for (int index = 0; index < componentCount; index++)
        {
            range[index * 2] = 0;
            range[index * 2 + 1] = 1;
        }
        return range;
    }
    private static int GetComponentCount(ColorSpace3 colorSpace)
    {
        int count = 0;
        // Components per colour: RGB 3, CMYK 4, gray 1; this sets the length of the range array.
        switch (colorSpace)
        {
            case ColorSpace3.RGB:
                count = 3;
                break;
            case ColorSpace3.CMYK:
                count = 4;
                break;
            case ColorSpace3.GrayScale:
                count = 1;
                break;
            default:
                throw new ArgumentException(StringResolver.Decode(-75622844) + colorSpace.ToString(),
                    StringResolver.Decode(-75622812));
        }
        return count;
    }
    private byte[] CreateSamples(ColorSpace3 colorSpace, int sampleCount, int maxValue, float step)
    {
        byte[] samples;
        switch (colorSpace)
        {
            case ColorSpace3.GrayScale:
                samples = CreateGraySamples(sampleCount, maxValue, step);
                break;
            case ColorSpace3.CMYK:
                samples = CreateCmykSamples(sampleCount, maxValue, step);
                break;
            case ColorSpace3.RGB:
                samples = CreateRgbSamples(sampleCount, maxValue, step);
                break;
            default:
                throw new ArgumentException(StringResolver.Decode(-75622844) + colorSpace.ToString(),
                    StringResolver.Decode(-75622797));
        }
        return samples;
    }
    private byte[] CreateGraySamples(int sampleCount, int maxValue, float step)
    {
        // Gray samples take two bytes each, the gray value scaled by 65535 and written in
        // BitConverter's byte order.
        byte[] samples = new byte[sampleCount * 2];
        for (int index = 0; index < sampleCount; index++)
        {
            DeviceColor color = GetColorAt(index, step, ColorSpace3.GrayScale);
            int offset = index * 2;
            byte[] bytes = BitConverter.GetBytes((short) (color.GetGrayValue() * maxValue));
            samples[offset] = bytes[0];
            samples[offset + 1] = bytes[1];
        }
        return samples;
    }
    private byte[] CreateCmykSamples(int sampleCount, int maxValue, float step)
    {
        // Four bytes per sample, each of the colour's values scaled by 255.
        byte[] samples = new byte[sampleCount * 4];
        for (int index = 0; index < sampleCount; index++)
        {
            DeviceColor color = GetColorAt(index, step, ColorSpace3.CMYK);
            int offset = index * 4;
            samples[offset] = (byte) (color.GetRedValue() * maxValue);
            samples[offset + 1] = (byte) (color.FormatRgbNormalized() * maxValue);
            samples[offset + 2] = (byte) (color.GetBlueValue() * maxValue);
            samples[offset + 3] = (byte) (color.GetBlackValue() * maxValue);
        }
        return samples;
    }
    private byte[] CreateRgbSamples(int sampleCount, int maxValue, float step)
    {
        // Three bytes per sample, taken from the colour's byte accessors.
        byte[] samples = new byte[sampleCount * 3];
        for (int index = 0; index < sampleCount; index++)
        {
            DeviceColor color = GetColorAt(index, step, ColorSpace3.RGB);
            int offset = index * 3;
            samples[offset] = color.GetRedByte();
            samples[offset + 1] = color.GetGreenByte();
            samples[offset + 2] = color.GetBlueByte();
        }
        return samples;
    }
    private DeviceColor GetColorAt(int sampleIndex, float step, ColorSpace3 colorSpace)
    {
        // Position of the sample within 0 to 1: with weights 0, 0.5, 1 and a step of 0.25, sample
        // 1 sits at 0.25 between stops 0 and 1, so the interpolation fraction is (0.25-0)/(0.5-0)
        // = 0.5.
        float position = step * sampleIndex;
        int lower, upper;
        FindStopIndices(position, out lower, out upper);
        DeviceColor color;
        // An exact hit on a stop, or a position outside the stops, uses that stop's colour
        // directly, which also keeps a zero weight gap out of the division.
        if (lower == upper)
        {
            color = colors[lower];
        }
        else
        {
            float lowerWeight = GetWeights()[lower];
            float upperWeight = GetWeights()[upper];
            DeviceColor lowerColor = colors[lower];
            DeviceColor upperColor = colors[upper];
            color = SampleMath.InterpolateColor((position - lowerWeight) / (upperWeight - lowerWeight), lowerColor, upperColor, colorSpace);
        }
        return color;
    }
    private void FindStopIndices(float position, out int lower, out int upper)
    {
        float[] weights = GetWeights();
        lower = 0;
        upper = 0;
        // Returns at the first weight equal to the position (both indices on it) or greater (upper
        // there, lower on the previous stop); before the first stop both stay 0, and past the last
        // both end on the last stop.
        for (int index = 0; index < colors.Length; index++)
        {
            float weight = weights[index];
            if (weight == position)
            {
                lower = upper = index;
                return;
            }
            if (weight > position)
            {
                upper = index;
                return;
            }
            lower = index;
            upper = index;
        }
    }
    private int GetMaxSampleValue(ColorSpace3 colorSpace)
    {
        // 255 for the one-byte RGB and CMYK samples, 65535 for two-byte gray.
        int maxValue = 0;
        switch (colorSpace)
        {
            case ColorSpace3.RGB:
            case ColorSpace3.CMYK:
                maxValue = 255;
                break;
            case ColorSpace3.GrayScale:
                maxValue = 65535;
                break;
            default:
                throw new ArgumentException(StringResolver.Decode(-75622844) + colorSpace.ToString(),
                    StringResolver.Decode(-75622898));
        }
        return maxValue;
    }
    private float[] GetDifferences(float[] values)
    {
        // Needs at least one value: [0, 0.25, 1] gives [0.25, 0.75].
        int count = values.Length;
        float[] differences = new float[count - 1];
        float previous = values[0];
        for (int index = 1; index < count; index++)
        {
            float current = values[index];
            differences[index - 1] = current - previous;
            previous = current;
        }
        return differences;
    }
}
