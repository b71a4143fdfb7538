/// <summary>Evaluation request.</summary>
internal sealed class EvaluateRequest
{
    /// <summary>JavaScript expression.</summary>
    public string Expression
    {
        get { return _expression; }
        // Expression is stored exactly as given; nothing here checks it for null or empty.
        set { _expression = value; }
    }

    /// <summary>Determines if system waits for the promise.</summary>
    public bool AwaitPromise
    {
        get { return _awaitPromise; }
        // AwaitPromise and ReturnByValue both start false, so each must be set explicitly when
        // wanted.
        set { _awaitPromise = value; }
    }

    /// <summary>Determines if result needs to be returned by copy.</summary>
    public bool ReturnByValue
    {
        get { return _returnByValue; }
        set { _returnByValue = value; }
    }

    private string _expression;
    private bool _awaitPromise;
    private bool _returnByValue;
}
