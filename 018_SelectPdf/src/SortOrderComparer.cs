/*
 * Orders IScaleSettings items by __n6a9bd785040f3e2084442ebb ascending, then puts PinnedItem
 * instances before the others, then sorts by __n61c6c26cbeeb02af45df14d3 descending.
 */
using System;
using System.Collections;

#nullable enable

internal sealed class SortOrderComparer : IComparer
{
    public int Compare(object? x, object? y)
    {
        // Any argument that is not IScaleSettings, including null, throws instead of being
        // ordered.
        if (!(x is IScaleSettings first) || !(y is IScaleSettings second))
        {
            throw new Exception(ResourceStrings.msu(-1997746665));
        }

        if (first.__n6a9bd785040f3e2084442ebb() != second.__n6a9bd785040f3e2084442ebb())
        {
            return first.__n6a9bd785040f3e2084442ebb() - second.__n6a9bd785040f3e2084442ebb();
        }

        if (first is PinnedItem && (second is PinnedItem) == false)
        {
            return -1;
        }

        if (second is PinnedItem && (first is PinnedItem) == false)
        {
            return 1;
        }

        if (first is PinnedItem && second is PinnedItem)
        {
            return -1;
        }

        if (first.__n61c6c26cbeeb02af45df14d3() != second.__n61c6c26cbeeb02af45df14d3())
        {
            // The difference is negated so larger values come first; values 5 and 2 give -3, which
            // places the 5 first.
            return -(first.__n61c6c26cbeeb02af45df14d3() - second.__n61c6c26cbeeb02af45df14d3());
        }

        return -1;
    }
}
