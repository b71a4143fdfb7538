/*
 * Holds settings with their defaults, a logging hook, and a helper that flattens a
 * NameValueCollection.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Drawing;
using System.Threading;

internal sealed class ClientOptions {
	public string Host;

	public int TimeoutMs = 5000;

	public int MaxRetries = 5;

	public int RetryDelayMs = 1000;

	public string Username;

	public bool KeepAlive = true;

	public string Note = string.Empty;

	public string Password;

	public bool UseProxy = true;

	public Size ImageSize;

	public bool UseCache;

	public SizeF ScaleFactor;

	public bool AllowZoom;

	public bool Verbose;

	public int Width;

	public int Height;

	public bool Validate = true;

	public bool EnableDebug;

	public bool Compress;

	public bool Trim;

	public string Comment = string.Empty;

	public bool Normalize = true;

	public int BatchSize = 50;

	public bool Pretty;

	public string Title;

	public string Subtitle;

	public string Footer;

	public string Header;

	public string[] Tags;

	public int? MaxItems;

	public string[] Aliases;

	public string[] Excludes;

	public string[] Includes;

	public string Prefix;

	public string Suffix;

	public string Separator;

	public string Culture;

	public string TimeZone;

	public string Encoding;

	public int Retries;

	public int Offset;

	public string Locale;

	public int Level;

	public string Scheme;

	public string Realm;

	public int PoolSize = 20;

	public NameValueCollection Headers;

	public NameValueCollection Cookies;

	public NameValueCollection QueryParams;

	public string Referrer;

	public string UserAgent;

	public int Limit = -1;

	public int QueueLimit = 20;

	public bool Secure;

	public bool Persistent;

	public bool Async;

	public string Mode;

	public int Priority;

	public string DefaultName = StringResolver.Decode(-75672941);

	public Semaphore ConcurrencyGate;

	public LogSink LogSink;

	public ClientOptions() {
	}

	/// <summary>
	/// Messages go to LogSink when one is set; otherwise they go to DiagnosticLog, never both.
	/// </summary>
	public void Log(string message) {
		if (LogSink != null) {
			LogSink.Invoke(message);
		}
		else {
			DiagnosticLog.Write(message);
		}
	}

	/// <summary>
	/// Returns null, not an empty dictionary, for a null or empty collection. A key holding several
	/// values yields the comma-joined string from the collection's indexer, and a null key makes
	/// Dictionary.Add throw.
	/// </summary>
	internal static Dictionary<string, string> ToDictionary(NameValueCollection collection) {
		if (collection == null || collection.Count == 0) {
			return null;
		}
		Dictionary<string, string> result = new Dictionary<string, string>();
		string[] allKeys = collection.AllKeys;
		foreach (string key in allKeys) {
			result.Add(key, collection[key]);
		}
		return result;
	}
}
