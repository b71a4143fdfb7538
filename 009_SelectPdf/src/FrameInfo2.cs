/// <summary>
/// Records a frame's id and the id of its parent frame as plain settable strings.
/// </summary>
internal sealed class FrameInfo2
{
	private string frameId;

	private string parentFrameId;

	public string FrameId
	{
		get
		{
			return frameId;
		}
		set
		{
			frameId = value;
		}
	}

	public string ParentFrameId
	{
		get
		{
			return parentFrameId;
		}
		set
		{
			parentFrameId = value;
		}
	}
}
