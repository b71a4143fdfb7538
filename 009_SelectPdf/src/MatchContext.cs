/*
 * Maps a glyph id to candidate rules in one of three layouts chosen by format. Format1 looks the
 * id up directly in a map, Format2 checks a set and then uses CodeMap to pick an index into
 * groups, and Format3 tests the first child set of a single sequence rule. Each constructor fills
 * only the fields its format reads, and Groups must be set before Format2 matching. In every
 * format, a glyph for which the owner's metrics table reports MatchesVariation for this slot is
 * rejected with an empty list.
 */
using System;
using System.Collections.Generic;
using System.Linq;

internal sealed class MatchContext : LayoutElement
{
    /// <summary>
    /// Read only by Format1.
    /// </summary>
    private IDictionary<int, IList<SchemaBase>> symbolMap;
    /// <summary>
    /// matchedSymbols, lookup and groups are read only by Format2.
    /// </summary>
    private ICollection<int> matchedSymbols;
    private IList<IList<SchemaBase>> groups;
    /// <summary>
    /// Read only by Format3, and the third constructor always stores a SequenceMatcher2 here.
    /// </summary>
    private SchemaBase sequence;
    private CodeMap lookup;

    private BlockFormat format;

    internal MatchContext(BinaryTableReader map, int symbolIndex, IDictionary<int, IList<SchemaBase>> amsymbMap, BlockFormat amapFormat) : base(map, symbolIndex)
    {
        symbolMap = amsymbMap;
        format = amapFormat;
    }

    internal MatchContext(BinaryTableReader map, int symbolIndex, ICollection<int> amsymbsMatched, CodeMap mappedFielis, BlockFormat formates) : base(map, symbolIndex)
    {
        matchedSymbols = amsymbsMatched;
        lookup = mappedFielis;
        format = formates;
    }
    internal MatchContext(BinaryTableReader map, int symbolIndex, SequenceMatcher2 indexMapp, BlockFormat value) : base(map, symbolIndex)
    {
        sequence = indexMapp;
        format = value;
    }
    internal CodeMap Lookup()
    {
        return lookup;
    }

    internal void Lookup(CodeMap fLmatched)
    {
        lookup = fLmatched;
    }


    internal IList<IList<SchemaBase>> Groups()
    {
        return groups;
    }
    internal void Groups(IList<IList<SchemaBase>> value)
    {
        groups = value;
    }

    internal override IList<SchemaBase> Match(int value)
    {
        switch (format)
        {
            case BlockFormat.Format1:
                if (symbolMap.ContainsKey(value) && !Owner().GetMetricsTable().MatchesVariation(value, Slot()))
                {
                    IList<SchemaBase> temp;
                    symbolMap.TryGetValue(value, out temp);
                    return temp;
                }
                else
                {
                    return new List<SchemaBase>();
                }
            case BlockFormat.Format2:
                if (matchedSymbols.Contains(value) && !Owner().GetMetricsTable().MatchesVariation(value, Slot()))
                {
                    // The lookup result indexes groups directly. For example, id 42 mapping to 2
                    // returns groups[2]. A null groups or an out-of-range index throws.
                    int index = lookup.Lookup(value);
                    return groups[index];
                }
                else
                {
                    return new List<SchemaBase>();
                }
            case BlockFormat.Format3:
                // Only the first child set decides the match. The cast and the lookup both fail if
                // this object was built by a constructor other than the third.
                if (((SequenceMatcher2)sequence).ChildSets()[0].Contains(value) && !Owner().GetMetricsTable().MatchesVariation(value, Slot()))
                {
                    return new List<SchemaBase> { sequence };
                }
                else
                {
                    return new List<SchemaBase>();
                }
        }
        // Any format outside the three handled cases yields an empty list rather than null.
        return new List<SchemaBase>();
    }
}
