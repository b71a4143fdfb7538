/// <summary>
/// The browser identity used when loading content.
/// </summary>
internal sealed class BrowserProfile
{
	/// <summary>
	/// These are plain auto-properties: nothing is validated and each stays null until set.
	/// </summary>
	public string UserAgent { get; set; }

	public UserAgentData UserAgentMetadata { get; set; }

	public string Platform { get; set; }
}
