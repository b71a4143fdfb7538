/*
 * Event data for a state change on a CompressingWriter, carrying that writer and a Handled flag
 * that handlers can set. The writer must be non-null; Handled starts false.
 */
using System;
using System.Diagnostics;

/// <summary>
/// Event data for a state change.
/// </summary>
internal sealed class StateChangedEventArgs : EventArgs
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool handled = false;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private CompressingWriter source = null;
    internal StateChangedEventArgs(CompressingWriter txt)
    {
        if (txt == null) throw new Exception(Help.CanNotBeNull);
        this.source = txt;
    }

    public bool Handled() { return handled; }
    /// <summary>
    /// Writing the value it already has leaves the flag as it was.
    /// </summary>
    public void Handled(bool value)
    {
        if (handled != value)
        {
            handled = value;
        }
    }

    internal CompressingWriter Source() { return source; }
}
