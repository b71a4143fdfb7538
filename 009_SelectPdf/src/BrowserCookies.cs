/*
 * Pairs a browser context id with its cookie array; both are plain properties, and the array is
 * stored by reference.
 */
#pragma warning disable 1591

internal sealed class BrowserCookies
{
	private string browserContextId;
	private BrowserCookie[] cookies;

	public string BrowserContextId
	{
		get
		{
			return browserContextId;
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
			return cookies;
		}

		set
		{
			cookies = value;
		}
	}

}
