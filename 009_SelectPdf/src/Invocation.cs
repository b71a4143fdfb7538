using System.Collections.Generic;

internal sealed class FlattenTarget
{
    public string? TargetId { get; set; }

    public bool Flatten { get; set; }
}

internal sealed class RequestMessage
{
    /// <summary>
    /// Gets or sets the request id.
    /// </summary>
    public string? RequestId { get; set; }

    /// <summary>
    /// Gets or sets the headers.
    /// </summary>
    public Dictionary<string, string>? Headers { get; set; }
}
