/*
 * Holds download entries grouped under string keys, each key mapping to an array of platform and
 * URL pairs.
 */
using System.Collections.Generic;

internal sealed class DownloadIndex
{
	internal sealed class DownloadEntry
	{
		private string platform;

		private string url;

		public string Platform
		{
			get
			{
				return platform;
			}
			set
			{
				platform = value;
			}
		}

		public string Url
		{
			get
			{
				return url;
			}
			set
			{
				url = value;
			}
		}
	}

	/// <summary>
	/// Null until assigned; the setter replaces the whole dictionary.
	/// </summary>
	private Dictionary<string, DownloadEntry[]> downloads;

	public Dictionary<string, DownloadEntry[]> Downloads
	{
		get
		{
			return downloads;
		}
		set
		{
			downloads = value;
		}
	}
}
