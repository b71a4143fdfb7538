/*
 * Sorts ElementInfo items with shallower depth first, then top to bottom by Y, then left to right
 * by X.
 */
using System;
using System.Collections;

internal sealed class ItemOrderComparer : IComparer {
    public int Compare(object x, object y) {
        if (!(x is ElementInfo) || !(y is ElementInfo))
            throw new Exception(ResourceStrings.GetString(-1997742808));
        var first = (ElementInfo)x;
        var second = (ElementInfo)y;
        if (first.Depth() < second.Depth())
            return -1;
        if (first.Depth() > second.Depth())
            return 1;
        if (first.Bounds().Y != second.Bounds().Y)
            return first.Bounds().Y.CompareTo(second.Bounds().Y);
        if (first.Bounds().X != second.Bounds().X)
            return first.Bounds().X.CompareTo(second.Bounds().X);
        return -1;
    }
}
