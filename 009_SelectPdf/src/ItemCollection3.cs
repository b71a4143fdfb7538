/*
 * Typed collection of ObjectUri references over a PdfObject-based collection. Each member casts to
 * or from PdfObject and rejects a null argument before touching the base collection.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;

/// <summary>
/// Represents a collection of object references.
/// </summary>
[Serializable]
internal sealed class ItemCollection3 : ImageFrameCollection
{
    /// <summary>
    /// IndexerName makes the indexer appear as a property called TheRow to other .NET languages; C#
    /// callers still use square brackets.
    /// </summary>
    [IndexerName("TheRow")]
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public ObjectUri this[int index]
    {
        // Reading casts whatever the base holds to ObjectUri, so a stored item of another type
        // throws InvalidCastException.
        get => (ObjectUri)(object)base[index];
        set => base[index] = (PdfObject)value;
    }
    public void AddItem(ObjectUri field)
    {
        if (field == null) throw new Exception(Help.CanNotBeNull);
        base.AddItem((PdfObject)field);
    }
    public void AddRange(ObjectUri[] fields)
    {
        // A null array is rejected before anything is added, so nothing is changed in that case.
        if (fields == null) throw new Exception(Help.CanNotBeNull);
        for (int i = 0, len = fields.Length; i < len; ++i)
        {
            base.AddItem((PdfObject)fields[i]);
        }
    }
    public bool Contains(ObjectUri field)
    {
        if (field == null) throw new Exception(Help.CanNotBeNull);
        return base.ContainsItem(field);
    }
    public int IndexOf(ObjectUri field)
    {
        if (field == null) throw new Exception(Help.CanNotBeNull);
        return IndexOfItem(field);
    }
    public void RemoveItem(ObjectUri field)
    {
        if (field == null) throw new Exception(Help.CanNotBeNull);
        base.RemoveItem((PdfObject)field);
    }

    /// <summary>
    /// This internal GetEnumerator lets foreach loops inside the assembly use
    /// ProcessLineEnumerator.
    /// </summary>
    internal ProcessLineEnumerator GetEnumerator() => new ProcessLineEnumerator(this);
}
