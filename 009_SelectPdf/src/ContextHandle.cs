/// <summary>
/// Wraps a single string id naming a browser context.
/// </summary>
internal sealed class ContextHandle
{
	private string id;

	public string Id
	{
		get
		{
			return id;
		}
		set
		{
			id = value;
		}
	}
}
