/// <summary>
/// Describes network throttling for the browser: the URL pattern it targets, an offline switch,
/// added latency, and download and upload throughput limits.
/// </summary>
internal sealed class NetworkConditions
{
	private string urlPattern;

	private bool offline;

	/// <summary>
	/// Plain doubles with no range check in this class.
	/// </summary>
	private double latency;

	private double downloadThroughput;

	private double uploadThroughput;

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

	public bool Offline
	{
		get
		{
			return offline;
		}
		set
		{
			offline = value;
		}
	}

	public double Latency
	{
		get
		{
			return latency;
		}
		set
		{
			latency = value;
		}
	}

	public double DownloadThroughput
	{
		get
		{
			return downloadThroughput;
		}
		set
		{
			downloadThroughput = value;
		}
	}

	public double UploadThroughput
	{
		get
		{
			return uploadThroughput;
		}
		set
		{
			uploadThroughput = value;
		}
	}
}
