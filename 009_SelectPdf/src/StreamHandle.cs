/// <summary>
/// Holds the string handle that names a stream in browser protocol messages.
/// </summary>
internal sealed class StreamHandle
{
    public string Handle { get; set; }
}
