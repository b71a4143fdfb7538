/*
 * Holds the description of one browser target as it is read from JSON: its kind, URL, IDs, opener,
 * attachment state and subtype. Every property is a plain get/set pair with no validation, so
 * missing JSON fields leave nulls, or false for Attached.
 */
using System.Text.Json.Serialization;

internal sealed class TargetInfo
{
	private TargetKind type;

	private string url;

	private string targetId;

	private string browserContextId;

	private string openerId;

	private bool attached;

	private string subtype;

	public TargetKind Type
	{
		get
		{
			return type;
		}
		set
		{
			type = value;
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

	public string TargetId
	{
		get
		{
			return targetId;
		}
		set
		{
			targetId = value;
		}
	}

	/// <summary>
	/// This one value is read through ContextIdConverter rather than the default string handling.
	/// </summary>
	[JsonConverter(typeof(ContextIdConverter))]
	public string BrowserContextId
	{
		get
		{
			return browserContextId;
		}
		set
		{
			browserContextId = value;
		}
	}

	public string OpenerId
	{
		get
		{
			return openerId;
		}
		set
		{
			openerId = value;
		}
	}

	public bool Attached
	{
		get
		{
			return attached;
		}
		set
		{
			attached = value;
		}
	}

	public string Subtype
	{
		get
		{
			return subtype;
		}
		set
		{
			subtype = value;
		}
	}
}
