/*
 * Builds a sampled-value table from two range arrays, coordinate data and sample values. Each
 * constructor validates its input first; the byte and int forms then store the ranges through
 * Target and Resource and write the samples into the stream from Bag, tagging the bit width of
 * each sample.
 */
using System;

internal sealed partial class NumericArrayWriter : PropertyHolderBase
{
    internal NumericArrayWriter(float[] ranges0, float[] ranges1, int[] coordinates, byte[] values)
        : this()
    {
        this.Validate(ranges0, ranges1, coordinates, values);
        this.SetRanges(ranges0, ranges1);
        this.SetSamples(coordinates, values);
    }

    internal NumericArrayWriter(float[] ranges0, float[] ranges1, int[] coordinates, int[] values)
        : this()
    {
        this.Validate(ranges0, ranges1, coordinates, values);
        this.SetRanges(ranges0, ranges1);
        this.SetSamples(coordinates, values);
    }

    internal NumericArrayWriter(float[] ranges0, float[] ranges1, int[] coordinates, float[] values, int unused)
        : this()
    {
        this.Validate(ranges0, ranges1, coordinates, values);
        this.Bag();
    }

    /// <summary>
    /// Checks only ranges and values for null; coordinates are passed through unchecked.
    /// </summary>
    private void Validate(float[] ranges0, float[] ranges1, int[] coordinates, Array values)
    {
        if (ranges0 == null)
            throw new ArgumentNullException("nRangeComponent0");
        if (ranges1 == null)
            throw new ArgumentNullException("nRangeComponent1");
        if (values == null)
            throw new ArgumentNullException("nDecodeComponents");
        int length1 = ranges1.Length;
        int length0 = ranges0.Length;
        int valueCount = values.Length;
        if (length0 <= 0)
            throw new ArgumentException("nRangeComponent0 and nRangeComponent1 (and pCoordinates if not null) arrays must not be null or zero-length.", StringResolver.Decode(-75608320));
        if (length1 <= 0)
            throw new ArgumentException("nRangeComponent0 and nRangeComponent1 (and pCoordinates if not null) arrays must not be null or zero-length.", StringResolver.Decode(-75608289));
        // The product is divided with integer division before widening: with 3 and 5 range
        // entries, 15 / 4 gives 3, so at least 3 values are needed.
        double required = length1 * length0 / 4;
        if (valueCount < required)
            throw new ArgumentException("Not enough values in DecodeComponents to perform mapping", StringResolver.Decode(-75608885));
    }

    private void SetRanges(float[] ranges0, float[] ranges1)
    {
        this.Target(new ObjectArray2(ranges0));
        this.Resource(new ObjectArray2(ranges1));
    }

    private void SetSamples(int[] coordinates, byte[] values)
    {
        // The as cast yields null when Bag is not a PdfStream2, which makes the later AppendBytes
        // call throw.
        PdfStream2 stream = (object)this.Bag() as PdfStream2;
        this.Bag().SetEntry("/_r", new ObjectArray2(coordinates));
        // 8 matches the bit width of the byte samples appended below, one byte per value.
        this.Bag().SetEntry("/_A", new NumericValue(8));
        stream.AppendBytes(values);
    }

    private void SetSamples(int[] coordinates, int[] values)
    {
        PdfStream2 stream = (object)this.Bag() as PdfStream2;
        this.Bag().SetEntry("/_r", new ObjectArray2(coordinates));
        this.Bag().SetEntry("/_A", new NumericValue(32));
        // Each int becomes four bytes in BitConverter's platform byte order; on little-endian
        // hardware 1 is written as 01 00 00 00.
        byte[] data = new byte[values.Length * 4];
        int startIndex = 0;
        for (int index = 0; index < values.Length; ++index)
        {
            BitConverter.GetBytes(values[index]).CopyTo(data, startIndex);
            startIndex += 4;
        }
        stream.AppendBytes(data);
    }
}
