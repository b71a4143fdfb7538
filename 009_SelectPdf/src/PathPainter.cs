/*
 * Draws an image into a layout item's bounds at a given factor. The builder state is saved before
 * aood sets the factor and restored afterwards, so the factor affects only this image.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

internal sealed class PathPainter : LayoutItem3
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private ImageSource2 Image;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private RectangleF Bounds = RectangleF.Empty;
	public PathPainter(ImageSource2 image, RectangleF bounds, float factor)
		: base(bounds)
	{
		Image = image;
		Bounds = bounds;
		RenderContext savedState = GetBuilder().aoom();
		GetBuilder().aood(factor);
		GetBuilder().aonl(Image, 0f, 0f, bounds.Width, bounds.Height);
		GetBuilder().aonl(savedState);
	}
}
