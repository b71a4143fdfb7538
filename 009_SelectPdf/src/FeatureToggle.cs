/// <summary>
/// Holds one enabled flag that is sent to turn a feature on or off.
/// </summary>
internal sealed class FeatureToggle
{
    public bool Enabled { get; set; }
}
