/*
 * Pairs a rectangle-bounded element on a page with a fixed slot index given at construction.
 */
using System.Diagnostics;
using System.Drawing;

internal sealed class PositionedShape : BoundedElement2
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int slotIndex;

	internal PositionedShape(RectangleF bounds, PdfPage4 page, int slotIndex) : base(bounds, page)
	{
		this.slotIndex = slotIndex;
	}

	public int GetSlotIndex()
	{
		return this.slotIndex;
	}
}
