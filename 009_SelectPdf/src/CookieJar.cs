/// <summary>
/// Holds a settable eyi array, stored by reference and null until assigned.
/// </summary>
internal sealed class CookieJar
{
	private eyi[] cookies;

	public eyi[] Cookies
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
