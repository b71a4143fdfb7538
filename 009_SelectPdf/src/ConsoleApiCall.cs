/// <summary>
/// Holds one console call reported by the browser: its category, arguments, execution context and
/// stack trace.
/// </summary>
internal sealed class ConsoleApiCall
{
    public ErrorCategory Type { get; set; }

    public RemoteObjectInfo[] Args { get; set; }

    public int ExecutionContextId { get; set; }

    public StackTrace2 StackTrace { get; set; }
}
