/*
 * Holds opacity, contrast and brightness ratios, each readable through a getter and settable
 * through a same-named method that rejects values outside 0 to 1. Both ends of the range are
 * accepted, and unset fields read as 0.
 */
using System;

internal sealed class RatioSettings : OptionsBase
{
    private double brightness;
    private double contrast;
    private double opacity;

    public double Opacity()
    {
        return this.opacity;
    }

    /// <summary>
    /// Rejects the value before storing, so a failed call leaves the previous value in place.
    /// </summary>
    public void Opacity(double value)
    {
        if (value < 0d || value > 1d)
        {
            throw new ArgumentOutOfRangeException(@"I", "Attribute must be between 0 and 1.");
        }

        this.opacity = value;
    }

    public double Contrast()
    {
        return this.contrast;
    }

    public void Contrast(double value)
    {
        if (value < 0d || value > 1d)
        {
            throw new ArgumentOutOfRangeException(@"A", "Attribute must be between 0 and 1.");
        }

        this.contrast = value;
    }

    public double Brightness()
    {
        return this.brightness;
    }

    public void Brightness(double value)
    {
        if (value < 0d || value > 1d)
        {
            throw new ArgumentOutOfRangeException(@"T", "Attribute must be between 0 and 1.");
        }

        this.brightness = value;
    }
}
