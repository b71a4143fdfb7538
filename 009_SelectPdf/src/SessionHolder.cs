/// <summary>
/// Holds one connection, set by the constructor and replaceable later through Session, which reads
/// and writes the field directly.
/// </summary>
internal sealed class SessionHolder
{
    private IConnection connection;

    internal SessionHolder(IConnection session)
    {
        Session = session;
    }

    public IConnection Session
    {
        get
        {
            return connection;
        }
        set
        {
            connection = value;
        }
    }
}
