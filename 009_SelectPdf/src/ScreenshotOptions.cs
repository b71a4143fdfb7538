/// <summary>
/// Gathers the settings for one browser screenshot: image format and quality, an optional clip
/// region, whether to capture beyond the viewport, and two optional flags.
/// </summary>
internal sealed class ScreenshotOptions
{
	private string format;

	private int quality;

	private ScaleSettings clip;

	private bool captureBeyondViewport;

	/// <summary>
	/// Nullable, so leaving it unset can be told apart from an explicit false; the same holds for
	/// optimizeForSpeed.
	/// </summary>
	private bool? fromSurface;

	private bool? optimizeForSpeed;

	public string Format
	{
		get
		{
			return format;
		}
		set
		{
			format = value;
		}
	}

	public int Quality
	{
		get
		{
			return quality;
		}
		set
		{
			quality = value;
		}
	}

	public ScaleSettings Clip
	{
		get
		{
			return clip;
		}
		set
		{
			clip = value;
		}
	}

	public bool CaptureBeyondViewport
	{
		get
		{
			return captureBeyondViewport;
		}
		set
		{
			captureBeyondViewport = value;
		}
	}

	public bool? FromSurface
	{
		get
		{
			return fromSurface;
		}
		set
		{
			fromSurface = value;
		}
	}

	public bool? OptimizeForSpeed
	{
		get
		{
			return optimizeForSpeed;
		}
		set
		{
			optimizeForSpeed = value;
		}
	}
}
