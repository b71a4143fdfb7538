/// <summary>
/// Plain settable description of an emulated display. No property checks its value, so zero or
/// negative sizes pass through unchanged.
/// </summary>
internal sealed class DeviceMetrics2
{
	private bool mobile;

	private int width;

	private int height;

	/// <summary>
	/// Stored as a double, so fractional ratios such as 1.5 are kept exactly as given.
	/// </summary>
	private double deviceScaleFactor;

	private ekn screenOrientation;

	public bool Mobile
	{
		get
		{
			return mobile;
		}
		set
		{
			mobile = value;
		}
	}

	public int Width
	{
		get
		{
			return width;
		}
		set
		{
			width = value;
		}
	}

	public int Height
	{
		get
		{
			return height;
		}
		set
		{
			height = value;
		}
	}

	public double DeviceScaleFactor
	{
		get
		{
			return deviceScaleFactor;
		}
		set
		{
			deviceScaleFactor = value;
		}
	}

	public ekn ScreenOrientation
	{
		get
		{
			return screenOrientation;
		}
		set
		{
			screenOrientation = value;
		}
	}
}
