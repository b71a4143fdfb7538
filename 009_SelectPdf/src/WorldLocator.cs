/// <summary>
/// Names a world together with a source string, both stored as given with no checks.
/// </summary>
internal sealed class WorldLocator
{
	private string source;

	private string worldName;

	public string Source
	{
		get
		{
			return source;
		}
		set
		{
			source = value;
		}
	}

	public string WorldName
	{
		get
		{
			return worldName;
		}
		set
		{
			worldName = value;
		}
	}
}
