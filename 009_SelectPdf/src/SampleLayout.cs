/*
 * Stores glyph spacing metrics and computes one ratio from them. Ratio divides the height, or the
 * space value when no height was given, by unitsPerEm when that is positive and by width
 * otherwise.
 */
using System;

public sealed class SampleLayout
{
    int width;
    int space;
    /// <summary>
    /// -1 marks that no height was supplied.
    /// </summary>
    int height = -1;
    int unitsPerEm;

    /// <summary>
    /// Width must be positive and space non-negative, which keeps Ratio's fallback divisor above
    /// zero.
    /// </summary>
    internal SampleLayout(int space, int width)
    {
        if (width <= 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75582093), StringResolver.Decode(-75582194));
        }
        if (space < 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75582171), StringResolver.Decode(-75582160));
        }
        this.space = space;
        this.width = width;
    }

    internal SampleLayout(int space, int width, int height)
        : this(space, width)
    {
        this.height = height;
    }

    internal SampleLayout(int space, int width, int height, int unitsPerEm)
        : this(space, width, height)
    {
        this.unitsPerEm = unitsPerEm;
    }

    private SampleLayout()
    { }

    public int Count()
    {
        return width;
    }

    public int Start()
    {
        return space;
    }

    public float Ratio()
    {
        float value;
        if (height == -1)
        {
            value = Start();
        }
        else
        {
            value = height;
        }
        // Example: space 500, width 1000 and no height give 0.5; height 700 with unitsPerEm 2048
        // gives about 0.342.
        return value / (unitsPerEm > 0 ? unitsPerEm : Count());
    }
}
