/*
 * Keeps a list of CloneableNode2 items on top of the base's item list. Indexed reads are
 * bounds-checked, adds reject null, and the copy clones every element shallowly.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

internal sealed class ObjectCollection : ObjectCollection2
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public CloneableNode2 this[int index]
    {
        get
        {
            if (index < 0 || index >= GetCount())
            {
                throw new IndexOutOfRangeException(StringResolver.Decode(-75564224));
            }
            return GetItems()[index] as CloneableNode2;
        }
    }

    internal void AddItem(CloneableNode2 item)
    {
        if (item == null)
        {
            throw new NullReferenceException(StringResolver.Decode(-75567751));
        }
        List<object> items = GetItems();
        items.Add(item);
    }

    internal ObjectCollection CloneCollection()
    {
        ObjectCollection copy = new ObjectCollection();
        // Items that are not CloneableNode2 are skipped, so the copy can be shorter and its
        // indices may not line up with the source.
        for (int index = 0; index < GetItems().Count; index++)
        {
            if (GetItems()[index] is CloneableNode2)
            {
                copy.AddItem((GetItems()[index] as CloneableNode2).CloneShallow());
            }
        }
        return copy;
    }
}
