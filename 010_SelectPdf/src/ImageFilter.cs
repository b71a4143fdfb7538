/*
 * Turns a TIFF or PNG image into a palette image when it has at most 256 distinct colours and its
 * aeoq entry is a single key. Other images are returned unchanged. Pixels are collected into a
 * ValueSet that maps each colour to an index. That set then drives the index bitmap, the palette
 * rows and any mask range. The mask colours are therefore added before the size check.
 */
using System.Collections.Generic;

internal sealed class ImageFilter : IConverter
{
    private static ValueSet CollectColors(Bitmap bitmap)
    {
        ValueSet colors = new ValueSet();
        for (int row = 0; row < bitmap.aeae(); row++)
        {
            for (int column = 0; column < bitmap.aeab(); column++)
            {
                colors.ptp(bitmap.aeac(row, column));
                // Stops scanning once ptq() passes 256, since the caller then gives up anyway.
                if (colors.ptq() > 256)
                {
                    return colors;
                }
            }
        }
        return colors;
    }

    private static Bitmap BuildPalette(Bitmap bitmap, ValueSet colors)
    {
        Bitmap palette = new Bitmap(colors.ptq(), 1, 8, bitmap.aead());
        foreach (KeyValuePair<BitMask, int?> entry in colors.ptp())
        {
            int? index = entry.Value;
            palette.adzz(index.Value, 0, Normalize(entry.Key.hyy(), bitmap.aeac()));
        }
        return palette;
    }

    private static Bitmap BuildIndexedBitmap(Bitmap bitmap, ValueSet colors)
    {
        int bits = BitsFor(colors.ptq());
        Bitmap indexed = new Bitmap(bitmap.aeae(), bitmap.aeab(), bits, 1);
        for (int row = 0; row < bitmap.aeae(); row++)
        {
            for (int column = 0; column < bitmap.aeab(); column++)
            {
                long[] sample = new long[1];
                // CollectColors added every pixel, and the caller returns early whenever the scan
                // stopped short, so this lookup always finds an index.
                int? index = colors.ptq(bitmap.aeac(row, column));
                sample[0] = index.Value;
                indexed.adzz(row, column, sample);
            }
        }
        return indexed;
    }

    private static NodeList BuildMaskRange(ColorRange range, ValueSet colors)
    {
        int? index = colors.ptq(range.mab());
        int first = index.Value;
        index = colors.ptq(range.maa());
        int second = index.Value;
        NodeList list = new NodeList();
        list.piq(new NumberValue(first));
        list.piq(new NumberValue(second));
        return list;
    }

    private static int BitsFor(int count)
    {
        // A count of 1 must return early, because count-1 would be zero and the loop below would
        // never find a set bit. Otherwise the result is the position of the highest set bit of
        // count-1, plus one. For 5 colours, 4 is 100 in binary, reached after 28 shifts from bit
        // 30, so 3 bits. For 256 colours, 255 gives 8 bits.
        if (count == 1)
        {
            return 1;
        }
        count--;
        int bits = 31;
        int mask = 1 << 30;
        while ((mask & count) == 0)
        {
            mask >>= 1;
            bits--;
        }
        return bits;
    }

    private static double[] Normalize(long[] values, int maximum)
    {
        double[] result = new double[values.Length];
        for (int i = 0; i < values.Length; i++)
        {
            // Each component is divided by the bitmap's aeac() value, so 128 with 255 gives about
            // 0.502.
            result[i] = (double)values[i] / (double)maximum;
        }
        return result;
    }

    public ElementWrapper3 ConvertToIndexed(ElementWrapper3 image, ErrorLog log)
    {
        ImageFormat format = image.aafd();
        if (format != ImageFormat.TIFF && format != ImageFormat.PNG)
        {
            return image;
        }
        if (!(image.lqq().tja(AttributeKey.aeoq) is AttributeKey))
        {
            return image;
        }
        Bitmap bitmap = new Bitmap(image);
        ValueSet colors = CollectColors(bitmap);
        ColorRange range = ColorRange.maa(image.lqq().aags(AttributeKey.aezu));
        if (range != null)
        {
            // The mask endpoints get palette entries too, so BuildMaskRange can look them up, and
            // they count towards the 256 limit.
            colors.ptp(range.mab());
            colors.ptp(range.maa());
        }
        if (colors.ptq() > 256)
        {
            return image;
        }
        Bitmap indexed = BuildIndexedBitmap(bitmap, colors);
        // The image's own stream object is rewritten in place with the index samples and the new
        // colour entries, then wrapped anew.
        AttributeNode stream = (AttributeNode)image.lqq().adql();
        stream.tiv(indexed.aeaa());
        NodeList colorSpace = new NodeList();
        colorSpace.piq(AttributeKey.aexb);
        colorSpace.piq(image.lqq().tja(AttributeKey.aeoq));
        Bitmap palette = BuildPalette(bitmap, colors);
        colorSpace.piq(new NumberValue(palette.aeae() - 1));
        colorSpace.piq(new AttributeNode(palette.aeaa(), 9));
        stream.aagt(AttributeKey.aeoq, colorSpace);
        stream.aagt(AttributeKey.aema, new NumberValue(indexed.adzz()));
        if (range != null)
        {
            stream.aagt(AttributeKey.aezu, BuildMaskRange(range, colors));
        }
        return new ElementWrapper3(stream);
    }
}
