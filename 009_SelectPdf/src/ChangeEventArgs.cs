/*
 * Carries the previous and the new value of a change as untyped objects for event handlers; both
 * are set once in the constructor and can only be read afterwards.
 */
using System;


internal sealed class ChangeEventArgs : EventArgs
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private object oldValue;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private object newValue;
    
    public ChangeEventArgs(object oldValue, object newValue)
    {
        this.oldValue = oldValue;
        this.newValue = newValue;
    }

    /// <summary>
    /// A single shared instance with both values null, returned by GetEmpty so callers need not
    /// allocate one for a change that carries no values.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private static readonly ChangeEventArgs empty = new ChangeEventArgs(null, null);

    public static ChangeEventArgs GetEmpty()
    {
        return empty;
    }

    public object NewValue()
    {
        return newValue;
    }

    public object OldValue()
    {
        return oldValue;
    }
}
