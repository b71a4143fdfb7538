/*
 * Integer width and height that convert implicitly to SizeF, so they can be passed wherever
 * System.Drawing expects float sizes.
 */
using System.Diagnostics;
using System.Drawing;

internal struct IntSize
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Width;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Height;

	public static implicit operator SizeF(IntSize size)
	{
		return new SizeF(size.Width, size.Height);
	}
}
