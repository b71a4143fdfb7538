/// <summary>
/// Pairs a data string with a stream string, both settable without checks.
/// </summary>
internal sealed class StreamReference2
{
	private string data;

	private string stream;

	public string Data
	{
		get
		{
			return data;
		}
		set
		{
			data = value;
		}
	}

	public string Stream
	{
		get
		{
			return stream;
		}
		set
		{
			stream = value;
		}
	}
}
