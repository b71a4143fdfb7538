/// <summary>
/// Pairs a browser context id with an array of BrowserCookie values, both unvalidated and null
/// until set.
/// </summary>
internal sealed class BrowserContextInfo
{
	private string browserContextId;

	private BrowserCookie[] cookies;

	public string BrowserContextId
	{
		get
		{
			return this.browserContextId;
		}
		set
		{
			this.browserContextId = value;
		}
	}

	public BrowserCookie[] Cookies
	{
		get
		{
			return this.cookies;
		}
		set
		{
			this.cookies = value;
		}
	}
}
