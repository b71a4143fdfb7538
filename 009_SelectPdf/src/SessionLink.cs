/// <summary>
/// Links a primary and a secondary device color with an optional context token.
/// </summary>
internal sealed class SessionLink : Fill2
{
    /// <summary>
    /// The constructors and setters store whatever is passed without checking it, so each getter
    /// returns exactly the last value stored.
    /// </summary>
    private DeviceColor _primary;
    private DeviceColor _secondary;
    /// <summary>
    /// Stays at its default value when the two-argument constructor is used, since only the
    /// three-argument constructor calls SetToken.
    /// </summary>
    private ContextToken _token;

    /// <summary>
    /// Goes through SetPrimary and SetSecondary rather than assigning the fields, so construction
    /// and later updates store values the same way.
    /// </summary>
    public SessionLink(DeviceColor primary, DeviceColor secondary)
    {
        SetPrimary(primary);
        SetSecondary(secondary);
    }

    public SessionLink(DeviceColor primary, DeviceColor secondary, ContextToken token)
    {
        SetPrimary(primary);
        SetSecondary(secondary);
        SetToken(token);
    }

    public DeviceColor GetPrimary()
    {
        return _primary;
    }

    public void SetPrimary(DeviceColor primary)
    {
        _primary = primary;
    }

    public DeviceColor GetSecondary()
    {
        return _secondary;
    }

    public void SetSecondary(DeviceColor secondary)
    {
        _secondary = secondary;
    }

    public ContextToken GetToken()
    {
        return _token;
    }

    public void SetToken(ContextToken token)
    {
        _token = token;
    }
}
