/// <summary>
/// Holds four independent on/off flags, each read and written through a plain getter and setter
/// with no checks or side effects; all start false until set.
/// </summary>
internal sealed class FlagSet3 : ImageDescriptor
{
    private bool enabled;

    private bool visible;

    private bool active;

    private bool ready;

    /// <summary>
    /// Unlike the other flags, other code in the assembly reads and writes this field directly.
    /// </summary>
    internal bool marked;

    public bool GetEnabled() => enabled;

    public void SetEnabled(bool value)
    {
      enabled = value;
    }

    public bool GetVisible() => visible;

    public void SetVisible(bool value)
    {
      visible = value;
    }

    public bool GetActive() => active;

    public void SetActive(bool value)
    {
      active = value;
    }

    public bool GetReady() => ready;

    public void SetReady(bool value)
    {
      ready = value;
    }
}
