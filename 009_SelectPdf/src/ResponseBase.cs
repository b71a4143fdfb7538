/*
 * Wraps a browser response. Derived types set the address, URL, status, headers, security details,
 * timing and originating request through init accessors, and they supply the body bytes and the
 * cache flag. Text reading decodes those bytes as UTF-8, and the JSON helpers build on that text,
 * so every body read goes through ReadBytesAsync.
 */
using System.Collections.Generic;
using System.Net;
using System.Text;
using System.Text.Json;
using System.Threading.Tasks;

internal abstract class ResponseBase<TRequest> : EncodedImage where TRequest : RequestBase2
{

	private readonly AddressInfo remoteAddress;

	private readonly string url;

	private readonly HttpStatusCode status;

	private readonly string statusText;

	private readonly Dictionary<string, string> headers;

	private readonly CertificateInfo2 securityDetails;

	private readonly bool fromServiceWorker;

	private readonly RequestTiming timing;

	private readonly TRequest request;

	public AddressInfo RemoteAddress
	{
		get
		{
			return remoteAddress;
		}
		protected init
		{
			remoteAddress = value;
		}
	}

	public string Url
	{
		get
		{
			return url;
		}
		protected init
		{
			url = value;
		}
	}

	public bool Ok
	{
		get
		{
			// A status of 0 counts as success, along with 200 to 299; for example, 204 gives true
			// and 304 gives false.
			if ((int)Status == 0)
			{
				return true;
			}
			if ((int)Status >= 200)
			{
				return (int)Status <= 299;
			}
			return false;
		}
	}

	public HttpStatusCode Status
	{
		get
		{
			return status;
		}
		protected init
		{
			status = value;
		}
	}

	public string StatusText
	{
		get
		{
			return statusText;
		}
		protected init
		{
			statusText = value;
		}
	}

	public Dictionary<string, string> Headers
	{
		get
		{
			return headers;
		}
		protected init
		{
			headers = value;
		}
	}

	/// <summary>
	/// Through the interface the request is seen as RequestBase2, while derived types keep it typed
	/// as TRequest.
	/// </summary>
	RequestBase2 EncodedImage.Request => Request;

	public CertificateInfo2 SecurityDetails
	{
		get
		{
			return securityDetails;
		}
		protected init
		{
			securityDetails = value;
		}
	}

	public bool FromServiceWorker
	{
		get
		{
			return fromServiceWorker;
		}
		protected init
		{
			fromServiceWorker = value;
		}
	}

	public abstract bool FromCache
	{
		get;
	}

	public FrameInfo Frame => Request.Frame;

	public RequestTiming Timing
	{
		get
		{
			return timing;
		}
		protected init
		{
			timing = value;
		}
	}

	protected TRequest Request
	{
		get
		{
			return request;
		}
		init
		{
			request = value;
		}
	}

	public abstract ValueTask<byte[]> ReadBytesAsync();

	public async Task<string> __n6d815cadc2699bc2c02017ba()
	{
		// ConfigureAwait(false) lets the continuation run without the caller's synchronization
		// context.
		return Encoding.UTF8.GetString(await ReadBytesAsync().ConfigureAwait(continueOnCapturedContext: false));
	}

	public async Task<JsonDocument> ParseJsonAsync(JsonDocumentOptions options = default)
	{
		// The returned JsonDocument holds pooled memory, so the caller should dispose it.
		return JsonDocument.Parse(await __n6d815cadc2699bc2c02017ba().ConfigureAwait(continueOnCapturedContext: false), options);
	}

	public async Task<T> DeserializeJsonAsync<T>(JsonSerializerOptions options = null)
	{
		// A null options argument falls back to JsonDefaults.DefaultJsonSerializerSettings.
		return JsonSerializer.Deserialize<T>(await __n6d815cadc2699bc2c02017ba().ConfigureAwait(continueOnCapturedContext: false), options ?? JsonDefaults.DefaultJsonSerializerSettings.Value);
	}
}
