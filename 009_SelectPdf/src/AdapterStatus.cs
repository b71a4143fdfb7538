/// <summary>
/// Stores an adapter's dwy state and a LeSupported flag as plain properties; LeSupported starts
/// false, and neither setter checks or reacts to the value.
/// </summary>
internal sealed class AdapterStatus
{
    private dwy state;
    private bool leSupported = false;

    /// <summary>
    /// Gets or sets the state.
    /// </summary>
    public dwy State
    {
        get { return state; }
        set { state = value; }
    }
    /// <summary>
    /// Gets or sets a value indicating whether [le supported].
    /// </summary>
    /// <value><c>true</c> if [le supported]; otherwise, <c>false</c>.</value>
    public bool LeSupported
    {
        get { return leSupported; }
        set { leSupported = value; }
    }
}
