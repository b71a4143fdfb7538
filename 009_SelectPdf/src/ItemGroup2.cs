/*
 * A placed item that groups text layouts under a nesting depth. The array is stored and returned
 * as given, not copied, so callers share it.
 */
using System.Drawing;

internal sealed class ItemGroup2 : PlacedItem
{
	internal ItemGroup2(PdfPage4 renderLocation, RectangleF parentBounds, int level, TextLayout3[] otherItems) : base(renderLocation, parentBounds)
	{
		this.depth = level;
		this.items = otherItems;
	}

	internal TextLayout3[] Items()
	{
		return this.items;
	}

	public int Depth()
	{
		return this.depth;
	}

	private TextLayout3[] items;

	private int depth;
}
