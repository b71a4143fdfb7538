/// <summary>
/// Holds a fetched response for one request id: status code, headers and body, with the status
/// phrase taken from the code.
/// </summary>
internal sealed class FetchResponse
{
	private string requestId;

	private int responseCode;

	private NameValuePair2[] responseHeaders;

	private string body;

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

	public int ResponseCode
	{
		get
		{
			return responseCode;
		}
		set
		{
			responseCode = value;
		}
	}

	/// <summary>
	/// Computed on every read from ResponseCode, so it always matches the current code.
	/// </summary>
	public string ResponsePhrase => HttpStatusPhrases.GetPhrase(ResponseCode);

	public NameValuePair2[] ResponseHeaders
	{
		get
		{
			return responseHeaders;
		}
		set
		{
			responseHeaders = value;
		}
	}

	public string Body
	{
		get
		{
			return body;
		}
		set
		{
			body = value;
		}
	}
}
