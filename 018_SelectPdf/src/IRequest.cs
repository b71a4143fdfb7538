/*
 * Describes an intercepted request: its URL, method, headers, post data, resource kind, frame,
 * initiator and redirect chain, plus its response and failure text. ContinueRequest,
 * RespondToRequest and AbortRequest each take overrides or options and a nullable priority.
 * IsInterceptResolutionHandled and InterceptResolutionState expose how the interception was
 * resolved.
 */
using System.Collections.Generic;

using System.Net.Http;


using System.Threading.Tasks;



internal interface IRequest
{
    ResponseInfo Response { get; }

    string FailureText { get; }

    string Id { get; }

    string InterceptionId { get; }

    ResourceKind ResourceType { get; }

    IFrame Frame { get; }

    bool IsNavigationRequest { get; }

    HttpMethod Method { get; }

    string PostData { get; }

    Dictionary<string, string> Headers { get; }

    string Url { get; }

    IRequest[] RedirectChain { get; }

    RequestInitiator2 Initiator { get; }

    bool HasPostData { get; }

    bool IsInterceptResolutionHandled { get; }

    InterceptState InterceptResolutionState { get; }

    Task ContinueRequest(ContinueOverrides overrides, int? priority);

    Task RespondToRequest(RespondOverrides overrides, int? priority);

    Task AbortRequest(AbortOptions options, int? priority);

    Task<string> GetPostDataAsync();

}
