/// <summary>
/// An asynchronous, cancellable factory that returns a WebSocket for a URI and connection options.
/// </summary>
internal delegate System.Threading.Tasks.Task<System.Net.WebSockets.WebSocket> WebSocketFactory(System.Uri uri, IConnectionOptions options, System.Threading.CancellationToken cancellationToken);
