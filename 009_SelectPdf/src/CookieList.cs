/// <summary>
/// Wraps the cookie entries that a browser protocol response returns as one array.
/// </summary>
internal sealed class CookieList
{
    public CookieEntry[] Cookies { get; set; }
}
