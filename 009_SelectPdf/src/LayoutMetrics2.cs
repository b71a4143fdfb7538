/*
 * Holds three scales, four counts and two offsets for layout, each hidden from the debugger's
 * variable view.
 */
using System.Diagnostics;

/// <summary>
/// A new or default instance already has every field at zero, so ResetValues matters when an
/// existing instance is reused.
/// </summary>
internal struct LayoutMetrics2
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal float primaryScale;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal float secondaryScale;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal float tertiaryScale;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal int primaryCount;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal int secondaryCount;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal int tertiaryCount;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal int quaternaryCount;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal float primaryOffset;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal float secondaryOffset;

    /// <summary>
    /// Resets all values.
    /// </summary>
    internal void ResetValues()
    {
        // Every field is set to zero, which leaves the instance equal to a freshly defaulted one.
        primaryScale = 0;
        secondaryScale = 0;
        tertiaryScale = 0;
        primaryCount = 0;
        secondaryCount = 0;
        tertiaryCount = 0;
        tertiaryCount = 0;
        quaternaryCount = 0;
        primaryOffset = 0;
        secondaryOffset = 0;
    }
}
