/// <summary>
/// Mutable holder for one style-sheet id, null by default and unchecked.
/// </summary>
internal sealed class StyleSheetHolder
{
  private string styleSheetId;

  public string StyleSheetId
  {
    get => this.styleSheetId;
    set => this.styleSheetId = value;
  }
}
