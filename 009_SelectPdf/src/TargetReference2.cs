/// <summary>
/// Holds a single target id that refers to one target.
/// </summary>
internal sealed class TargetReference2
{
    private string targetId;

    public string TargetId
    {
        get => this.targetId;
        set => this.targetId = value;
    }
}
