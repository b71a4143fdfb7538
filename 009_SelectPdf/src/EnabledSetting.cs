/// <summary>
/// Holds one on or off flag for a browser protocol command.
/// </summary>
internal sealed class EnabledSetting
{
    public bool Enabled { get; set; }
}
