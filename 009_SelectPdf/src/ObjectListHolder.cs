/// <summary>Preserved object.</summary>
internal sealed class ObjectListHolder
{
    /// <summary>JavaScript objects.</summary>
    public RemoteObjectInfo Objects
    {
        // Despite the plural name, Objects holds a single RemoteObjectInfo reference, which stays
        // null until set.
        get
        {
            return _objects;
        }

        set
        {
            _objects = value;
        }
    }

    private RemoteObjectInfo _objects;
}
