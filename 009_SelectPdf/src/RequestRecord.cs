/// <summary>
/// Wraps one request id string, settable and null until assigned.
/// </summary>
internal sealed class RequestRecord
{
	private string requestId;

	public string RequestId
	{
		get
		{
			return requestId;
		}
		set
		{
			requestId = value;
		}
	}
}
