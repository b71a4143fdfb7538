/*
 * A MemoryStream that refuses any write that would take the stream past a settable limit, which
 * defaults to int.MaxValue - 8.
 */
using System;
using System.Diagnostics;
using System.IO;

/// <remarks>
/// A stream that allows the amount written to be limited.
/// </remarks>
internal sealed class CappedMemoryStream
    : MemoryStream
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int mLimit = int.MaxValue - 8;

    public CappedMemoryStream()
    {
    }

    public CappedMemoryStream(int capacity)
        : base(capacity)
    {
    }

    /// <returns>
    /// The limit for this stream.
    /// </returns>
    public long GetCapacityLimit()
    {
        return mLimit;
    }

    /// <summary>
    /// Set a new limit on this stream.
    /// </summary>
    public CappedMemoryStream SetCapacityLimit(int limit)
    {
        mLimit = limit;
        return this;
    }

    public override void Write(byte[] buffer, int offset, int count)
    {
        if (offset < 0 || offset > buffer.Length || count < 0 || offset + count - buffer.Length > 0)
        {
            throw new IndexOutOfRangeException();
        }

        // The new end is the position plus the count, and a negative result means int overflow.
        // For example, with a limit of 100, position 90 and count 20, the new end is 110 and
        // BudgetException is thrown.
        int newLength = (int)Position + count;
        if (newLength < 0)
        {
            throw new BudgetException(StringTable.qdu(-1702930079));
        }
        if (newLength > mLimit)
        {
            throw new BudgetException(StringTable.qdu(-1702929600));
        }

        int curLength = GetBuffer().Length << 1;
        if (curLength < 0 || curLength - newLength < 0)
        {
            curLength = newLength;
        }

        // When a doubled buffer would pass the limit, the capacity is set to the limit. For
        // example, a 64-byte buffer with limit 100 and new end 70 doubles to 128, which is over
        // 100, so Capacity becomes 100.
        if (curLength - mLimit > 0)
        {
            curLength = mLimit;
            Capacity = curLength;
        }

        base.Write(buffer, offset, count);
    }
}
