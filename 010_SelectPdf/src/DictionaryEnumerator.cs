/*
 * Walks a DictionaryTable in the order of its yqp key list and looks each value up in the yqo
 * dictionary. The index starts before the first key and stops one past the last.
 */
using System;
using System.Collections;

internal sealed class DictionaryEnumerator : IDictionaryEnumerator, IEnumerator
{
    private readonly DictionaryTable d;

    private int index = -1;

    internal DictionaryEnumerator(DictionaryTable d)
    {
        this.d = d;
    }

    public object Current
    {
        get
        {
            return this.Entry;
        }
    }

    public DictionaryEntry Entry
    {
        get
        {
            object key = this.CurrentKey();
            return new DictionaryEntry(key, this.d.yqo[key]);
        }
    }

    public object Key
    {
        get
        {
            return this.CurrentKey();
        }
    }

    /// <summary>
    /// With two keys, successive calls return true (index 0), true (index 1) and false (index 2).
    /// Further calls return false without moving, so the index never passes Count.
    /// </summary>
    public bool MoveNext()
    {
        if (this.index >= this.d.yqp.Count)
        {
            return false;
        }
        index = this.index + 1;
        return this.index < this.d.yqp.Count;
    }

    public void Reset()
    {
        this.index = -1;
    }

    public object Value
    {
        get
        {
            IDictionary dictionary = this.d.yqo;
            return dictionary[this.CurrentKey()];
        }
    }

    /// <summary>
    /// Before the first MoveNext or after the end, Key, Value, Entry and Current throw
    /// InvalidOperationException.
    /// </summary>
    private object CurrentKey()
    {
        if (this.index < 0)
        {
            throw new InvalidOperationException();
        }
        if (this.index >= this.d.yqp.Count)
        {
            throw new InvalidOperationException();
        }
        return this.d.yqp[this.index];
    }
}
