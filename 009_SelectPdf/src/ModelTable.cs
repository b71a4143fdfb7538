/*
 * Builds a sampled lookup table from a stream dictionary and evaluates it. The constructor reads a
 * bit width (default 8), per-input sample counts, optional index ranges and output scales, and the
 * filter name. Initialize then decodes the stream data, inflating it for one filter name, and
 * reads one sample per output for every grid point. Evaluate maps each input to a grid index,
 * flattens the indices into one offset and rescales that point's samples into the scale ranges.
 * Getters fall back to defaults: scales to the base class's output range, and index ranges to
 * 0..count-1 per input.
 */
using System;
using System.IO;
using System.IO.Compression;

internal sealed class ModelTable : RangeMapper
{
    private int order;

    private int resultCount;

    private ObjectArray2 inputRanges;

    private ObjectArray2 outputRanges;

    private ObjectArray2 scales;

    private int[][] samples;

    private int outputCount;

    private string name;

    public ModelTable(PropertyBag3 dictionary) : base(dictionary)
    {
        // A missing entry gives 8 bits per sample.
        order = dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75590163))) ? (dictionary[new PdfName(StringResolver.Decode(-75590163))] as NumericValue).IntValue() : 8;
        scales = dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75621460))) ? dictionary[new PdfName(StringResolver.Decode(-75621460))] as ObjectArray2 : null;
        outputRanges = dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75622725))) ? dictionary[new PdfName(StringResolver.Decode(-75622725))] as ObjectArray2 : null;
        inputRanges = dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75527534))) ? dictionary[new PdfName(StringResolver.Decode(-75527534))] as ObjectArray2 : null;
        // The filter name must be read before Initialize, because GetData branches on it.
        name = ReadFilterName(dictionary);
        Initialize(dictionary as PdfStream2);
    }

    internal int GetOrder()
    {
        return order;
    }

    internal void SetOrder(int value)
    {
        order = value;
    }

    internal string GetName()
    {
        return name;
    }

    internal void SetName(string value)
    {
        name = value;
    }

    internal int GetResultCount()
    {
        return resultCount;
    }

    internal void SetResultCount(int value)
    {
        resultCount = value;
    }

    internal ObjectArray2 GetScales()
    {
        if (scales != null)
        {
            return scales;
        }
        // Without scales of its own, samples are mapped into the base class's output range.
        return GetOutputRange();
    }

    internal void SetScales(ObjectArray2 value)
    {
        scales = value;
    }

    internal ObjectArray2 GetOutputRanges()
    {
        // The default is built once and then stored: a count of 4 for an input yields the pair 0,
        // 3.
        if (outputRanges == null)
        {
            ObjectArray2 v = new ObjectArray2();
            for (int i = 0; i < GetInputRanges().GetCount(); i++)
            {
                int num = (GetInputRanges()[i] as NumericValue).IntValue();
                v.Add(new NumericValue(0));
                v.Add(new NumericValue(num - 1));
            }
            SetOutputRanges(v);
        }
        return outputRanges;
    }

    internal void SetOutputRanges(ObjectArray2 value)
    {
        outputRanges = value;
    }

    internal ObjectArray2 GetInputRanges()
    {
        return inputRanges;
    }

    internal void SetInputRanges(ObjectArray2 value)
    {
        inputRanges = value;
    }

    internal void Initialize(PdfStream2 stream)
    {
        byte[] data = GetData(stream);
        BitReader reader = new BitReader(data, GetOrder());
        // The output range holds a min/max pair per output, so halving it gives the number of
        // samples stored at each grid point.
        outputCount = GetOutputRange().GetCount() / 2;
        // Upper bound on the grid points the data can hold: 100 bytes, 2 outputs and 8 bits give
        // 800 / 16 = 50. Max(1, …) avoids dividing by zero when the product is 0.
        long available = (long)data.Length * 8L / Math.Max(1L, (long)outputCount * GetOrder());
        available = Math.Min(available, (long)int.MaxValue);
        long total = 1;
        for (int i = 0; i < GetInputRanges().GetCount(); i++)
        {
            int num4 = (GetInputRanges()[i] as NumericValue).IntValue();
            // Comparing each count with available / total before multiplying keeps the product
            // within the data size. With 50 available, counts 5 and 10 pass but 5 and 11 throw;
            // any count below 1 also throws.
            if (num4 < 1 || num4 > available / total)
            {
                throw new InvalidDataException();
            }
            total *= num4;
        }
        int num = (int)total;
        // Samples are read in stream order, with all outputs of one grid point adjacent.
        samples = new int[num][];
        for (int num3 = 0; num3 < num; num3++)
        {
            samples[num3] = new int[outputCount];
            for (int k = 0; k < outputCount; k++)
            {
                samples[num3][k] = reader.ReadBits();
            }
        }
    }

    protected override double[] Evaluate(double[] input)
    {
        int[] array = new int[input.Length];
        for (int i = 0; i < input.Length; i++)
        {
            // Interpolate receives the input, its input-range pair and its index-range pair;
            // ToSampleIndex then clamps the result to 0..count-1 and rounds it.
            double c = (GetInputRange()[2 * i] as NumericValue).FloatValue();
            double d = (GetInputRange()[2 * i + 1] as NumericValue).FloatValue();
            double c2 = (GetOutputRanges()[2 * i] as NumericValue).FloatValue();
            double d2 = (GetOutputRanges()[2 * i + 1] as NumericValue).FloatValue();
            int size = (GetInputRanges()[i] as NumericValue).IntValue();
            array[i] = ToSampleIndex(input[i], c, d, c2, d2, size);
        }
        int num = GetSampleOffset(array);
        int[] array2 = samples[num];
        double[] array3 = new double[array2.Length];
        // Largest raw sample for the bit width (255 for 8 bits); ToOutput maps 0..maxValue onto
        // each scale pair.
        int maxValue = (1 << GetOrder()) - 1;
        for (int j = 0; j < array2.Length; j++)
        {
            double c3 = (GetScales()[2 * j] as NumericValue).FloatValue();
            double d3 = (GetScales()[2 * j + 1] as NumericValue).FloatValue();
            array3[j] = ToOutput(array2[j], maxValue, c3, d3);
        }
        return array3;
    }

    private static int ToSampleIndex(double v1, double c1, double c2, double d1, double d2, int r)
    {
        return (int)Math.Round(RangeMapper.Clamp(RangeMapper.Interpolate(v1, c1, c2, d1, d2), 0.0, (double)(r - 1)));
    }

    private static double ToOutput(double v1, double r, double rangeMin, double rangeMax)
    {
        return RangeMapper.Interpolate(v1, 0.0, r, rangeMin, rangeMax);
    }

    /// <summary>
    /// Flattens indices with the first input varying fastest: counts 4 and 3 with indices (2, 1)
    /// give 2 + 4 × 1 = 6.
    /// </summary>
    private int GetSampleOffset(int[] input)
    {
        int num = input[0];
        int num2 = 1;
        for (int i = 1; i < input.Length; i++)
        {
            int num3 = (GetInputRanges()[i - 1] as NumericValue).IntValue();
            num2 *= num3;
            num += num2 * input[i];
        }
        return num;
    }

    private byte[] GetData(PdfStream2 stream)
    {
        // Only a filter name equal to one decoded constant is inflated; any other name, or an
        // empty one, uses the raw bytes.
        if (name == StringResolver.Decode(-75501101))
        {
            return Inflate(stream.GetStream()).ToArray();
        }
        return stream.GetBytes();
    }

    private MemoryStream Inflate(MemoryStream mstream)
    {
        // Two leading bytes are skipped because DeflateStream reads only raw deflate data, without
        // a header.
        mstream.Position = 0L;
        mstream.ReadByte();
        mstream.ReadByte();
        // leaveOpen true keeps the source stream open after the deflate stream is disposed.
        DeflateStream deflateStream = new DeflateStream(mstream, CompressionMode.Decompress, true);
        byte[] array = new byte[4096];
        MemoryStream memoryStream = new MemoryStream();
        using (deflateStream)
        while (true)
        {
            // Copies in 4096-byte chunks until Read returns 0.
            int num = deflateStream.Read(array, 0, 4096);
            if (num <= 0)
            {
                break;
            }
            memoryStream.Write(array, 0, num);
        }
        return memoryStream;
    }

    private string ReadFilterName(PropertyBag3 dictionary)
    {
        if (dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75501114))))
        {
            PdfName filterName = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75501114))] as PdfName;
            if (filterName != null)
            {
                return filterName.GetName();
            }
            ObjectArray2 filters = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75501114))] as ObjectArray2;
            if (filters != null)
            {
                // A filter array yields a name only when it holds exactly one entry; longer arrays
                // give an empty name, so no inflating happens.
                if (filters.GetCount() == 1)
                {
                    return (filters[0] as PdfName).GetName();
                }
            }
        }
        return string.Empty;
    }
}
