/// <summary>
/// Holds one touch event for the browser: an event type, its touch points and a modifier value;
/// only TouchPoints can be set from outside the assembly.
/// </summary>
internal sealed class TouchEventArgs
{
	private string type;

	private TouchPoint[] touchPoints;

	private int modifiers;

	public string Type
	{
		get
		{
			return type;
		}
		internal set
		{
			type = value;
		}
	}

	public TouchPoint[] TouchPoints
	{
		get
		{
			return touchPoints;
		}
		set
		{
			touchPoints = value;
		}
	}

	public int Modifiers
	{
		get
		{
			return modifiers;
		}
		internal set
		{
			modifiers = value;
		}
	}
}
