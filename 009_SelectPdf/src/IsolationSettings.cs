/// <summary>
/// A single mutable flag, Isolate, which is true until it is set otherwise.
/// </summary>
internal sealed class IsolationSettings
{
    private bool isolate = true;

    public bool Isolate
    {
        get
        {
            return isolate;
        }
        set
        {
            isolate = value;
        }
    }
}
