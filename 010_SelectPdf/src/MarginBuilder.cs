/// <summary>
/// Holds a required Value together with four margins and a padding, all floats that start at 0.
/// Each setter returns the same instance, so settings can be chained, as in
/// SetLeftMargin(10).SetTopMargin(20).
/// </summary>
internal sealed class MarginBuilder
{
  private Value settings;
  private float left;
  private float top;
  private float right;
  private float bottom;
  private float padding;

  public MarginBuilder(Value settings)
  {
    if (settings == null)
    {
      // Only the settings object is checked. The float values are stored as given, including
      // negative ones.
      throw new InvalidArgumentException(StringTable.Get(-1703349666));
    }
    this.settings = settings;
  }

  public Value GetSettings()
  {
    return this.settings;
  }

  public float GetLeftMargin()
  {
    return this.left;
  }

  public MarginBuilder SetLeftMargin(float value)
  {
    this.left = value;
    return this;
  }

  public float GetRightMargin()
  {
    return this.right;
  }

  public MarginBuilder SetRightMargin(float value)
  {
    this.right = value;
    return this;
  }

  public float GetTopMargin()
  {
    return this.top;
  }

  public MarginBuilder SetTopMargin(float value)
  {
    this.top = value;
    return this;
  }

  public float GetBottomMargin()
  {
    return this.bottom;
  }

  public MarginBuilder SetBottomMargin(float value)
  {
    this.bottom = value;
    return this;
  }

  public float GetPadding()
  {
    return this.padding;
  }

  public MarginBuilder SetPadding(float value)
  {
    this.padding = value;
    return this;
  }
}
