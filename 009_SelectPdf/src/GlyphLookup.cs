/*
 * Indexes resource pairs from an element set by the object identifier each pair reports first.
 * Every pair that shares an identifier is kept in a list, in set order. The indexer returns the
 * earliest such pair, or null when the identifier was never seen, so later duplicates are stored
 * but never returned by it.
 */
using System;
using System.Collections;
using System.Collections.Generic;

internal sealed class GlyphLookup
{
    private Dictionary<ObjectIdentifier, List<ResourcePair2>> entries;

    internal GlyphLookup(ElementSet nps)
    {
        // Capacity is the element count, the most distinct identifiers the set can produce.
        entries = new Dictionary<ObjectIdentifier, List<ResourcePair2>>(nps.Count());
        for (int i = 0; i < nps.Count(); i++)
        {
            ResourcePair2 annotationPage = ResourcePair2.FromObject(nps[i]);
            ObjectIdentifier name = annotationPage.GetFirst();
            if (entries.ContainsKey(name))
            {
                List<ResourcePair2> list;
                object list2 = entries[name];
                if (list2 is ResourcePair2)
                {
                    list = new List<ResourcePair2>();
                    list.Add(list2 as ResourcePair2);
                    list.Add(annotationPage);
                }
                else
                {
                    list = (List<ResourcePair2>)list2;
                    list.Add(annotationPage);
                }
                entries[name] = list;
            }
            else
            {
                // A first occurrence gets a one-slot list, and later pairs with the same
                // identifier are appended to it.
                List<ResourcePair2> list = new List<ResourcePair2>(1);
                list.Add(annotationPage);
                entries[name] = list;
            }
        }
    }

    [System.Runtime.CompilerServices.IndexerName("Item")]
    internal ResourcePair2 this[ObjectIdentifier key]
    {
        get
        {
            if (entries.ContainsKey(key))
            {
                object obj = entries[key];
                if (obj is IList)
                    return (ResourcePair2)((IList)obj)[0];
                else
                    return (ResourcePair2)obj;
            }
            else
                return null;
        }
    }
}
