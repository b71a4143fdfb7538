/// <summary>
/// Pairs a configuration string with an on/off flag; both are plain settable values with no checks.
/// </summary>
internal sealed class FeatureConfig
{
	private string configuration;

	private bool enabled;

	public string Configuration
	{
		get
		{
			return configuration;
		}
		set
		{
			configuration = value;
		}
	}

	public bool Enabled
	{
		get
		{
			return enabled;
		}
		set
		{
			enabled = value;
		}
	}
}
