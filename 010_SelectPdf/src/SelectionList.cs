/*
 * Tracks entries in items next to the inherited adkb list; ClearAll empties both together.
 */
using System.Collections.Generic;

internal sealed class SelectionList : IListItem
{
    internal List<IListItem> items = new List<IListItem>();

    public SelectionList()
    {
    }

    public void ClearAll()
    {
        for (int i = 0; i < items.Count; i++)
        {
            items[i] = null;
        }
        items.Clear();
        adkb.Clear();
    }

    public IListItem PeekFirst()
    {
        if (adkb.Count > 0)
        {
            return adkb[0];
        }
        return null;
    }

    /// <summary>
    /// Counts items, minus one when adkb[0] is not the same reference as items[0]: three items with
    /// differing heads give 2.
    /// </summary>
    public int GetEffectiveCount()
    {
        int count = items.Count;
        if (count > 0)
        {
            if ((object)adkb[0] != (object)items[0])
            {
                count--;
            }
        }
        return count;
    }
}
