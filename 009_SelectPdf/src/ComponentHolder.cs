/// <summary>
/// Keeps two CloneableNode slots, a MeasuredText and a Bounds together; each is read or replaced
/// only through its own getter and setter, independently of the others.
/// </summary>
internal sealed class ComponentHolder
{
    private CloneableNode primary;
    private MeasuredText channel;
    private CloneableNode secondary;
    private Bounds options;

    public CloneableNode GetPrimary()
    {
        return primary;
    }

    /// <summary>
    /// Stores the argument as given, without validation or cloning; the other setters behave the
    /// same.
    /// </summary>
    public void SetPrimary(CloneableNode a)
    {
        primary = a;
    }

    public MeasuredText GetChannel()
    {
        return channel;
    }

    public void SetChannel(MeasuredText a)
    {
        channel = a;
    }

    public CloneableNode GetSecondary()
    {
        return secondary;
    }

    public void SetSecondary(CloneableNode a)
    {
        secondary = a;
    }

    public Bounds GetOptions()
    {
        return options;
    }

    public void SetOptions(Bounds a)
    {
        options = a;
    }
}
