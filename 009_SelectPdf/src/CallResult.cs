/// <summary>Promise that is awaiting the CDP request.</summary>
internal sealed class CallResult
{
    /// <summary>CDP request identifier.</summary>
    public string Id
    {
        // Id pairs this result with the request it answers; it can be set only in an object
        // initializer and cannot change afterwards.
        get
        {
            return _id;
        }

        init
        {
            _id = value;
        }
    }

    /// <summary>CDP request.</summary>
    public ToolCall Call
    {
        get
        {
            return _call;
        }

        init
        {
            _call = value;
        }
    }

    /// <summary>Error text, if request faulted.</summary>
    public string ErrorText
    {
        get
        {
            return _errorText;
        }

        init
        {
            _errorText = value;
        }
    }

    /// <summary>Exception, if request faulted.</summary>
    public RemoteObjectInfo Exception
    {
        // ErrorText and Exception stay null unless the initializer supplies them; nothing here
        // checks them against Status.
        get
        {
            return _exception;
        }

        init
        {
            _exception = value;
        }
    }

    /// <summary>Possible output.</summary>
    public object Output
    {
        // Output is typed object, so a reader must cast it to the type it expects, and a cast to
        // the wrong type throws InvalidCastException.
        get
        {
            return _output;
        }

        init
        {
            _output = value;
        }
    }

    /// <summary>Status of the deferred task.</summary>
    public ExecutionStatus Status
    {
        get
        {
            return _status;
        }

        init
        {
            _status = value;
        }
    }

    /// <summary>
    /// All six fields are readonly and written only through init accessors, so a CallResult is
    /// fixed once its object initializer finishes.
    /// </summary>
    private readonly string _id;
    private readonly ToolCall _call;
    private readonly string _errorText;
    private readonly RemoteObjectInfo _exception;
    private readonly object _output;
    private readonly ExecutionStatus _status;
}
