/// <summary>
/// Implements the integer 5/3 lifting wavelet. Each call splits a strided run of samples into
/// low-pass and high-pass outputs using only additions and arithmetic shifts, and mirrors samples
/// at both ends, so integer input loses nothing to rounding. The two Copy methods differ only in
/// which sample phase starts the run. CanAccept checks that enough neighbouring samples lie around
/// a position. Instances hold no state of their own and all compare equal.
/// </summary>
internal sealed class Lifting53Filter : ArrayBlockCopier
{
    private static readonly float[] coefficientsA;
    private static readonly float[] coefficientsB;

    public override int GetRowCount()
    {
        return 2;
    }

    public override int GetColumnCount()
    {
        return 2;
    }

    public override int GetDepth()
    {
        return 1;
    }

    public override int GetStride()
    {
        return 1;
    }

    public override int GetOffsetX()
    {
        return 1;
    }

    public override int GetOffsetY()
    {
        return 1;
    }

    public override int GetLeftMargin()
    {
        return 2;
    }

    public override int GetRightMargin()
    {
        return 2;
    }

    public override int GetTopMargin()
    {
        return LayoutLevel.anjf;
    }

    public override bool IsEnabled()
    {
        return true;
    }

    public override int GetBottomMargin()
    {
        return 1;
    }

    /// <summary>
    /// Even-phase split. High values come from odd positions, h = x[odd] - ((x[odd-1] + x[odd+1])
    /// &gt;&gt; 1), and low values come from even positions by adding (h_left + h_right + 2)
    /// &gt;&gt; 2. Trace for x = [10, 20, 30]: h0 = 20 - 20 = 0, l0 = 10 + ((0 + 1) &gt;&gt; 1) =
    /// 10, l1 = 30 + ((0 + 2) &gt;&gt; 2) = 30.
    /// </summary>
    public override void CopyIntRangeForward(int[] source, int sourceOffset, int length, int sourceStep, int[] lowOut, int lowOffset, int lowStep, int[] highOut, int highOffset, int highStep)
    {
        int doubleStep = 2 * sourceStep;
        int sourceIndex = sourceOffset + sourceStep;
        int highIndex = highOffset;
        for (int j = 1; j < length - 1; j += 2)
        {
            // Shifting a negative sum floors it rather than truncating toward zero, e.g. -3 >> 1 =
            // -2.
            highOut[highIndex] = source[sourceIndex] - ((source[sourceIndex - sourceStep] + source[sourceIndex + sourceStep]) >> 1);
            sourceIndex += doubleStep;
            highIndex += highStep;
        }
        // With an even length, the last odd sample has no right neighbour, so its left neighbour
        // is mirrored in, and (2 * x) >> 1 is just x. For [4, 8] this gives h0 = 8 - 4 = 4.
        if (length % 2 == 0)
        {
            highOut[highIndex] = source[sourceIndex] - ((2 * source[sourceIndex - sourceStep]) >> 1);
        }
        sourceIndex = sourceOffset;
        int lowIndex = lowOffset;
        highIndex = highOffset;
        // The first low value mirrors h0 to both sides: (h0 + h0 + 2) >> 2 equals (h0 + 1) >> 1.
        // For [4, 8], l0 = 4 + ((4 + 1) >> 1) = 6. A single sample has no high value and is copied
        // unchanged.
        if (length > 1)
        {
            lowOut[lowIndex] = source[sourceIndex] + ((highOut[highIndex] + 1) >> 1);
        }
        else
        {
            lowOut[lowIndex] = source[sourceIndex];
        }
        sourceIndex += doubleStep;
        lowIndex += lowStep;
        highIndex += highStep;
        for (int k = 2; k < length - 1; k += 2)
        {
            lowOut[lowIndex] = source[sourceIndex] + ((highOut[highIndex - highStep] + highOut[highIndex] + 2) >> 2);
            sourceIndex += doubleStep;
            lowIndex += lowStep;
            highIndex += highStep;
        }
        // An odd length ends on an even sample whose only high neighbour is on its left, so that
        // neighbour is counted twice.
        if (length % 2 == 1 && length > 2)
        {
            lowOut[lowIndex] = source[sourceIndex] + ((2 * highOut[highIndex - highStep] + 2) >> 2);
        }
    }

    /// <summary>
    /// Odd-phase split: even positions yield the high values and odd positions the low values,
    /// using the same predict and update rules and the same mirroring. Trace for [10, 20, 30]: h0 =
    /// 10 - 20 = -10, h1 = 30 - 20 = 10, l0 = 20 + ((-10 + 10 + 2) &gt;&gt; 2) = 20.
    /// </summary>
    public override void CopyIntRangeReverse(int[] source, int sourceOffset, int length, int sourceStep, int[] lowOut, int lowOffset, int lowStep, int[] highOut, int highOffset, int highStep)
    {
        int doubleStep = 2 * sourceStep;
        int sourceIndex = sourceOffset;
        int highIndex = highOffset;
        // The first sample has no left neighbour, so its right neighbour is mirrored and x0 - ((2
        // * x1) >> 1) reduces to x0 - x1. A lone sample is doubled into the high output, and no
        // low value is written.
        if (length > 1)
        {
            highOut[highIndex] = source[sourceIndex] - source[sourceIndex + sourceStep];
        }
        else
        {
            highOut[highIndex] = source[sourceIndex] << 1;
        }
        sourceIndex += doubleStep;
        highIndex += highStep;
        if (length > 3)
        {
            for (int j = 2; j < length - 1; j += 2)
            {
                highOut[highIndex] = source[sourceIndex] - ((source[sourceIndex - sourceStep] + source[sourceIndex + sourceStep]) >> 1);
                sourceIndex += doubleStep;
                highIndex += highStep;
            }
        }
        // With an odd length, the last sample sits at an even position and mirrors its left
        // neighbour.
        if (length % 2 == 1 && length > 1)
        {
            highOut[highIndex] = source[sourceIndex] - source[sourceIndex - sourceStep];
        }
        sourceIndex = sourceOffset + sourceStep;
        int lowIndex = lowOffset;
        highIndex = highOffset;
        int k = 1;
        for (; k < length - 1; k += 2)
        {
            lowOut[lowIndex] = source[sourceIndex] + ((highOut[highIndex] + highOut[highIndex + highStep] + 2) >> 2);
            sourceIndex += doubleStep;
            lowIndex += lowStep;
            highIndex += highStep;
        }
        // An even length ends on an odd sample that has no right high neighbour, so the left one
        // is doubled.
        if (length > 1 && length % 2 == 0)
        {
            lowOut[lowIndex] = source[sourceIndex] + ((2 * highOut[highIndex] + 2) >> 2);
        }
    }

    public override float[] GetCoefficientsA()
    {
        return coefficientsA;
    }

    public override float[] GetCoefficientsB()
    {
        return coefficientsB;
    }

    /// <summary>
    /// An even position needs an extent of at least two on the left and one on the right. An odd
    /// position needs at least two on each side. Every other combination is refused.
    /// </summary>
    public override bool CanAccept(int leftExtent, int rightExtent, int position)
    {
        if (position % 2 == 0 && leftExtent >= 2 && rightExtent >= 1)
        {
            return true;
        }
        if (position % 2 != 0 && leftExtent >= 2 && rightExtent >= 2)
        {
            return true;
        }
        return false;
    }

    /// <summary>
    /// Equality depends only on the type, because the filter carries no per-instance data.
    /// </summary>
    public override bool Equals(object other)
    {
        if ((object)other == this)
        {
            return true;
        }
        return other is Lifting53Filter;
    }

    public override string ToString()
    {
        return StringResolver.Decode(-75509821);
    }

    public override int GetHashCode()
    {
        return base.GetHashCode();
    }
}
