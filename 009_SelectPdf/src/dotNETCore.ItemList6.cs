/*
 * Holds SettingsSnapshot items on top of ObjectList: the indexer casts each item back to that
 * type, and Clone builds a new list from each item's own Clone, dropping items of any other type.
 */
using System.Diagnostics;
using System.Runtime.CompilerServices;

internal sealed class ItemList6 : ObjectList
{
    [IndexerName("Snapshot")]
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public new SettingsSnapshot this[int index]
    {
        // Null when the stored item is not a SettingsSnapshot.
        get { return base[index] as SettingsSnapshot; }
    }

    internal int IndexOfItem(SettingsSnapshot item)
    {
        return base.IndexOfItem((ColorStyleElement) item);
    }

    internal void AddItem(SettingsSnapshot item)
    {
        base.AddItem(item);
    }

    internal ItemList6 Clone()
    {
        ItemList6 itemList = new ItemList6();
        for (int index = 0; index < this.GetItems().Count; ++index)
        {
            if (this.GetItems()[index] is SettingsSnapshot)
                itemList.AddItem((this.GetItems()[index] as SettingsSnapshot).Clone());
        }
        return itemList;
    }
}
