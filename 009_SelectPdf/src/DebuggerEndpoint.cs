/// <summary>
/// Carries a single WebSocket debugger URL string, null until set.
/// </summary>
internal sealed class DebuggerEndpoint
{
	public string WebSocketDebuggerUrl { get; set; }
}
