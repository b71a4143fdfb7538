/// <summary>
/// Holds the object id that refers to one remote object.
/// </summary>
internal sealed class RemoteObjectRef
{
    private string objectId;

    public string ObjectId
    {
        get => this.objectId;
        set => this.objectId = value;
    }
}
