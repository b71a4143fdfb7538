/*
 * Property bags for protocol data: a window id with its bounds, two kinds of frame reference, and
 * a decimal rate.
 */
#nullable disable

internal sealed class WindowInfo
{
	public int WindowId { get; set; }

	public WindowBounds Bounds { get; set; }
}

internal sealed class FrameRef2
{
	public string FrameId { get; set; }
}

internal sealed class RateSetting
{
	public decimal Rate { get; set; }
}

internal class FrameLocator
{
	public string FrameId { get; set; }
}
