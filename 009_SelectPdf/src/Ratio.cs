/*
 * Holds one ratio value. The setter throws ArgumentOutOfRangeException below 0 or above 1, and
 * both bounds are inclusive, so 0 and 1 are accepted.
 */
using System;

internal sealed class Ratio : OptionsBase
{
    private double ratio;
    /// <summary>
    /// Ratio value, between 0 and 1.
    /// </summary>
    public double GetRatio()
    {
        return ratio;
    }

    public void SetRatio(double value)
    {
        if (value < 0 || value > 1)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75500866), StringResolver.Decode(-75500875));
        }
        ratio = value;
    }
}
