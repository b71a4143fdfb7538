/// <summary>
/// Keeps an ordered, growable list of untyped values and exposes it as IList&lt;object&gt;, passing
/// every list operation straight to one inner List. ToAffineMatrix reads the first six entries as
/// numbers to build an AffineTransform. Identity supplies the six values of a transform that
/// changes nothing. ToString writes the entries separated by spaces, between a decoded prefix and a
/// closing bracket.
/// </summary>
internal sealed class MatrixArray : Component, System.Collections.Generic.IList<object>, System.Collections.Generic.ICollection<object>, System.Collections.Generic.IEnumerable<object>, System.Collections.IEnumerable
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly System.Collections.Generic.List<object> items;
    public MatrixArray()
    {
        this.items = new System.Collections.Generic.List<object>();
    }
    /// <summary>
    /// Fills the list with size nulls, because a List created with only a capacity still has Count
    /// zero and the indexer would throw on every slot; after MatrixArray(6), indexes 0 to 5 can be
    /// set.
    /// </summary>
    public MatrixArray(int size)
    {
        this.items = new System.Collections.Generic.List<object>(size);
        for (int index = 0; index < size; ++index)
        {
            this.items.Add(null);
        }
    }
    public MatrixArray(object[] values)
    {
        this.items = new System.Collections.Generic.List<object>(values);
    }
    public static MatrixArray Identity()
    {
        // Entries are m11=1, m12=0, m21=0, m22=1, dx=0, dy=0, in the order ToAffineMatrix reads
        // them: no scaling, rotation or offset.
        return new MatrixArray(new object[] { 1, 0, 0, 1, 0, 0 });
    }
    public object this[int index]
    {
        get
        {
            return this.items[index];
        }
        set
        {
            this.items[index] = value;
        }
    }
    public int Count
    {
        get
        {
            return this.items.Count;
        }
    }
    public bool IsReadOnly
    {
        get
        {
            return false;
        }
    }
    /// <summary>
    /// Reads entries 0 to 5 in this fixed order and ignores any after the sixth. A list with fewer
    /// than six entries throws ArgumentOutOfRangeException from the List indexer. Each entry goes
    /// through ValueConversion.TryGetDouble, so it need not be stored as a double.
    /// </summary>
    public AffineTransform ToAffineMatrix()
    {
        double m11;
        ValueConversion.TryGetDouble(this.items[0], out m11);
        double m12;
        ValueConversion.TryGetDouble(this.items[1], out m12);
        double m21;
        ValueConversion.TryGetDouble(this.items[2], out m21);
        double m22;
        ValueConversion.TryGetDouble(this.items[3], out m22);
        double dx;
        ValueConversion.TryGetDouble(this.items[4], out dx);
        double dy;
        ValueConversion.TryGetDouble(this.items[5], out dy);
        AffineTransform transform = new AffineTransform(m11, m12, m21, m22, dx, dy);
        return transform;
    }
    public int IndexOf(object item)
    {
        return this.items.IndexOf(item);
    }
    public void Insert(int index, object item)
    {
        this.items.Insert(index, item);
    }
    public void RemoveAt(int index)
    {
        this.items.RemoveAt(index);
    }
    public void Add(object item)
    {
        this.items.Add(item);
    }
    public void Clear()
    {
        this.items.Clear();
    }
    public bool Contains(object item)
    {
        return this.items.Contains(item);
    }
    public void CopyTo(object[] array, int arrayIndex)
    {
        this.items.CopyTo(array, arrayIndex);
    }
    public bool Remove(object item)
    {
        return this.items.Remove(item);
    }
    public System.Collections.Generic.IEnumerator<object> GetEnumerator()
    {
        return this.items.GetEnumerator();
    }
    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
        return this.items.GetEnumerator();
    }
    public void AddRange(object[] values)
    {
        for (int index = 0; index < values.Length; index++)
        {
            object value = values[index];
            this.items.Add(value);
        }
    }
    /// <summary>
    /// This is a plain cast, so T must match the stored type exactly: a boxed int read with
    /// Get&lt;double&gt; throws InvalidCastException.
    /// </summary>
    public T Get<T>(int index)
    {
        return (T)this.items[index];
    }
    public override string ToString()
    {
        System.Text.StringBuilder builder = new System.Text.StringBuilder();
        // Each item is preceded by a space, and the first space is removed afterwards. A null item
        // appends nothing, which leaves two spaces side by side. For 1, 0, 0, 1, 0, 0 the builder
        // holds "1 0 0 1 0 0]" before the prefix is inserted at position 0; an empty list gives
        // only the prefix and "]".
        foreach (object item in items)
        {
            builder.Append(' ');
            builder.Append(item);
        }
        if (builder.Length > 0)
        {
            builder.Remove(0, 1);
        }
        builder.Append(']');
        builder.Insert(0, StringResolver.Decode(-75684667));
        return builder.ToString();
    }
}
