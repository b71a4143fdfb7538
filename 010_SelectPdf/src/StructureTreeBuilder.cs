/*
 * Indexes a document's structure-tree parent tree and writes entries back to it. The constructor
 * opens kidsHelper over the afdt-keyed index, then runs InitWrappers, which reads every existing
 * entry, records the next free key and passes each ContextNode child of the referenced elements to
 * tmy, the routine AddPageElement also uses for new nodes. RegisterParentTreeEntry turns one
 * page's numbered nodes into an array stored under a given key, and NextStructKey reports the key
 * after a page's last one.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;

internal sealed partial class StructureTreeBuilder
{
    private KeyFactory2 doc;
    private TypeIndex kidsHelper;
    private IDictionary<OrderedEntry, ElementGroup> structElemToWrapperMap;
    private IDictionary<OrderedEntry, int?> structElemToParentTreeIndexMap;
    private IDictionary<OrderedEntry, int?> pageToPageParentIndexMap;

    internal StructureTreeBuilder(KeyFactory2 doc)
    {
        this.doc = doc;
        this.kidsHelper = new TypeIndex(doc.tpz().hwb(), AttributeKey.afdt);
        this.pageToPageParentIndexMap = new Dictionary<OrderedEntry, int?>();
        InitWrappers();
        this.structElemToParentTreeIndexMap = new Dictionary<OrderedEntry, int?>();
    }

    public int NextStructKey(Section page)
    {
        ElementGroup wrapper = tmu(page);
        // Zero when the page has no group or its ftg() collection is empty; otherwise one past the
        // key of the last entry ftg() yields, e.g. keys 0, 1, 4 give 5.
        if (wrapper == null || wrapper.ftg().Count == 0)
        {
            return 0;
        }
        else
        {
            return wrapper.ftg().Last().Key + 1;
        }
    }

    public AttributeSet GetRootNode()
    {
        return (AttributeSet)kidsHelper.pwv().idk(doc.tpz());
    }

    public void AddPageElement(ContextNode value)
    {
        tmy(value, false);
    }

    private void InitWrappers()
    {
        this.structElemToWrapperMap = new Dictionary<OrderedEntry, ElementGroup>();

        IDictionary<int?, Value> parentTreeEntriesMap = new TypeIndex(doc.tpz().hwb(), AttributeKey.afdt).GetIndex();
        ICollection<AttributeSet> parentTreeElements = new ItemList2<AttributeSet>();
        // Starts at -1 so that an empty parent tree stores 0 below.
        int maxIndex = -1;

        using (IEnumerator<KeyValuePair<int?, Value>> i = parentTreeEntriesMap.GetEnumerator())
        {
            while (i.MoveNext())
            {
                KeyValuePair<int?, Value> currEntry = i.Current;

                int? key = currEntry.Key;
                if (key.HasValue && key.Value > maxIndex)
                {
                    maxIndex = key.Value;
                }

                Value entryValue = currEntry.Value;
                // A single AttributeSet entry is taken as it is, while a NodeList entry
                // contributes each of its non-null items.
                if (entryValue.adqu())
                {
                    parentTreeElements.Add((AttributeSet)entryValue);
                }
                else if (entryValue.adqt())
                {
                    for (int j = 0 ; j < ((NodeList)entryValue).wlb() ; ++j)
                    {
                        AttributeSet parentTreeStructElemArray = ((NodeList)entryValue).wlc(j);
                        if (parentTreeStructElemArray != null) // skip null-values in parent tree arrays
                        {
                            parentTreeElements.Add(parentTreeStructElemArray);
                        }
                    }
                }

            }
        }
        // Stores one past the highest non-null key under afdu, e.g. keys 0, 3, 7 give 8.
        doc.lqq().aagt(AttributeKey.afdu, new NumberValue(maxIndex + 1));

        foreach (AttributeSet elem in parentTreeElements)
        {
            foreach (INode2 bAchild in new AttributeList(elem).Children())
            {
                if (bAchild is ContextNode)
                {
                    // Existing nodes go to tmy with true, unlike AddPageElement, which passes
                    // false.
                    tmy((ContextNode)bAchild, true);
                }
            }
        }
    }

    private bool RegisterParentTreeEntry(IDictionary<int, ContextNode> parentTreeEntryValue, int structParentIndex)
    {
        NodeList elemsForParentTree = new NodeList();
        int mcid = 0;
        foreach (KeyValuePair<int, ContextNode> numAndElemInPage in parentTreeEntryValue)
        {
            ContextNode kid = numAndElemInPage.Value;
            AttributeSet taggedParent = ((AttributeList)kid.Parent()).lqq();
            // Nodes whose parent fails adqi() are not written, though a later node's padding fills
            // their slot.
            if (taggedParent.adqi())
            {
                // mcid rises once per check, so each node lands at its Ordinal: ordinals 0 and 2
                // give [P0, EmptyValue, P2]; nodes must arrive in ascending Ordinal, as the loop
                // only pads forward.
                while (mcid++ < kid.Ordinal())
                {
                    elemsForParentTree.piq(EmptyValue.Instance); // write nulls for not marked content items
                }
                elemsForParentTree.piq(taggedParent);
            }
        }
        // When wlc() is false the array is attached with idk, stored under structParentIndex
        // through kidsHelper and registered with hvl before adqg; the result tells whether
        // anything was stored.
        if (!elemsForParentTree.wlc())
        {
            elemsForParentTree.idk(doc.tpz());
            kidsHelper.pwu(structParentIndex, (Value)elemsForParentTree);
            doc.tpz().hvl(elemsForParentTree, h.TAG_STRUCTURE_ELEMENT);
            elemsForParentTree.adqg();
            return true;
        }
        return false;
    }

    private int GetOrAssignColumnSpan(Section page)
    {
        int result = page.GetColumnSpan();
        // A negative span counts as unset: the document's hvr() value is used instead and written
        // to the page under afjy.
        if (result < 0)
        {
            result = page.GetDocument().hvr();
            page.lqq().aagt(AttributeKey.afjy, new NumberValue(result));
        }
        return result;
    }

    private static Value GetKidReference(ContextNode kid)
    {
        // Only cng nodes yield a value, read from afjr; any other node gives null.
        if (kid is cng)
        {
            return ((AttributeSet)kid.lqq()).aagt(AttributeKey.afjr, false);
        }

        return null;
    }

    /// <summary>
    /// Holds ContextNodes keyed by int in three maps: flatElements keeps insertion order,
    /// sortedElements key order, and elementsByParent groups them by OrderedEntry.
    /// </summary>
    internal sealed class ElementGroup
    {
        internal IDictionary<int, ContextNode> flatElements = new InsertionOrderDictionary<int, ContextNode>();
        internal SortedDictionary<int, ContextNode> sortedElements = new SortedDictionary<int, ContextNode>();
        internal IDictionary<OrderedEntry, SortedDictionary<int, ContextNode>> elementsByParent = new InsertionOrderDictionary<OrderedEntry, SortedDictionary<int, ContextNode>>();
    }
}
