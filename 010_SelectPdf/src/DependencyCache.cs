/*
 * Maps non-null keys to attribute lists, rejecting a null key before any lookup, and releases
 * every cached list before emptying the map. ReleaseChildren clears nested lists children first,
 * but skips a whole subtree once a list's lqq() value is among the pinned attribute sets.
 */
using System;
using System.Collections.Generic;

/// <summary>Caches attribute lists by key and releases them when no longer needed.</summary>
public sealed partial class DependencyCache {
    private IDictionary<object, AttributeList> entries;
    private IDictionary<AttributeSet, object> pinned;

    internal DependencyCache() {
        entries = new Dictionary<object, AttributeList>();
        pinned = new Dictionary<AttributeSet, object>();
    }

    public object Resolve(Annotation2 annotation, object key) {
        if (key == null) {
            throw new ArgumentException(StringTable.qdu(-1702937998));
        }

        return Resolve(key, annotation.wvj());
    }

    public bool Contains(object key) {
        if (key == null) {
            throw new ArgumentException(StringTable.qdu(-1702937998));
        }

        return entries.ContainsKey(key);
    }

    public void ReleaseAll() {
        // The map is cleared only after this loop, since changing a Dictionary while enumerating
        // its Values throws.
        foreach (AttributeList list in entries.Values) {
            Release(list);
        }

        entries.Clear();
    }

    private void ReleaseChildren(AttributeList list) {
        if (pinned.ContainsKey(list.lqq())) {
            return;
        }

        foreach (INode2 child in list.Children()) {
            if (child is AttributeList) {
                ReleaseChildren((AttributeList)child);
            }
        }

        list.Clear();
    }
}
