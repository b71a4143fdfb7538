/// <summary>Frame descriptor.</summary>
internal sealed class FrameContext
{
    /// <summary>Identifier.</summary>
    public string FrameId
    {
        get { return _frameId; }
        set { _frameId = value; }
    }

    /// <summary>Whether this is a default context.</summary>
    public bool IsDefault
    {
        // IsDefault starts false, so a context counts as non-default until a caller sets it.
        get { return _isDefault; }
        set { _isDefault = value; }
    }

    /// <summary>Type of execution context.</summary>
    public ObjectTypeKind Type
    {
        // Type holds an ObjectTypeKind and, until set, keeps that type's default value.
        get { return _type; }
        set { _type = value; }
    }

    private string _frameId;
    private bool _isDefault;
    private ObjectTypeKind _type;
}
