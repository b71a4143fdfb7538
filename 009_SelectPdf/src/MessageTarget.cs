/// <summary>
/// Holds a single settable target identifier string, null until assigned.
/// </summary>
internal sealed class MessageTarget
{
  private string targetId;

  public string TargetId
  {
    get => this.targetId;
    set => this.targetId = value;
  }
}
