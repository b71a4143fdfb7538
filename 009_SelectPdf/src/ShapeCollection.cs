/*
 * A typed list of LayoutItem2 built on CollectionBase, which supplies Count, RemoveAt, Clear and
 * enumeration. Add, Insert, Remove and Contains reject null before they pass the item to the inner
 * list.
 */
using System;
using System.Collections;

internal sealed class ShapeCollection : CollectionBase
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public LayoutItem2 this[int index]
    {
        get
        {
            // The stored object is cast back to LayoutItem2; an index outside 0 to Count-1 throws
            // from the inner list.
            return (LayoutItem2)List[index];
        }
        set
        {
            List[index] = value;
        }
    }

    public int Add(LayoutItem2 value)
    {
        if (value == null)
        {
            throw new Exception("Parameter 'widget' cannot be null");
        }
        // Returns the index at which the item was placed.
        return List.Add(value);
    }

    public void Insert(int index, LayoutItem2 value)
    {
        if (value == null)
        {
            throw new Exception("Parameter 'widget' cannot be null");
        }
        List.Insert(index, value);
    }

    public void Remove(LayoutItem2 value)
    {
        if (value == null)
        {
            throw new Exception("Parameter 'widget' cannot be null");
        }
        // Removes the first item equal to value.
        List.Remove(value);
    }

    public bool Contains(LayoutItem2 value)
    {
        if (value == null)
        {
            throw new Exception("Parameter 'widget' cannot be null");
        }
        return List.Contains(value);
    }
}
