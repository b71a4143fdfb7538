/*
 * A child list that accepts only non-null SerializableNode entries and exposes them through a
 * bounds-checked, typed indexer.
 */
using System;

public sealed class ChildCollection : ObjectCollection2
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public new SerializableNode this[int index]
    {
        get
        {
            var count = GetItems().Count;
            // Checked first, so a bad index throws IndexOutOfRangeException; entries of another
            // type come back as null from the cast.
            if (index < 0 || index >= count)
                throw new IndexOutOfRangeException(StringResolver.Decode(-75564224));
            return GetItems()[index] as SerializableNode;
        }
    }

    public void Add(SerializableNode node)
    {
        if (node == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75567946));
        }
        GetItems().Add(node);
    }
}
