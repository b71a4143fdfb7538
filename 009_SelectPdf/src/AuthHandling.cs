/// <summary>
/// Carries a flag for handling auth requests together with the URL pattern rules to apply.
/// </summary>
internal sealed class AuthHandling
{
	private bool handleAuthRequests;

	private UrlPatternRule[] patterns;

	public bool HandleAuthRequests
	{
		get
		{
			return handleAuthRequests;
		}
		set
		{
			handleAuthRequests = value;
		}
	}

	public UrlPatternRule[] Patterns
	{
		get
		{
			return patterns;
		}
		set
		{
			patterns = value;
		}
	}

	/// <summary>
	/// One rule holding a URL pattern string, set through the constructor or the property.
	/// </summary>
	internal sealed class UrlPatternRule
	{
		private string urlPattern;

		public string UrlPattern
		{
			get
			{
				return urlPattern;
			}
			set
			{
				urlPattern = value;
			}
		}

		public UrlPatternRule(string urlPattern)
		{
			this.urlPattern = urlPattern;
		}
	}
}
