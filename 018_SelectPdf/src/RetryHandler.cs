/// <summary>
/// Receives a cancellable asynchronous action and a token. It returns void, so callers cannot await
/// its outcome.
/// </summary>
internal delegate void RetryHandler(System.Func<System.Threading.CancellationToken, System.Threading.Tasks.Task> action, System.Threading.CancellationToken cancellationToken);
