/*
 * Carries a required label count and an index, and accepts a label array only when its length fits
 * that count.
 */
using System;

internal sealed class PageRangeEventArgs : EventArgs
{
    internal PageRangeEventArgs(int expectedLength, int index)
    {
        // Zero is allowed and means that a label array of any length is accepted.
        if (expectedLength < 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75949854));
        }

        this.expectedLength = expectedLength;
        // index is stored without any range check.
        this.index = index;
    }

    public string[] GetLabels()
    {
        return this.labels;
    }

    public void SetLabels(string[] value)
    {
        // For example, an expectedLength of 3 rejects an array of two labels. Null always passes,
        // and an expectedLength of 0 turns the check off.
        if (this.expectedLength != 0 && value != null && value.Length != this.expectedLength)
        {
            throw new ArgumentException(StringResolver.Decode(-75949831), StringResolver.Decode(-75949905));
        }

        this.labels = value;
    }

    public int GetExpectedLength()
    {
        return this.expectedLength;
    }

    public int GetIndex()
    {
        return this.index;
    }

    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private string[] labels;

    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private int expectedLength;

    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private int index;
}
