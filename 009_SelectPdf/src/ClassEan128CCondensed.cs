/*
 * Holds small helper types: an abstract layout that keeps a font reader and an index, a four-byte
 * colour, an integer option, and Code 11 check-character logic. The colour converters first scale
 * or clamp every input to a byte with ScaleToByte and ClampToByte, then build the colour. The Code
 * 11 encoder looks up check characters by glyph index.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

internal abstract class SymbolLayout
{
    private readonly OpenTypeFontReader source;

    private int index;

    internal abstract int Width();

    public abstract void ApplyShape(ByteReader3 reader);

    public SymbolLayout(OpenTypeFontReader source)
    {
        this.source = source;
    }

    public int GetIndex()
    {
        return index;
    }

    public void SetIndex(int index)
    {
        this.index = index;
    }

    /// <summary>
    /// Asks the source for a reader on every call.
    /// </summary>
    protected ByteReader3 CreateShape()
    {
        return source.GetReader();
    }

    protected OpenTypeFontReader GetSource()
    {
        return source;
    }
}

internal struct Color2
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private byte red;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private byte green;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private byte blue;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private byte alpha;

    public Color2(byte red, byte green, byte blue, byte alpha)
    {
        this.red = red;
        this.green = green;
        this.blue = blue;
        this.alpha = alpha;
    }

    /// <summary>
    /// Fixes the first field at 255; ToArgb places that field in the top byte. The three arguments
    /// go into the other fields in order. FromGray and FromCmyk build their colours this way.
    /// </summary>
    public Color2(byte green, byte blue, byte alpha)
    {
        this = new Color2(255, green, blue, alpha);
    }

    public byte GetRed()
    {
        return red;
    }

    public void SetRed(byte red)
    {
        this.red = red;
    }

    public byte GetGreen()
    {
        return green;
    }

    public void SetGreen(byte green)
    {
        this.green = green;
    }

    public byte GetBlue()
    {
        return blue;
    }

    public void SetBlue(byte blue)
    {
        this.blue = blue;
    }

    public byte GetAlpha()
    {
        return alpha;
    }

    public void SetAlpha(byte alpha)
    {
        this.alpha = alpha;
    }

    public static Color2 FromGrayscale(double value)
    {
        return FromGray(ClampToByte(value));
    }

    public static Color2 FromGrayscaleBits(int value, int bits)
    {
        return FromGray(ScaleToByte(value, bits));
    }

    public static Color2 FromGray(byte value)
    {
        return new Color2(value, value, value);
    }

    public static Color2 FromCmykIntegers(int cyan, int magenta, int yellow, int black, int bits)
    {
        return FromCmyk(ScaleToByte(cyan, bits), ScaleToByte(magenta, bits), ScaleToByte(yellow, bits), ScaleToByte(black, bits));
    }

    public static Color2 FromCmykDoubles(double cyan, double magenta, double yellow, double black)
    {
        return FromCmyk(ClampToByte(cyan), ClampToByte(magenta), ClampToByte(yellow), ClampToByte(black));
    }

    public static Color2 FromCmyk(byte cyan, byte magenta, byte yellow, byte black)
    {
        // Each channel is 255 minus the sum of its ink and black, capped so it never drops below
        // 0. For example, cyan 100 and black 50 give 105.
        byte first = (byte)(255 - Math.Min(255, cyan + black));
        byte second = (byte)(255 - Math.Min(255, magenta + black));
        byte third = (byte)(255 - Math.Min(255, yellow + black));
        return new Color2(first, second, third);
    }

    public static Color2 FromRgbIntegers(int first, int second, int third, int fourth, int bits)
    {
        return FromBytes(ScaleToByte(first, bits), ScaleToByte(second, bits), ScaleToByte(third, bits), ScaleToByte(fourth, bits));
    }

    public static Color2 FromRgbDoubles(double first, double second, double third, double fourth)
    {
        return FromBytes(ClampToByte(first), ClampToByte(second), ClampToByte(third), ClampToByte(fourth));
    }

    public static Color2 FromBytes(byte first, byte second, byte third, byte fourth)
    {
        return new Color2(first, second, third, fourth);
    }

    /// <summary>
    /// Divides by the largest value the bit count can hold. With 4 bits, 15 maps to 1.0 and then
    /// 255, and any larger value clamps to 255.
    /// </summary>
    private static byte ScaleToByte(int value, int bits)
    {
        double max = (1 << bits) - 1;
        return ClampToByte(value / max);
    }

    /// <summary>
    /// Inputs above 1 give 255 and inputs below 0 give 0. Values in between are scaled and
    /// truncated, so 0.5 gives 127.
    /// </summary>
    public static byte ClampToByte(double value)
    {
        if (value > 1d)
        {
            return 255;
        }

        if (value < 0d)
        {
            return 0;
        }

        return (byte)(value * 255d);
    }

    public byte ReadGreen()
    {
        return green;
    }

    public int ToArgb()
    {
        // Packs the fields from the highest byte down in the order red, green, blue, alpha.
        return red << 24 | green << 16 | blue << 8 | alpha;
    }
}

internal sealed class ValueHolder : OptionsBase
{
    private int value;

    public int GetValue()
    {
        return value;
    }

    public void SetValue(int value)
    {
        this.value = value;
    }
}

internal sealed partial class Code11Encoder : GlyphTextRenderer
{
    public Code11Encoder()
    {
        ofj();
    }

    public Code11Encoder(string text) : this()
    {
        SetText(text);
    }

    /// <summary>
    /// Works in passes. Each pass weights digits from right to left, counts '-' as 10, takes the
    /// sum modulo 11 and appends the matching glyph, so the second pass includes the first check.
    /// For example, for 12 the weights are 2 and 1, giving 1*2 + 2*1 = 4, and the glyph with index
    /// 4 is appended.
    /// </summary>
    protected internal override char[] GetCheckCharacters()
    {
        string text = GetText();
        int pass = 0;
        // weight is reset at the start of each pass, so every pass starts from 1.
        int weight = 1;
        while (pass != -1)
        {
            weight = 1;
            int[] weights = new int[text.Length];
            for (int index = text.Length - 1; index >= 0; index--)
            {
                weights[index] = weight;
                weight++;
                // The first pass wraps the weight back to 1 after 10, and the second pass after 9.
                if (weight == 11 && pass == 0)
                {
                    weight = 1;
                }
                if (weight == 10 && pass == 1)
                {
                    weight = 1;
                }
            }

            int sum = 0;
            for (int index = text.Length - 1; index >= 0; index--)
            {
                if (text[index] == '-')
                {
                    sum += 10 * weights[index];
                }
                else
                {
                    int digit = int.Parse(text[index].ToString());
                    sum += digit * weights[index];
                }
            }

            sum %= 11;
            char check = GetCheckChar(sum);
            text += check.ToString();
            // A second pass runs only when the text, including the first check, reaches 10
            // characters; for example, nine digits plus a check make 10. Only the appended
            // characters are returned.
            if (text.Length >= 10 && text.Length - GetText().Length <= 2 && pass != 1) pass++;
            else pass = -1;
        }

        return text.ToCharArray(GetText().Length, text.Length - GetText().Length);
    }

    private char GetCheckChar(int index)
    {
        foreach (KeyValuePair<char, GlyphInfo> pair in GetGlyphsByChar())
        {
            GlyphInfo glyph = pair.Value;
            if (glyph.Index() != index) continue;
            return glyph.Code();
        }
        return '\0';
    }

    /// <summary>
    /// Linear search that returns the glyph with the given index, or null when there is none.
    /// </summary>
    private GlyphInfo GetGlyphByIndex(int index)
    {
        foreach (KeyValuePair<char, GlyphInfo> pair in GetGlyphsByChar())
        {
            GlyphInfo glyph = pair.Value;
            if (glyph.Index() != index) continue;
            return glyph;
        }
        return null;
    }
}
