/*
 * Orders page layout items for sorting. Items are compared first by page number, then by the top
 * edge, left edge, height and width of their bounds. The result is that items read page by page,
 * top to bottom, then left to right.
 */
using System;
using System.Drawing;
using System.Collections;
internal sealed class BoundsOrderComparer : IComparer
{
	public int Compare(object first, object second)
	{
		// Both arguments must be PageLayout7; anything else, including null, throws before any
		// comparison is made.
		if (!(first is PageLayout7) || !(second is PageLayout7))
		{
			throw new Exception(StringResolver.Decode(-75728715));
		}
		PageLayout7 left = (PageLayout7)first;
		PageLayout7 right = (PageLayout7)second;
		if (left.GetPageNumber() < right.GetPageNumber())
		{
			return -1;
		}
		if (left.GetPageNumber() > right.GetPageNumber())
		{
			return 1;
		}
		RectangleF leftBounds = left.GetBounds();
		RectangleF rightBounds = right.GetBounds();
		if (leftBounds.Y != rightBounds.Y)
		{
			// The float values are compared directly and the sign of the result sets the order: top
			// edges 10.0 and 4.0 give a positive result, so the left item sorts after the right one.
			return leftBounds.Y.CompareTo(rightBounds.Y);
		}
		if (leftBounds.X != rightBounds.X)
		{
			return leftBounds.X.CompareTo(rightBounds.X);
		}
		if (leftBounds.Height != rightBounds.Height)
		{
			return leftBounds.Height.CompareTo(rightBounds.Height);
		}
		if (leftBounds.Width != rightBounds.Width)
		{
			return leftBounds.Width.CompareTo(rightBounds.Width);
		}
		return -1;
	}
}
