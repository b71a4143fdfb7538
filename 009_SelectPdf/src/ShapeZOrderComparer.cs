/*
 * Orders text regions for sorting. Lower priority comes first, then the higher top edge, then the
 * left edge; among equal positions, the taller region and then the wider region come first.
 * Position and size differences are returned as their sign, and regions that match on every
 * key give -1.
 */
using System;
using System.Collections;
using System.Drawing;

internal sealed class ShapeZOrderComparer : IComparer
{
    public int Compare(object a, object b)
    {
        // Both arguments must be TextRegion2; anything else, including null, throws.
        if (!(a is TextRegion2) || !(b is TextRegion2))
        {
            throw new Exception("Parameters types mismatced");
        }
        TextRegion2 diagnostic1 = (TextRegion2)a;
        TextRegion2 diagnostic2 = (TextRegion2)b;
        if (diagnostic1.GetPriority() < diagnostic2.GetPriority())
        {
            return -1;
        }
        if (diagnostic1.GetPriority() > diagnostic2.GetPriority())
        {
            return 1;
        }
        RectangleF rectangle = diagnostic2.GetBounds();
        float left = rectangle.Y;
        rectangle = diagnostic1.GetBounds();
        if (rectangle.Y != left)
        {
            rectangle = diagnostic1.GetBounds();
            RectangleF rect = diagnostic2.GetBounds();
            // Example: a Y of 10.0 against 4.5 returns a positive value, which places a after b.
            return Math.Sign(rectangle.Y - rect.Y);
        }
        rectangle = diagnostic2.GetBounds();
        left = rectangle.X;
        rectangle = diagnostic1.GetBounds();
        if (rectangle.X != left)
        {
            rectangle = diagnostic1.GetBounds();
            RectangleF rect = diagnostic2.GetBounds();
            return Math.Sign(rectangle.X - rect.X);
        }
        rectangle = diagnostic2.GetBounds();
        left = rectangle.Height;
        rectangle = diagnostic1.GetBounds();
        if (rectangle.Height != left)
        {
            rectangle = diagnostic1.GetBounds();
            RectangleF rect = diagnostic2.GetBounds();
            // The reversed sign puts the larger box first: heights of 20 against 30 return a positive
            // value, so a sorts after b.
            return Math.Sign(-rectangle.Height + rect.Height);
        }
        rectangle = diagnostic2.GetBounds();
        left = rectangle.Width;
        rectangle = diagnostic1.GetBounds();
        if (rectangle.Width != left)
        {
            rectangle = diagnostic1.GetBounds();
            RectangleF rect = diagnostic2.GetBounds();
            return Math.Sign(-rectangle.Width + rect.Width);
        }

        return -1;
    }
}
