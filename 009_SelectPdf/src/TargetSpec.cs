/// <summary>
/// Holds a target and an optional port. GetPort returns 0 both when no port was given and when 0
/// was given, so IsPortSpecified is what tells these cases apart.
/// </summary>
internal sealed class TargetSpec
{
    private BnoList target;
    private ushort port;
    private bool portSpecified;

    public TargetSpec(BnoList target, ushort? port)
    {
        SetTarget(target);
        if (port.HasValue)
        {
            SetPort(port.Value);
            SetPortSpecified(true);
        }
    }

    public BnoList GetTarget()
    {
        return target;
    }

    private void SetTarget(BnoList value)
    {
        target = value;
    }

    public ushort GetPort()
    {
        return port;
    }

    private void SetPort(ushort value)
    {
        port = value;
    }

    public bool IsPortSpecified()
    {
        return portSpecified;
    }

    private void SetPortSpecified(bool value)
    {
        portSpecified = value;
    }
}
