/// <summary>
/// Pairs a frame with the kind of navigation it went through.
/// </summary>
internal sealed class FrameNavigation
{
	private FrameInfo frame;

	private NavigationType type;

	public FrameInfo Frame
	{
		get
		{
			return frame;
		}
		set
		{
			frame = value;
		}
	}

	public NavigationType Type
	{
		get
		{
			return type;
		}
		set
		{
			type = value;
		}
	}
}
