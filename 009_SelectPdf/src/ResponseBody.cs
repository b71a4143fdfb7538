/// <summary>
/// Holds a response body as text, plus a flag telling whether that text is base64 encoded.
/// </summary>
internal sealed class ResponseBody
{
	private string body;

	private bool base64Encoded;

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

	public bool Base64Encoded
	{
		get
		{
			return base64Encoded;
		}
		set
		{
			base64Encoded = value;
		}
	}
}
