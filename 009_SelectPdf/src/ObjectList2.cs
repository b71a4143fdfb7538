/*
 * Implements IList<object> by forwarding each call to an inner List<object>. It also converts the
 * first six entries to an AffineMatrix2 and formats the entries as bracketed text. The list is
 * always writable, and entries may be null or of any type.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;

internal sealed class ObjectList2 : PropertyBinder, IList<object>
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly List<object> _items;

    public ObjectList2()
    {
        _items = new List<object>();
    }

    public ObjectList2(int initialCount)
    {
        // Filled with nulls, so indexes 0 to initialCount-1 can be set through the indexer
        // straight away.
        _items = new List<object>(initialCount);
        for (int i = 0; i < initialCount; i++)
        {
            _items.Add(null);
        }
    }

    public ObjectList2(object[] initialCount)
    {
        // List's constructor copies the array, so later changes to the array don't show in this
        // list.
        _items = new List<object>(initialCount);
    }

    /// <summary>
    /// Creates a list holding the values of the identity matrix.
    /// </summary>
    public static ObjectList2 CreateIdentity()
    {
        // The values are boxed ints in the a, b, c, d, e, f order that ToMatrix reads, so a and d
        // are 1 and the rest are 0.
        return new ObjectList2(new object[] { 1, 0, 0, 1, 0, 0 });
    }

    public object this[int index]
    {
        get { return _items[index]; }
        set { _items[index] = value; }
    }

    public int Count
    {
        get { return _items.Count; }
    }

    public bool IsReadOnly
    {
        get { return false; }
    }

    public AffineMatrix2 ToMatrix()
    {
        // Needs at least six entries, or the index throws. Entries after the sixth are ignored.
        double a;
        Conversions.TryToDouble(_items[0], out a);
        double b;
        Conversions.TryToDouble(_items[1], out b);
        double c;
        Conversions.TryToDouble(_items[2], out c);
        double d;
        Conversions.TryToDouble(_items[3], out d);
        double e;
        Conversions.TryToDouble(_items[4], out e);
        double f;
        Conversions.TryToDouble(_items[5], out f);
        return new AffineMatrix2(a, b, c, d, e, f);
    }

    public int IndexOf(object item)
    {
        return _items.IndexOf(item);
    }

    public void Insert(int index, object item)
    {
        _items.Insert(index, item);
    }

    public void RemoveAt(int index)
    {
        _items.RemoveAt(index);
    }

    public void Add(object item)
    {
        _items.Add(item);
    }

    public void Clear()
    {
        _items.Clear();
    }

    public bool Contains(object item)
    {
        return _items.Contains(item);
    }

    public void CopyTo(object[] array, int arrayIndex)
    {
        _items.CopyTo(array, arrayIndex);
    }

    public bool Remove(object item)
    {
        return _items.Remove(item);
    }

    public IEnumerator<object> GetEnumerator()
    {
        return _items.GetEnumerator();
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
        return _items.GetEnumerator();
    }

    public void AddRange(object[] items)
    {
        foreach (object item in items)
        {
            _items.Add(item);
        }
    }

    public T GetAs<T>(int index)
    {
        // This is a direct cast, and unboxing needs the exact type, so reading a boxed int with
        // GetAs<double> throws InvalidCastException.
        return (T)_items[index];
    }

    public override string ToString()
    {
        StringBuilder sb = new StringBuilder();
        foreach (object item in _items)
        {
            // Every item gets a leading space, and the first space is removed below. Items 1 and 0
            // give " 1 0", then "1 0", then "1 0]", and finally the decoded prefix is put in
            // front.
            sb.Append(' ');
            sb.Append(item);
        }
        // An empty list skips this step and gives just the prefix followed by ']'.
        if (sb.Length > 0)
        {
            sb.Remove(0, 1);
        }
        sb.Append(']');
        sb.Insert(0, StringResolver.Decode(-75684667));
        return sb.ToString();
    }
}
