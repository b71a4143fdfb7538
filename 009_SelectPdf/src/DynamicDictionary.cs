/// <summary>
/// Wraps a string-keyed Dictionary so a mutable name-to-value table can be passed around as an
/// IDictionary, forwarding almost every member straight to the inner dictionary. Its one addition
/// is GetAs, a typed lookup that returns the default of T for a missing key and, for one particular
/// key name, falls back to a second key. The two Add overloads behave differently: the key/value
/// form throws on a duplicate key, while the pair form overwrites.
/// </summary>
internal sealed class DynamicDictionary : Component, global::System.Collections.Generic.IDictionary<string, object>
{
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly global::System.Collections.Generic.Dictionary<string, object> items;

    public DynamicDictionary()
    {
        this.items = new global::System.Collections.Generic.Dictionary<string, object>();
    }

    public DynamicDictionary(int capacity)
    {
        this.items = new global::System.Collections.Generic.Dictionary<string, object>(capacity);
    }

    public global::System.Collections.Generic.ICollection<string> Keys
    {
        get { return this.items.Keys; }
    }

    public global::System.Collections.Generic.ICollection<object> Values
    {
        get { return this.items.Values; }
    }

    /// <summary>
    /// The getter throws KeyNotFoundException for a missing key, while the setter adds or replaces
    /// without complaint.
    /// </summary>
    public object this[string key]
    {
        get { return this.items[key]; }
        set { this.items[key] = value; }
    }

    public int Count
    {
        get { return this.items.Count; }
    }

    public bool IsReadOnly
    {
        get { return false; }
    }

    /// <summary>
    /// Throws ArgumentException when the key already exists, unlike the pair overload below.
    /// </summary>
    public void Add(string key, object value)
    {
        this.items.Add(key, value);
    }

    public bool ContainsKey(string key)
    {
        return this.items.ContainsKey(key);
    }

    public bool Remove(string key)
    {
        return this.items.Remove(key);
    }

    public bool TryGetValue(string key, out object value)
    {
        return this.items.TryGetValue(key, out value);
    }

    /// <summary>
    /// Goes through the indexer, so a duplicate key replaces the stored value instead of throwing.
    /// </summary>
    public void Add(global::System.Collections.Generic.KeyValuePair<string, object> item)
    {
        this.items[item.Key] = item.Value;
    }

    public void Clear()
    {
        this.items.Clear();
    }

    /// <summary>
    /// The cast reaches the collection form of Contains, which matches on both key and value, not
    /// on the key alone.
    /// </summary>
    public bool Contains(global::System.Collections.Generic.KeyValuePair<string, object> item)
    {
        return ((global::System.Collections.Generic.ICollection<global::System.Collections.Generic.KeyValuePair<string, object>>)this.items).Contains(item);
    }

    public void CopyTo(global::System.Collections.Generic.KeyValuePair<string, object>[] array, int arrayIndex)
    {
        ((global::System.Collections.Generic.ICollection<global::System.Collections.Generic.KeyValuePair<string, object>>)this.items).CopyTo(array, arrayIndex);
    }

    /// <summary>
    /// Matches on the key only and ignores item.Value, so a pair whose value differs from the
    /// stored one still removes the entry.
    /// </summary>
    public bool Remove(global::System.Collections.Generic.KeyValuePair<string, object> item)
    {
        return this.items.Remove(item.Key);
    }

    public global::System.Collections.Generic.IEnumerator<global::System.Collections.Generic.KeyValuePair<string, object>> GetEnumerator()
    {
        return this.items.GetEnumerator();
    }

    global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator()
    {
        return this.items.GetEnumerator();
    }

    /// <summary>
    /// A direct cast, so a stored value of another type throws InvalidCastException. A missing key
    /// gives default(T), which is 0 for int and null for reference types.
    /// </summary>
    public T GetAs<T>(string keyName)
    {
        if (this.items.ContainsKey(keyName))
        {
            return (T)this.items[keyName];
        }
        // When the requested name is absent and equals one decoded name, the value stored under a
        // second decoded name is returned instead, so both names reach the same entry.
        if (keyName == StringResolver.Decode(-75544374) && this.items.ContainsKey(StringResolver.Decode(-75535097)))
        {
            return (T)this.items[StringResolver.Decode(-75535097)];
        }
        return default(T);
    }
}
