/// <summary>
/// Holds one display's position, size and work-area insets, plus an optional pixel ratio, rotation,
/// colour depth, label and internal flag, each null until set.
/// </summary>
internal sealed class DisplayInfo
{
	public int Left { get; set; }

	public int Top { get; set; }

	public int Width { get; set; }

	public int Height { get; set; }

	public Margins4 WorkAreaInsets { get; set; }

	public double? DevicePixelRatio { get; set; }

	public int? Rotation { get; set; }

	public int? ColorDepth { get; set; }

	public string Label { get; set; }

	public bool? IsInternal { get; set; }
}
