/*
 * Contains two groups of static helpers. UcSelector picks and merges items by their iqm() measure,
 * keeping one entry per nesting level; CapAt copies the caller's list, pads it to the level and
 * lets a given item replace the entries it matches or beats. TreeWalker walks each root of a
 * Context, hands every root to a filter, and then recursively lets the filter replace entries
 * inside lists and dictionaries. Collect runs that walk with a NodeCollector and returns what the
 * collector gathered.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Security;
using System.Linq;

/// <summary>
/// Provides selection helpers over lists of drawable items.
/// </summary>
internal sealed class UcSelector
{
    /// <summary>
    /// Returns the item with the largest measure, skipping null items.
    /// </summary>
    /// <param name="rects"></param>
    /// <returns></returns>
    public static DrawableBase MaxBy(IList<DrawableBase> rects)
    {
        // Returns null for an empty list or one that holds only nulls. The strict greater-than
        // keeps the first item on ties, so measures 2, 5, 5 give the first 5.
        DrawableBase rU = null; // result
        DrawableBase r;
        foreach (DrawableBase rect in rects)
        {
            if ((r = rect) == null)
                continue;
            if (rU == null ||
                r.iqm() > rU.iqm())
                rU = r;
        }
        return rU;
    }
    /// <summary>
    /// Returns a list holding the given item once per level.
    /// </summary>
    /// <param name="bb"></param>
    /// <param name="level"></param>
    /// <returns></returns>
    public static IList<DrawableBase> Repeat(DrawableBase bb, int level)
    {
        // The same reference is added level times; a level of zero or below gives an empty list.
        IList<DrawableBase> clist = // container list
            new List<DrawableBase>();
        for (int i = 0; i < level; i++)
        {
            clist.Add(bb);
        }
        return clist;
    }
    /// <summary>
    /// Returns a new list with the items of the given list, padded
    /// with the given item up to the nesting level. Items up to the
    /// level that are missing or not larger than the given item are
    /// replaced with it.
    /// </summary>
    /// <param name="clist">
    /// List of items. For each nesting level an element
    /// in the list may be present.
    /// </param>
    /// <param name="bbox">
    /// The item willing to replace others.
    /// </param>
    /// <param name="level">
    /// The depth index of nesting.
    /// </param>
    public static IList<DrawableBase> CapAt(IList<DrawableBase> clist, DrawableBase bbox, int level)
    {
        // Worked example: items A(3), null, C(9), a bbox measuring 5, and level 4. Copying and
        // padding give A, null, C, bbox. The loop then checks the first three, replacing A (3 <=
        // 5) and the null and keeping C, so the result is bbox, bbox, C, bbox.
        IList<DrawableBase> 
            newClist = new List<DrawableBase>();
        /**
         * Merge lists
         */
        if (clist != null)
            GeneralExtensions.AddRange<DrawableBase>(newClist, clist); // in any case make new instance
        /**
         * Extend for the rest
         */
        while (newClist.Count < level)
        {
            newClist.Add(bbox);
        }
        /**
         * Add bbox to the lists
         */
        for (int i = clist == null ? level : 
            Math.Min(clist.Count, level), j = 0; j < i; j++)
        {
            // we check whether current list's each item was defined
            if (newClist[j] == null ||
                bbox != null && 
                newClist[j].iqm() <= bbox.iqm())
                newClist[j] = bbox; // replace whatever there is
        }
        // Items of clist beyond level are kept without being checked. With a null bbox only null
        // entries are matched, and they stay null.
        return newClist;
    }
}
/// <summary>
/// Walks through a tree of values and lets a filter replace entries.
/// </summary>
internal sealed class TreeWalker
{
    /// <summary>
    /// Collects the values accepted by the given validator.
    /// </summary>
    public static IList<Value> Collect(Context reader, IValidator validator)
    {
        // The collector serves as both the filter and the accumulator; aahr() is read only after
        // the whole walk has ended.
        NodeCollector resTags = new NodeCollector(validator);
        TreeWalker.Visit(reader, (IEnvelopeFilter)resTags);
        return resTags.aahr();
    }
    /// <summary>
    /// Walks through the roots of the given context and lets the
    /// filter transform every nested entry.
    /// </summary>
    public static void Visit(Context reader, IEnvelopeFilter repls)
    {
        foreach (OrderedEntry root in reader.hwm())
        {
            // Apply receives the resolved root even when it is null; only the descent below is
            // skipped for null.
            Value repl = root.ResolveRoot();
            repls.Apply(repl);
            if (repl == null)
                continue;
            TreeWalker.Visit(repl, repls);
        }
    }
    /// <summary>
    /// List scanning.
    /// </summary>
    private static void Visit(NodeList dict,
        IEnvelopeFilter repls)
    {
        // wlb() is read again on every pass. A replacement is written back only when Transform
        // returned a different reference, and the recursion follows the new entry, so the nodes
        // visited come from the replacement.
        for (int i = 0; i < dict.wlb(); i++)
        {
            Value entry = dict.piq(i);
            Value newEntry = repls.Transform(entry);
            if (!ReferenceEquals(entry, newEntry))
                dict.wld(i, newEntry);
            // Entries for which adqi() is true are not descended into.
            if (newEntry != null &&
                !newEntry.adqi())
                // Recursive scanning
                Visit(newEntry, repls);
        }
    }
    /// <summary>
    /// Object scanning.
    /// </summary>
    private static void Visit(Value obj,
        IEnvelopeFilter repls)
    {
        // An icx() code of 1 routes to list scanning, and codes 3 and 9 are cast to AttributeSet
        // and passed on; every other code ends the descent here.
        switch (obj.icx())
        {
            case 1:
                Visit((NodeList)obj, repls);
                break;
            case 3:
            case 9:
                Visit((AttributeSet)obj, repls);
                break;
        }
    }
}
