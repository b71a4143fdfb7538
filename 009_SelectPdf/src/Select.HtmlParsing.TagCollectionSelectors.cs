/*
 * A typed list of ItemContext entries, stored in the base collection's item list. Its overloads
 * create items from a name, optionally with a MeasuredText style, and optionally apply a scale
 * factor to the item. Null arguments and out-of-range indices are rejected with exceptions before
 * the list is touched. Reads go through the indexer, which casts each stored object back to
 * ItemContext.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;

internal sealed partial class ElementCollection : ObjectCollection2
{
    public ElementCollection(string[] names) : this()
    {
        if (names == null)
            throw new ArgumentNullException(StringResolver.Decode(-75565915));
        // Each name goes through AddNamed, so a null element throws after the earlier names have
        // already been added.
        foreach (string name in names)
            AddNamed(name);
    }

    [IndexerName("Item")]
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public ItemContext this[int index]
    {
        get
        {
            if (index < 0 || index >= GetCount())
                throw new IndexOutOfRangeException(StringResolver.Decode(-75565904));
            return (ItemContext)GetItems()[index];
        }
    }

    public int Add2(ItemContext item)
    {
        if (item == null)
            throw new ArgumentNullException(StringResolver.Decode(-75566069));
        GetItems().Add(item);
        // Returns the position of the appended item: 3 when the list held three items before.
        return GetItems().Count - 1;
    }

    public int AddScaled(ItemContext item, float scale)
    {
        // Scaling is applied before the item is added, so the stored item already carries the
        // scale.
        item.Scale(scale);
        return Add2(item);
    }

    public ItemContext AddNamed(string name)
    {
        if (name == null)
            throw new ArgumentNullException(StringResolver.Decode(-75566074));
        ItemContext item = new ItemContext(name);
        GetItems().Add(item);
        return item;
    }

    public ItemContext AddNamedScaled(string name, float scale)
    {
        ItemContext item = AddNamed(name);
        item.Scale(scale);
        return item;
    }

    public ItemContext AddNamedWithStyle(string name, MeasuredText style)
    {
        if (name == null)
            throw new ArgumentNullException(StringResolver.Decode(-75566051));
        if (style == null)
            throw new ArgumentNullException(StringResolver.Decode(-75566040));
        ItemContext item = new ItemContext(name, style);
        GetItems().Add(item);
        return item;
    }

    public ItemContext AddNamedWithStyleScaled(string name, MeasuredText style, float scale)
    {
        ItemContext item = AddNamedWithStyle(name, style);
        item.Scale(scale);
        return item;
    }

    public void InsertAt(int index, ItemContext item)
    {
        // The upper bound excludes GetCount(), so this cannot append at the end (use Add2 for
        // that). With an empty list every index is rejected.
        if (index < 0 || index >= GetCount())
            throw new ArgumentException(StringResolver.Decode(-75566041), StringResolver.Decode(-75565570));
        if (item == null)
            throw new ArgumentNullException(StringResolver.Decode(-75565579));
        GetItems().Insert(index, item);
    }

    public void InsertAtScaled(int index, ItemContext item, float scale)
    {
        // Unlike InsertAt, no index or null check runs here; the scale is applied first and then
        // the item is inserted.
        item.Scale(scale);
        GetItems().Insert(index, item);
    }

    public void Remove2(ItemContext item)
    {
        if (item == null)
            throw new ArgumentNullException(StringResolver.Decode(-75565696));
        // Removing an item that is not in the list throws rather than doing nothing.
        if (!GetItems().Contains(item))
            throw new ArgumentException(StringResolver.Decode(-75565665), StringResolver.Decode(-75565644));
        GetItems().Remove(item);
    }

    public void RemoveAt2(int index)
    {
        if (index < 0 || index >= GetCount())
            throw new ArgumentException(StringResolver.Decode(-75566041), StringResolver.Decode(-75565757));
        GetItems().RemoveAt(index);
    }

    public int IndexOf(ItemContext item)
    {
        if (item == null)
            throw new ArgumentNullException(StringResolver.Decode(-75565730));
        return GetItems().IndexOf(item);
    }

    public void Clear2()
    {
        GetItems().Clear();
    }
}
