/// <summary>
/// Pairs a TargetInfo with a session id string; both are plain settable values that start at their
/// defaults.
/// </summary>
internal sealed class TargetSession
{
    public TargetInfo TargetInfo
    {
        get { return _targetInfo; }
        set { _targetInfo = value; }
    }

    public string SessionId
    {
        get { return _sessionId; }
        set { _sessionId = value; }
    }

    private TargetInfo _targetInfo;
    private string _sessionId;
}
