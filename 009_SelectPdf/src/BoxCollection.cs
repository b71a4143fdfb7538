/*
 * Groups bounded item lists and flattens their viewport mappers, in box order, into one cached
 * array for hit-testing. Adding a box marks it with SetFlag(true) and drops the cache, which
 * GetItems rebuilds on its next call. FindMatches scans that flattened array for mappers that have
 * a given index and whose bounds intersect a rectangle.
 */
using System;
using System.Collections;

/// <summary>
/// Collection of bounded item lists with a flattened item cache.
/// </summary>
internal sealed class BoxCollection
{
    /// <summary>
    /// Null means stale, and GetItems rebuilds it. Mappers added to a box after caching are not
    /// seen until another AddBox clears the cache.
    /// </summary>
    private ViewportMapper[] _items;
    private ArrayList _boxes = new ArrayList();

    public void AddBox(BoundedItemList box)
    {
        _boxes.Add(box);
        box.SetFlag(true);
        _items = null;
    }

    public BoundedItemList[] GetBoxes()
    {
        BoundedItemList[] result = new BoundedItemList[_boxes.Count];
        // Returns a fresh array on each call, so editing it does not change the internal list.
        _boxes.CopyTo(result);
        return result;
    }

    public ViewportMapper[] GetItems()
    {
        if (_items != null)
        {
            return _items;
        }

        ArrayList items = new ArrayList();
        foreach (BoundedItemList box in _boxes)
        {
            ViewportMapper[] mappers = box.ToArray();
            for (int i = 0; i < mappers.Length; i++)
            {
                items.Add(mappers[i]);
            }
        }

        ViewportMapper[] result = new ViewportMapper[items.Count];
        items.CopyTo(result);
        _items = result;
        return result;
    }

    public int Count()
    {
        return _boxes.Count;
    }

    public ViewportMapper[] FindMatches(int index, double x, double y, double width, double height)
    {
        ArrayList matches = new ArrayList();
        bool found = false;
        foreach (ViewportMapper mapper in GetItems())
        {
            // Returns only the first contiguous run of matches. For example, if all mappers
            // intersect and their indices are 2, 2, 3, 2 with index 2, the first two are returned;
            // the scan stops at the 3 and skips the last.
            if (index == mapper.GetIndex() && mapper.IntersectsBounds(x, y, width, height))
            {
                matches.Add(mapper);
                found = true;
            }
            else if (found)
            {
                break;
            }
        }

        ViewportMapper[] result = new ViewportMapper[matches.Count];
        matches.CopyTo(result);
        return result;
    }
}
