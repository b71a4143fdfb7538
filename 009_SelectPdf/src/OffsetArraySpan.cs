/*
 * Holds integers for a run of consecutive indexes starting at startIndex and returns them by
 * absolute index. It writes itself into a PDF array as the start number followed by a nested array
 * of the values, and Clone copies the values array too.
 */
#pragma warning disable 1591

using System;

internal sealed class OffsetArraySpan : IRangeEntry
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int startIndex;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int[] values;

    public OffsetArraySpan(int startIndex, int[] values)
    {
        if (values == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75609255));
        }

        this.startIndex = startIndex;
        this.values = values;
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal override int GetStartIndex()
    {
        return this.startIndex;
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal override int GetEndIndex()
    {
        // The end is inclusive: start 10 with 3 values gives 12. An empty array gives start - 1,
        // so every indexer call then throws.
        return this.GetStartIndex() + this.values.Length - 1;
    }

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal override int this[int index]
    {
        get
        {
            if (index < this.GetStartIndex() || index > this.GetEndIndex())
            {
                throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75609260), StringResolver.Decode(-75609245));
            }

            // Converts the absolute index to an array offset; for example, start 10 and index 11
            // reads values[1].
            return this.values[index - this.GetStartIndex()];
        }
    }

    internal override void WriteTo(ObjectArray2 target)
    {
        target.Add(new NumericValue(this.GetStartIndex()));
        ObjectArray2 array = new ObjectArray2(this.values);
        target.Add(array);
    }

    public override IRangeEntry Clone()
    {
        OffsetArraySpan copy = MemberwiseClone() as OffsetArraySpan;
        // MemberwiseClone leaves both objects sharing one array, so the array is copied here to
        // keep the clone's values separate.
        copy.values = (int[])this.values.Clone();
        return copy;
    }
}
