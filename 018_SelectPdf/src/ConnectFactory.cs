/// <summary>
/// An asynchronous factory that opens a message channel for a URI and options, and can be cancelled
/// through its token.
/// </summary>
internal delegate System.Threading.Tasks.Task<IMessageChannel> ConnectFactory(System.Uri uri, IConnectionOptions options, System.Threading.CancellationToken cancellationToken);
