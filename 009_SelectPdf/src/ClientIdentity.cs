/// <summary>
/// Mutable holder for a user-agent string and a product string; both start null and are stored
/// without checks.
/// </summary>
internal sealed class ClientIdentity
{
  private string userAgent;
  private string product;

  public string UserAgent
  {
    get => this.userAgent;
    set => this.userAgent = value;
  }

  public string Product
  {
    get => this.product;
    set => this.product = value;
  }
}
