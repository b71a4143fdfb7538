/// <summary>
/// Holds one mutable ActionReference. The setter accepts any value, including null.
/// </summary>
internal sealed class ContextHolder2
{
  private ActionReference context;

  public ActionReference GetContext() => this.context;

  public void SetContext(ActionReference value) => this.context = value;
}
