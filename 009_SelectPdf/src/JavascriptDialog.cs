/// <summary>
/// Describes a script dialog raised by the page: its kind, its message and its default prompt text.
/// </summary>
internal sealed class JavascriptDialog
{
	private RequestOptions type;

	/// <summary>
	/// Both strings start empty rather than null.
	/// </summary>
	private string defaultPrompt = string.Empty;

	private string message = string.Empty;

	public RequestOptions Type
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

	public string DefaultPrompt
	{
		get
		{
			return defaultPrompt;
		}
		set
		{
			defaultPrompt = value;
		}
	}

	public string Message
	{
		get
		{
			return message;
		}
		set
		{
			message = value;
		}
	}
}
