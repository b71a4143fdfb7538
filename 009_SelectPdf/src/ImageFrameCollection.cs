/*
 * Keeps an ordered list of PdfObject items on top of CollectionBase, and rejects null when adding
 * and when looking an item up. The constructor copies any ICollection through AddItem. Every
 * element must therefore be a PdfObject, because anything else becomes null under the as cast and
 * throws. RemoveItem checks membership first, so removing a missing item returns false.
 */
using System;
using System.Collections;

[Serializable]
internal class ImageFrameCollection : CollectionBase, ICollection, IEnumerable
{
    public ImageFrameCollection(ICollection items)
    {
        this.AddCollection(items);
    }

    public virtual void AddItem(PdfObject item)
    {
        // The same resolved message is thrown for null in AddItems, ContainsItem and IndexOfItem.
        if (item == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        base.List.Add(item);
    }

    public virtual void InsertItem(int index, PdfObject item)
    {
        // Unlike AddItem, this makes no null check before inserting.
        base.List.Insert(index, item);
    }

    public virtual bool RemoveItem(PdfObject item)
    {
        // ContainsItem throws for null, so a null argument never reaches Remove.
        bool flag = this.ContainsItem(item);
        if (flag)
        {
            base.List.Remove(item);
        }

        return flag;
    }

    public virtual void RemoveItemAt(int index)
    {
        this.RemoveAt(index);
    }

    public virtual void RemoveAllItems()
    {
        this.Clear();
    }

    public virtual void AddItems(PdfObject[] items)
    {
        if (items == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // Items are added one at a time. For [a, null, b], a is already in the list when null
        // throws, and b is never added.
        for (int i = 0; i < items.Length; i++)
        {
            this.AddItem(items[i]);
        }
    }

    public virtual bool ContainsItem(PdfObject item)
    {
        if (item == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        return base.List.Contains(item);
    }

    public int IndexOfItem(PdfObject item)
    {
        if (item == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // InnerList and List hold the same items; a result of -1 means the item was not found.
        return this.InnerList.IndexOf(item);
    }

    public CollectionEnumerator GetTypedEnumerator()
    {
        return new CollectionEnumerator(this);
    }

    public virtual int Count
    {
        get
        {
            return base.Count;
        }
    }

    [global::System.Runtime.CompilerServices.IndexerName("Item")]
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    public PdfObject this[int index]
    {
        get
        {
            return (PdfObject)base.List[index];
        }

        set
        {
            base.List[index] = value;
        }
    }

    protected virtual void OnItemAdded(int index, PdfObject oldItem, PdfObject newItem)
    {
    }

    private void AddCollection(ICollection items)
    {
        IEnumerator enumerator = items.GetEnumerator();
        while (enumerator.MoveNext())
        {
            this.AddItem(enumerator.Current as PdfObject);
        }
    }
}
