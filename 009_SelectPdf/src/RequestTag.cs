internal sealed class RequestTag
{
  private string requestId;

  /// <summary>Gets or sets the RequestId.</summary>
  /// <value>The RequestId.</value>
  public string RequestId
  {
    get => this.requestId;
    set => this.requestId = value;
  }
}
