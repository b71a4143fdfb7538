/*
 * Event data whose handled flag is read and set through an overloaded IsHandled method pair rather
 * than a property.
 */
using System;

public class FlagEventArgs : global::System.EventArgs
{
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool isHandled;

    public bool IsHandled()
    {
        return this.isHandled;
    }

    public void IsHandled(bool value)
    {
        this.isHandled = value;
    }
}
