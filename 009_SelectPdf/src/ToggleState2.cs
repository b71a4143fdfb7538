/// <summary>Next action to be determined by the response layer.</summary>
internal sealed class ToggleState2
{
    /// <summary>Determines if response layer is in progress of processing an action.</summary>
    public bool Enabled
    {
        get
        {
            return _enabled;
        }

        // Only code in the same assembly can change Enabled; other code can only read it, and it
        // starts false.
        internal set
        {
            _enabled = value;
        }
    }

    private bool _enabled;
}
