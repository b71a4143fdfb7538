/*
 * Describes a tool and invokes it through a WebMcpClient. InvokeAsync sends the input, then waits
 * for the response event whose Id matches the invocation id the send returned.
 */
using System;
using System.Text.Json;
using System.Threading.Tasks;

internal sealed class ToolDefinition
{
    public string Name { get; init; }
    public string Description { get; init; }
    public object InputSchema { get; init; }
    public DocumentFlags Annotations { get; init; }
    public FrameInfo Frame { get; init; }
    public CallFrame Location { get; init; }

    internal WebMcpClient WebMcp { get; init; }

    #region

    public async Task<CallResult> InvokeAsync(object input)
    {
        var invocationId = new TaskCompletionSource<string>(TaskCreationOptions.RunContinuationsAsynchronously);

        var tcs =  new TaskCompletionSource<CallResult>(TaskCreationOptions.RunContinuationsAsynchronously);
        EventHandler<CallResult> handler = null;
        handler = (_, response) =>
        {
            // Responses can arrive before the id is known, so each one waits on invocationId
            // before being compared. TrySetResult keeps only the first match.
            invocationId.Task.ContinueWith(id => { if (response.Id == id.Result) tcs.TrySetResult(response); }, TaskContinuationOptions.OnlyOnRanToCompletion);
        };

        // The handler is registered before the call is sent, so an early response is not missed.
        WebMcp.yac(handler);
        // A null input is replaced by a SentinelToken.
        invocationId.TrySetResult(await WebMcp.yac(this, input ?? new SentinelToken()).ConfigureAwait(false));

        return await tcs.Task.ConfigureAwait(false);
    }

    #endregion
}

internal sealed class RemoteObjectValue
{
    #region

    public string UnserializableValue { get; set; }

    public string ObjectId { get; set; }

    public JsonElement? Value { get; set; }

    #endregion
}
