/*
 * Holds one rectangle of layout bounds; RectangleF is a value type, so both get and set copy it.
 */
using System.Drawing;

internal sealed class BoundsHolder3
{
	public BoundsHolder3(RectangleF inscribedRectangle)
	{
		this.bounds = inscribedRectangle;
	}

	public RectangleF Bounds()
	{
		return this.bounds;
	}

	public void Bounds(RectangleF value)
	{
		this.bounds = value;
	}

	private RectangleF bounds;
}
