/*
 * Carries one page's index, enabled flag and bounds to event handlers, all fixed at construction,
 * plus a handled flag that handlers may set.
 */
using System.Drawing;

internal sealed class PageEventArgs : System.EventArgs
{
    // -------------------------------------------
    // CLASS VARIABLES
    // -------------------------------------------

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int index;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool isEnabled;
    /// <summary>
    /// The only mutable state. It starts false and changes only through IsHandled(bool).
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool isHandled;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private RectangleF bounds;
    // -------------------------------------------
    // CLASS CONSTRUCTORS
    // -------------------------------------------

    internal PageEventArgs(int index, bool isEnabled, RectangleF bounds)
    {
        // No checks are made, so any index, including a negative one, and any rectangle are
        // accepted as given.
        this.index = index;
        this.isEnabled = isEnabled;
        this.bounds = bounds;
    }

    // -------------------------------------------
    // GETTERS/SETTERS
    // -------------------------------------------

    public int Index()
    {
        return index;
    }

    public bool IsEnabled()
    {
        return isEnabled;
    }

    public bool IsHandled()
    {
        return isHandled;
    }
    public void IsHandled(bool value)
    {
        isHandled = value;
    }

    /// <summary>
    /// Returns a copy because RectangleF is a struct, so changing it does not affect the stored
    /// bounds.
    /// </summary>
    public RectangleF Bounds()
    {
        return bounds;
    }
}
