/*
 * Orders OrderedRegion objects for a non-generic sort. It compares the order value first, then the
 * top edge, then the left edge, and finally puts larger heights and then larger widths before
 * smaller ones.
 */
using System;
using System.Collections;

internal sealed class RectangleOrderComparer : IComparer {
    public int Compare(object x, object y) {
        // Any other argument type, including null, throws instead of being sorted.
        if (!(x is OrderedRegion) || !(y is OrderedRegion))
            throw new Exception(ResourceStrings.GetString(-1997746665));
        var first = (OrderedRegion)x;
        var second = (OrderedRegion)y;
        if (first.GetOrder() < second.GetOrder())
            return -1;
        if (first.GetOrder() > second.GetOrder())
            return 1;
        var rect = first.GetBounds();
        var firstTop = rect.Y;
        var secondRect = second.GetBounds();
        if (firstTop != secondRect.Y) {
            rect = first.GetBounds();
            var top = rect.Y;
            rect = second.GetBounds();
            // Sorts top-down: a region at Y 20 against one at Y 50 returns a negative value, so it
            // comes first; the sign of the float difference is returned.
            return Math.Sign(top - rect.Y);
        }
        rect = first.GetBounds();
        var firstLeft = rect.X;
        rect = second.GetBounds();
        if (firstLeft != rect.X) {
            rect = first.GetBounds();
            var left = rect.X;
            rect = second.GetBounds();
            return Math.Sign(left - rect.X);
        }
        rect = first.GetBounds();
        var firstHeight = rect.Height;
        rect = second.GetBounds();
        if (firstHeight != rect.Height) {
            rect = first.GetBounds();
            // Negating the first height puts taller regions first: heights 100 and 40 give the sign
            // of -100 + 40 = -60.
            var negativeHeight = -rect.Height;
            rect = second.GetBounds();
            return Math.Sign(negativeHeight + rect.Height);
        }
        rect = first.GetBounds();
        var firstWidth = rect.Width;
        rect = second.GetBounds();
        if (firstWidth != rect.Width) {
            rect = first.GetBounds();
            var negativeWidth = -rect.Width;
            rect = second.GetBounds();
            return Math.Sign(negativeWidth + rect.Width);
        }
        return -1;
    }
}
