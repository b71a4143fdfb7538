/*
 * Orders dwg items by their adyy values, handing each pair to the IPoint comparer given at
 * construction.
 */
using System.Collections.Generic;

internal sealed class KeyComparer : IComparer<dwg>
{
    [
        System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)
    ]
    private IComparer<IPoint> pointComparer;

    public KeyComparer(IComparer<IPoint> comparer)
    {
        pointComparer = comparer;
    }

    public int Compare(dwg first, dwg second)
    {
        // The sign comes straight from pointComparer, so ties and ordering follow that comparer.
        return pointComparer.Compare(first.adyy, second.adyy);
    }
}
