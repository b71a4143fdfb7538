/*
 * Holds one network request's method, URL, fragment, headers and post data in settable properties.
 * PostData is read and written through PostDataConverter whenever System.Text.Json processes it.
 */
using System.Collections.Generic;
using System.Net.Http;
using System.Text.Json.Serialization;

internal sealed class NetworkRequest
{
	private HttpMethod method;

	private string postData;

	/// <summary>
	/// Starts empty so that Headers is non-null on a new instance, though the setter accepts null.
	/// </summary>
	private Dictionary<string, string> headers = new Dictionary<string, string>();

	private string url;

	private string urlFragment;

	/// <summary>
	/// Nullable, so an unset value stays distinct from false.
	/// </summary>
	private bool? hasPostData;

	private PostDataEntry[] postDataEntries;

	public NetworkRequest()
	{
	}

	public HttpMethod Method
	{
		get
		{
			return this.method;
		}
		set
		{
			this.method = value;
		}
	}

	[JsonConverter(typeof(PostDataConverter))]
	public string PostData
	{
		get
		{
			return this.postData;
		}
		set
		{
			this.postData = value;
		}
	}

	public Dictionary<string, string> Headers
	{
		get
		{
			return this.headers;
		}
		set
		{
			this.headers = value;
		}
	}

	public string Url
	{
		get
		{
			return this.url;
		}
		set
		{
			this.url = value;
		}
	}

	public string UrlFragment
	{
		get
		{
			return this.urlFragment;
		}
		set
		{
			this.urlFragment = value;
		}
	}

	public bool? HasPostData
	{
		get
		{
			return this.hasPostData;
		}
		set
		{
			this.hasPostData = value;
		}
	}

	public PostDataEntry[] PostDataEntries
	{
		get
		{
			return this.postDataEntries;
		}
		set
		{
			this.postDataEntries = value;
		}
	}
}
