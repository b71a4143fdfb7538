/*
 * Keeps an ordered list of PdfObject2 items, each wrapped in a ChangeTracker that may also carry
 * an IKey, with lookups by position, by item and by key. Add and AddWithKey append a tracker,
 * record the item in a set and in an item-to-index map, and write the new index back into the item
 * (and key) through Position, so later lookups can return that stored position without searching.
 * entriesByKey maps a key's ith value to its tracker, and MaxKey holds the largest ith seen.
 * FindIndex backs Contains, IndexOf, FindValue and TryAttach, and lastIndex holds the result of
 * the latest such search or add.
 */
using System;
using System.Collections.Generic;

#nullable disable

internal sealed class ObjectList3
{
    int lastIndex;
    /// <summary>
    /// Largest key.ith passed to AddWithKey so far, narrowed to int; it starts at 0 and is only
    /// ever raised.
    /// </summary>
    internal int MaxKey;
    private List<ChangeTracker> items = new List<ChangeTracker>();
    internal Dictionary<long, ChangeTracker> entriesByKey = new Dictionary<long, ChangeTracker>();
    Dictionary<PdfObject2, long> indexByItem = new Dictionary<PdfObject2, long>();
    HashSet<PdfObject2> itemSet = new HashSet<PdfObject2>();

    internal ObjectList3()
    { }

    internal ChangeTracker this[int index]
    {
        get { if (index < 0 || index > items.Count) throw new ArgumentOutOfRangeException(StringResolver.Decode(-75571246)); else return items[index]; }
    }

    internal int GetCount() { return items.Count; }

    internal void Add(PdfObject2 item)
    {
        if (item == null) throw new ArgumentNullException(StringResolver.Decode(-75571223));
        // An ISource is replaced by the object it provides, so the list, set and map hold the
        // provided object, not the wrapper.
        if (item is ISource) item = (item as ISource).Provide();
        ChangeTracker tracker = new ChangeTracker(item);
        items.Add(tracker);
        itemSet.Add(item);
        // Only the first index of an item is kept in the map; adding the same item twice leaves
        // indexByItem one entry short of items, which makes FindIndex fall back to scanning.
        if (!indexByItem.ContainsKey(item)) indexByItem.Add(item, items.Count - 1);
        lastIndex = items.Count - 1;
        // Writes the new index into the item so FindIndex can return it directly.
        item.Position(lastIndex);
        item.Parent(Holder.Registered);
    }

    internal void AddWithKey(PdfObject2 item, IKey key)
    {
        if (item == null) throw new ArgumentNullException(StringResolver.Decode(-75723719));
        if (key == null) throw new ArgumentNullException(StringResolver.Decode(-75571228));
        if (item is ISource) item = (item as ISource).Provide();
        ChangeTracker tracker = new ChangeTracker(item, key);
        // Example: keys with ith 3, then 7, then 5 leave MaxKey at 7.
        if (MaxKey < key.ith) MaxKey = (int)key.ith;
        items.Add(tracker);
        itemSet.Add(tracker.GetSource());
        if (!indexByItem.ContainsKey(tracker.GetSource())) indexByItem.Add(tracker.GetSource(), items.Count - 1);
        // Dictionary.Add throws ArgumentException if another entry already uses this ith.
        entriesByKey.Add(key.ith, tracker);
        int index = items.Count - 1;
        key.Position(index);
        item.Position(index);
    }

    internal void RemoveAt(int index)
    {
        // The list, the set and the stored positions are updated here; the index map keeps its entry,
        // so its count no longer matches and FindIndex uses the linear scan from then on.
        itemSet.Remove(items[index].GetSource());
        items[index].GetSource().Position(-1);
        if (items[index].GetTarget() != null) items[index].GetTarget().Position(-1);
        items.RemoveAt(index);
        // Only positions that were stored are moved down; a cleared (-1) position stays cleared.
        for (int ix = index; ix < items.Count; ix++)
        {
            if (items[ix].GetSource().Position() != -1) items[ix].GetSource().Position(ix);
            if (items[ix].GetTarget() != null && items[ix].GetTarget().Position() != -1) items[ix].GetTarget().Position(ix);
        }
    }

    internal bool Contains(PdfObject2 item)
    {
        return FindIndex(item) >= 0;
    }

    internal bool ContainsKey(IKey key)
    {
        return entriesByKey.ContainsKey(key.ith);
    }

    internal IKey GetValueAt(int index)
    {
        return items[index].GetTarget();
    }

    internal IKey FindValue(PdfObject2 item, out bool notFound)
    {
        lastIndex = FindIndex(item);
        IKey result;
        if (lastIndex < 0 || lastIndex >= GetCount()) { notFound = true; result = null; }
        else { notFound = false; result = items[lastIndex].GetTarget(); }
        return result;
    }

    internal PdfObject2 GetItemAt(int index)
    {
        return items[index].GetSource();
    }

    internal PdfObject2 FindItemByKey(IKey key)
    {
        // Any failure, such as no entry for key.ith, is caught and turned into a null result.
        try
        {
            PdfObject2 result = entriesByKey[key.ith].GetSource();
            return result;
        }
        catch { return null; }
    }

    internal int IndexOfKey(IKey key)
    {
        int i = -1;
        // A key that already carries a position returns it without any lookup.
        if (key.Position() != -1) return key.Position();
        // When the key map is empty, it is filled from the trackers' targets before the membership
        // test.
        if (entriesByKey.Count == 0)
        {
            if (items.Count == 0) return i;
            for (int ix = 0; ix < items.Count; ix++)
                if (items[ix].GetTarget() != null) entriesByKey.Add(items[ix].GetTarget().ith, items[ix]);

            if (!entriesByKey.ContainsKey(key.ith)) return i;
            return items.IndexOf(entriesByKey[key.ith]);
        }
        if (!entriesByKey.ContainsKey(key.ith)) return i;
        return items.IndexOf(entriesByKey[key.ith]);
    }

    /// <summary>
    /// Attaches key to the tracker of item only if that tracker has no target yet; found reports
    /// whether the item is in the list, and the result is true only when the key was actually set.
    /// </summary>
    internal bool TryAttach(PdfObject2 item, IKey key, out bool found)
    {
        if (item == null) throw new ArgumentNullException(StringResolver.Decode(-75571213));
        if (key == null) throw new ArgumentNullException(StringResolver.Decode(-75571314));
        bool result = true; found = true;
        lastIndex = FindIndex(item);
        if (lastIndex < 0 || lastIndex >= items.Count) { result = false; found = false; }
        else
        {
            ChangeTracker tracker = items[lastIndex];
            if (tracker.GetTarget() != null) result = false;
            else tracker.SetTarget(key);
        }
        return result;
    }

    internal int IndexOf(PdfObject2 item)
    {
        return FindIndex(item);
    }

    internal void SetItem(int index, PdfObject2 item)
    {
        if (item == null) throw new ArgumentNullException(StringResolver.Decode(-75571323));
        if (index < 0 || index > GetCount()) throw new ArgumentOutOfRangeException(StringResolver.Decode(-75571312));
        ChangeTracker tracker = items[index];
        // When the item changes, the old item's map and set entries are swapped for the new one,
        // so lookups by the new item work and the old one is no longer found through them.
        if (tracker.GetSource() != item) { tracker.GetSource().Position(-1); indexByItem.Remove(tracker.GetSource()); indexByItem.Add(item, index); itemSet.Remove(tracker.GetSource()); itemSet.Add(item); }
        tracker.SetSource(item); item.Position(index);
    }

    internal void ReplaceItem(PdfObject2 oldItem, PdfObject2 newItem)
    {
        if (oldItem == null) throw new ArgumentNullException(StringResolver.Decode(-75571291));
        if (newItem == null) throw new ArgumentNullException(StringResolver.Decode(-75571280));
        int i = IndexOf(oldItem);
        // An oldItem that is not in the list is reported as an ArgumentException rather than
        // ignored.
        if (i < 0) throw new ArgumentException(StringResolver.Decode(-75571377), StringResolver.Decode(-75571347));
        SetItem(i, newItem);
    }

    private int FindIndex(PdfObject2 item)
    {
        int i = -1;
        // A stored position, set by Add, AddWithKey or SetItem, wins over every other lookup.
        if (item.Position() != -1) return item.Position();
        // The map is trusted only while it has one entry per list slot; otherwise its indexes may
        // be missing or out of date.
        if (GetCount() == indexByItem.Count)
        {
            if (indexByItem.ContainsKey(item)) i = (int)indexByItem[item];
            else if (item.DefaultValue() != null && indexByItem.ContainsKey(item.DefaultValue())) i = (int)indexByItem[item.DefaultValue()];
        }
        else if (itemSet.Contains(item)) for (int ix = GetCount() - 1; ix >= 0; ix--) if (items[ix].GetSource() == item)
                {
                    i = ix;
                    break;
                }
        return i;
    }
}
