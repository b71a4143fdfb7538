/// <summary>
/// Holds a context, a source canvas and an enabled flag that travel together through a call; only
/// the enabled flag can change after construction.
/// </summary>
internal sealed class CallState
{
	private Context context;

	private Canvas source;

	private bool enabled;

	public CallState(Context context, Canvas source, bool enabled)
	{
		this.context = context;
		this.source = source;
		this.enabled = enabled;
	}

	public Context GetContext()
	{
		return context;
	}

	public Canvas GetSource()
	{
		return source;
	}

	public bool IsEnabled()
	{
		return enabled;
	}

	public void SetEnabled(bool value)
	{
		enabled = value;
	}
}
