using System.Text.Json.Serialization;

#nullable disable
internal sealed class ObjectValue
{
  private object value;

  /// <summary>
  /// Gets or sets the Value.
  /// </summary>
  /// <value>The Value.</value>
  [JsonIgnore(Condition = JsonIgnoreCondition.Never)]
  public object Value
  {
    get => this.value;
    set => this.value = value;
  }
}
