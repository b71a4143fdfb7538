/// <summary>
/// Pairs a session id with a target id so both travel together as one value.
/// </summary>
internal sealed class SessionTarget
{
    private string sessionId;
    private string targetId;

    public string SessionId
    {
        get => this.sessionId;
        set => this.sessionId = value;
    }

    public string TargetId
    {
        get => this.targetId;
        set => this.targetId = value;
    }
}
