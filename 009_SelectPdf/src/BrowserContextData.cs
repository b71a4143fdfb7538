/// <summary>
/// Carries a single browser context identifier string, null until set.
/// </summary>
internal sealed class BrowserContextData
{
	public string BrowserContextId { get; set; }
}
