/*
 * Fetches a URL over HTTP GET and returns the body either as a raw string or deserialized as JSON
 * into T using shared serializer options. Each call creates and disposes its own HttpClient.
 */
using System;
using System.Net.Http;
using System.Text.Json;
using System.Threading.Tasks;
using Select.Pdf;

namespace Select.Pdf;

internal static class HttpFetcher
{
	public static async Task<T> FetchJsonAsync<T>(string url)
	{
		using (HttpClient httpClient = new HttpClient())
		{
			// ConfigureAwait(false) resumes off the caller's synchronization context; non-success
			// status codes raise an exception from GetStringAsync.
			string json = await httpClient.GetStringAsync(url).ConfigureAwait(continueOnCapturedContext: false);
			return JsonSerializer.Deserialize<T>(json, JsonDefaults.DefaultJsonSerializerSettings.Value);
		}
	}

	internal static async Task<string> FetchJsonAsync(string url)
	{
		using (HttpClient httpClient = new HttpClient())
		{
			// The body is returned unparsed despite the method name; callers parse it themselves.
			return await httpClient.GetStringAsync(url).ConfigureAwait(continueOnCapturedContext: false);
		}
	}
}
