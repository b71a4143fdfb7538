/*
 * Describes an intercepted network request: its identity, method, headers, URL, post data, frame,
 * redirect chain and initiator, and whether its interception is already resolved. Continue,
 * Respond and Abort are the three ways to resolve it, and each takes a nullable priority.
 */
using System.Collections.Generic;
using System.Net.Http;
using System.Threading.Tasks;

internal interface RequestBase2
{
	EncodedImage Response { get; }
	string FailureText { get; }
	string Id { get; }
	string InterceptionId { get; }
	ResourceType ResourceType { get; }
	FrameInfo Frame { get; }
	bool IsNavigationRequest { get; }
	HttpMethod Method { get; }
	string PostData { get; }
	Dictionary<string, string> Headers { get; }
	string Url { get; }
	RequestBase2[] RedirectChain { get; }
	Initiator Initiator { get; }
	bool HasPostData { get; }
	bool IsInterceptResolutionHandled { get; }
	InterceptResolutionState InterceptResolutionState { get; }
	/// <summary>
	/// The priority is an int? so callers can pass null; these signatures do not say how null
	/// compares with explicit values.
	/// </summary>
	Task Continue(ContinueOverrides overrides, int? priority);
	Task Respond(HttpResponse2 response, int? priority);
	Task Abort(AbortOverrides overrides, int? priority);
	/// <summary>
	/// Fetches post data asynchronously, separately from the synchronous PostData and HasPostData
	/// members.
	/// </summary>
	Task<string> FetchPostData();
}
