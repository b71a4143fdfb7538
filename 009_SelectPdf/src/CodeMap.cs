/*
 * Wraps a replaceable int-to-int dictionary; an absent key looks up as 0, and IsMarked is true
 * only for keys whose value is exactly 3.
 */
using System.Collections.Generic;
using System.Linq;

internal sealed class CodeMap
{
    internal System.Collections.Generic.Dictionary<int, int> valueMap = new System.Collections.Generic.Dictionary<int, int>();

    internal System.Collections.Generic.Dictionary<int, int> GetMap()
    {
        return valueMap;
    }

    /// <summary>
    /// Stores the caller's dictionary itself, so later changes on either side are seen by both.
    /// </summary>
    internal void SetMap(System.Collections.Generic.Dictionary<int, int> map)
    {
        valueMap = map;
    }

    internal int Lookup(int key)
    {
        int value;
        GetMap().TryGetValue(key, out value);
        return value;
    }

    internal bool IsMarked(int key)
    {
        return GetMap().ContainsKey(key) && Lookup(key) == 3;
    }
}
