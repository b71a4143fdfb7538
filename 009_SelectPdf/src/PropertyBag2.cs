/// <summary>
/// A dictionary of named property values.
/// </summary>
internal sealed class PropertyBag2 : PropertyBinder, System.Collections.Generic.IDictionary<string, object>
{
    /// <summary>
    /// Backing store that every member forwards to, so the bag follows Dictionary's rules on null
    /// keys and lookups; it is hidden from the debugger view.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly System.Collections.Generic.Dictionary<string, object> items;

    public PropertyBag2()
    {
        items = new System.Collections.Generic.Dictionary<string, object>();
    }

    /// <summary>
    /// Presizes the store for capacity entries; a negative capacity throws
    /// ArgumentOutOfRangeException.
    /// </summary>
    public PropertyBag2(int capacity)
    {
        items = new System.Collections.Generic.Dictionary<string, object>(capacity);
    }

    #region IDictionary Members

    public System.Collections.Generic.ICollection<string> Keys
    {
        get { return items.Keys; }
    }

    public System.Collections.Generic.ICollection<object> Values
    {
        get { return items.Values; }
    }

    /// <summary>
    /// Reading a missing key throws KeyNotFoundException; writing adds the key or overwrites its
    /// value.
    /// </summary>
    public object this[string index]
    {
        get { return items[index]; }
        set { items[index] = value; }
    }

    public int Count
    {
        get { return items.Count; }
    }

    public bool IsReadOnly
    {
        get { return false; }
    }

    /// <summary>
    /// Throws ArgumentException when the key already exists, unlike the pair overload of Add, which
    /// overwrites.
    /// </summary>
    public void Add(string key, object value)
    {
        items.Add(key, value);
    }

    public bool ContainsKey(string key)
    {
        return items.ContainsKey(key);
    }

    public bool Remove(string key)
    {
        bool removed = items.Remove(key);
        return removed;
    }

    public bool TryGetValue(string key, out object value)
    {
        return items.TryGetValue(key, out value);
    }

    /// <summary>
    /// Goes through the indexer, so a duplicate key replaces the old value instead of throwing.
    /// </summary>
    public void Add(System.Collections.Generic.KeyValuePair<string, object> item)
    {
        items[item.Key] = item.Value;
    }

    public void Clear()
    {
        items.Clear();
    }

    /// <summary>
    /// True only when the key is present and its stored value equals the pair's value under default
    /// equality.
    /// </summary>
    public bool Contains(System.Collections.Generic.KeyValuePair<string, object> item)
    {
        return ((System.Collections.Generic.ICollection<System.Collections.Generic.KeyValuePair<string, object>>)items).Contains(item);
    }

    public void CopyTo(System.Collections.Generic.KeyValuePair<string, object>[] array, int arrayIndex)
    {
        ((System.Collections.Generic.ICollection<System.Collections.Generic.KeyValuePair<string, object>>)items).CopyTo(array, arrayIndex);
    }

    /// <summary>
    /// Removes by key alone: the pair's value is not compared, so a pair with a different value
    /// still removes the entry.
    /// </summary>
    public bool Remove(System.Collections.Generic.KeyValuePair<string, object> item)
    {
        bool removed = items.Remove(item.Key);
        return removed;
    }

    public System.Collections.Generic.IEnumerator<System.Collections.Generic.KeyValuePair<string, object>> GetEnumerator()
    {
        return items.GetEnumerator();
    }

    #endregion

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
        return items.GetEnumerator();
    }

    /// <summary>
    /// Plain cast of the stored value: a missing key throws KeyNotFoundException and a value of
    /// another type throws InvalidCastException.
    /// </summary>
    public T Get<T>(string index)
    {
        return (T)items[index];
    }
}
