/*
 * Stores one value for an inclusive span of integers, rejects a reversed span, and answers lookups
 * only for indexes inside the span.
 */
using System;

internal sealed class Range : IRangeEntry
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int minimum;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int maximum;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int value;

    public Range(int minimum, int maximum, int value)
    {
        // Equal bounds are allowed and give a span of one index; only a reversed span throws.
        if (minimum > maximum)
        {
            throw new ArgumentException("minObjCount must not be greater than maxObjCount");
        }

        this.minimum = minimum;
        this.maximum = maximum;
        this.value = value;
    }

    internal override void WriteTo(ObjectArray2 array)
    {
        // Entries are written as three numbers in the fixed order minimum, maximum, value.
        array.Add(new NumericValue(GetMinimum()));
        array.Add(new NumericValue(GetMaximum()));
        array.Add(new NumericValue(value));
    }

    public override IRangeEntry Clone()
    {
        // All fields are ints, so the shallow copy shares no state with this entry.
        return MemberwiseClone() as IRangeEntry;
    }

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal override int this[int index]
    {
        get
        {
            // Both bounds are inclusive: for a span 3 to 7, indexes 3 and 7 return the value and 8
            // throws.
            if (index < GetMinimum() || index > GetMaximum())
            {
                throw new ArgumentOutOfRangeException("i", "i must be between min and max page numbers");
            }

            return value;
        }
    }

    internal override int GetMinimum()
    {
        return minimum;
    }

    internal override int GetMaximum()
    {
        return maximum;
    }
}
