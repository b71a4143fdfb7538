/// <summary>
/// Holds one boolean flag, read and written through overloaded methods.
/// </summary>
internal sealed class FlagHolder2
{
    private bool enabled;

    public bool Enabled()
    {
        return this.enabled;
    }

    public void Enabled(bool value)
    {
        this.enabled = value;
    }
}
