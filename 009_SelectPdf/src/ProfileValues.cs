/// <summary>
/// Exposes two text values and a scale, reading each ContextValue again on every call.
/// </summary>
internal sealed class ProfileValues : PropertyBinder
{
    private readonly ContextValue<string> name;
    private readonly ContextValue<string> value;
    private readonly ContextValue<double> scale;

    public string GetNameText() => this.name.GetValue();

    public string GetValueText() => this.value.GetValue();

    public double GetScale() => this.scale.GetValue();
}
