/// <summary>
/// Holds the data of one response-received message: the request id, its response details, and
/// whether extra information about that response exists.
/// </summary>
internal sealed class ResponseReceivedInfo
{
    private string requestId;
    private ResponseInfo response;
    private bool hasExtraInfo;

    public string RequestId
    {
        get => this.requestId;
        set => this.requestId = value;
    }

    public ResponseInfo Response
    {
        get => this.response;
        set => this.response = value;
    }

    public bool HasExtraInfo
    {
        get => this.hasExtraInfo;
        set => this.hasExtraInfo = value;
    }
}
