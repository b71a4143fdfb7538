/*
 * Describes one network request as serializable properties: method, URL and fragment, headers, and
 * post data in string and entry forms. All members are plain get/set pairs with no checks between
 * them.
 */
using System.Collections.Generic;
using System.Net.Http;
using System.Text.Json.Serialization;

#pragma warning disable 1591

internal sealed class NetworkRequest
{
	private HttpMethod method;
	private string postData;
	/// <summary>
	/// Starts as an empty dictionary so headers can be added at once; the setter replaces it
	/// wholesale, null included.
	/// </summary>
	private Dictionary<string, string> headers = new Dictionary<string, string>();
	private string url;
	private string urlFragment;
	private bool? hasPostData;
	private PostDataEntry[] postDataEntries;

	public HttpMethod Method
	{
		get
		{
			return method;
		}

		set
		{
			method = value;
		}
	}

	/// <summary>
	/// System.Text.Json reads and writes this property through PostDataJsonConverter instead of its
	/// default string handling.
	/// </summary>
	[JsonConverter(typeof(PostDataJsonConverter))]
	public string PostData
	{
		get
		{
			return postData;
		}

		set
		{
			postData = value;
		}
	}

	public Dictionary<string, string> Headers
	{
		get
		{
			return headers;
		}

		set
		{
			headers = value;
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

	public string UrlFragment
	{
		get
		{
			return urlFragment;
		}

		set
		{
			urlFragment = value;
		}
	}

	/// <summary>
	/// Nullable, so an unset value stays distinct from false.
	/// </summary>
	public bool? HasPostData
	{
		get
		{
			return hasPostData;
		}

		set
		{
			hasPostData = value;
		}
	}

	public PostDataEntry[] PostDataEntries
	{
		get
		{
			return postDataEntries;
		}

		set
		{
			postDataEntries = value;
		}
	}

}
