/*
 * Reads the three layouts of a context-substitution block and appends one CandidateProvider per
 * block to agir. Format one keys lists of rules by the values of a coverage list. Format two
 * builds one provider holding a coverage list and three class maps, then attaches its rule groups
 * afterwards. Format three reads parallel offset lists into value sets for a single
 * SequenceMatcher2. All three share the reader cursor reached through jjf(), so the fixed header
 * fields are read first; only then do ReadIntList, ReadIntSets and jjd seek elsewhere and move the
 * cursor away from the header.
 */
using System.Collections.Generic;

sealed class BlockStructureReader : BlockReaderBase
{
    /// <summary>
    /// offsetIndex is the start of the block. The header offsets read here are relative to it, and
    /// ReadOffsets keeps a stored zero as zero.
    /// </summary>
    internal override void ReadFormatOne(int offsetIndex)
    {
        int i, j;
        IDictionary<int, IList<SchemaBase>> rangesPerGroup = new Dictionary<int, IList<SchemaBase>>();

        // Despite its name, this value is used only as an offset from offsetIndex to the coverage
        // list read below.
        int glyphIdCount = jjf().GetReader().ReadUInt16();

        int rangeGroupCount = jjf().GetReader().ReadUInt16();

        int[] offsetsToRangeGroup = jjf().ReadOffsets(rangeGroupCount, offsetIndex);

        // The list must hold at least rangeGroupCount values, because group i is keyed by its i-th
        // value. Dictionary.Add throws if two groups get the same key.
        IList<int> filestartingGlyphs = jjf().ReadIntList(offsetIndex + glyphIdCount);

        for (i = 0; i < rangeGroupCount; i++)
        {
            // Go to the beginning of the range group
            jjf().GetReader().SeekTo(offsetsToRangeGroup[i]);

            int rangeCount = jjf().GetReader().ReadUInt16();
            // Rule offsets inside a group are relative to the group's own start, not to the
            // block's start.
            int[] groupOffset = jjf().ReadOffsets(rangeCount, offsetsToRangeGroup[i]);

            IList<SchemaBase> intervals = new List<SchemaBase>(rangeCount);

            for (j = 0; j < rangeCount; j++)
            {
                jjf().GetReader().SeekTo(groupOffset[j]);

                int numItems = jjf().GetReader().ReadUInt16();
                int[] endOffPrefixItems = jjf().ReadIndexArray(numItems);

                int suffixItemCount = jjf().GetReader().ReadUInt16();
                // The second count includes one item that is not stored, so one value fewer is
                // read.
                int[] endOffSuffixItems = jjf().ReadIndexArray(suffixItemCount - 1);

                int substituteCount = jjf().GetReader().ReadUInt16();
                int[] substituteGlyphIds = jjf().ReadIndexArray(substituteCount);

                // Each rule ends with oldItems pairs of uint16 values.
                int oldItems = jjf().GetReader().ReadUInt16();

                Node2[] items = jjf().ReadNodePairs(oldItems);

                intervals.Add(new SequenceMatcher2(
                    endOffPrefixItems,
                    endOffSuffixItems,
                    substituteGlyphIds, items));
            }
            rangesPerGroup.Add(filestartingGlyphs[i], intervals);
        }

        // In format one, the provider receives the groups directly, keyed by coverage value.
        agir.Add(new CandidateProvider(jjf(), jjd(), rangesPerGroup, BlockFormat.Format1));
    }

    /// <summary>
    /// Reads five uint16 fields: an offset to a coverage list, three offsets to class maps (all
    /// relative to offsetIndex), and the group count. The group offsets follow.
    /// </summary>
    internal override void ReadFormatTwo(int offsetIndex)
    {
        int i, j;
        int[] offsets;
        CandidateProvider provider;
        IList<SchemaBase> prefixSuffixInfos;

        int idMap = jjf().GetReader().ReadUInt16();
        int idDelta = jjf().GetReader().ReadUInt16();
        int rangeShiftFormat4 = jjf().GetReader().ReadUInt16();
        int itemCountFormat4 = jjf().GetReader().ReadUInt16();
        int count = jjf().GetReader().ReadUInt16();

        offsets = jjf().ReadOffsets(count, offsetIndex);

        ICollection<int> glyphIdList = new List<int>(jjf().ReadIntList(offsetIndex + idMap));

        CodeMap idDeltaArray = jjd(jjf().GetReader(), offsetIndex + idDelta);

        CodeMap idRangeOffsetFormat3 = jjd(jjf().GetReader(), offsetIndex + rangeShiftFormat4);

        CodeMap subTableOffset = jjd(jjf().GetReader(), offsetIndex + itemCountFormat4);

        // The provider is created before the groups because every SequenceMatcher2 below receives
        // it. Its groups are attached through SetGroups once all of them have been read.
        provider = new CandidateProvider(jjf(), jjd(), glyphIdList, idDeltaArray, idRangeOffsetFormat3, subTableOffset, BlockFormat.Format2);

        IList<IList<SchemaBase>> prefixSuffixInfosPerGroup = new List<IList<SchemaBase>>(count);

        for (i = 0; i < count; i++)
        {
            prefixSuffixInfos = null;

            // A zero group offset marks an empty group. Null is added in its place so that list
            // position i still matches group i.
            if (offsets[i] != 0)
            {
                jjf().GetReader().SeekTo(offsets[i]);

                int length = jjf().GetReader().ReadUInt16();

                int[] offset = jjf().ReadOffsets(length, offsets[i]);

                prefixSuffixInfos = new List<SchemaBase>(length);
                for (j = 0; j < length; j++)
                {
                    jjf().GetReader().SeekTo(offset[j]);

                    int numItems = jjf().GetReader().ReadUInt16();
                    int[] prefixEndOffsets = jjf().ReadIndexArray(numItems);

                    int suffixItemCount = jjf().GetReader().ReadUInt16();
                    // As in format one, the second count covers one item more than is stored.
                    int[] suffixEndOffsets = jjf().ReadIndexArray(suffixItemCount - 1);

                    int substituteCount = jjf().GetReader().ReadUInt16();
                    int[] substituteCids = jjf().ReadIndexArray(substituteCount);

                    int rest = jjf().GetReader().ReadUInt16();

                    Node2[] restOfItems = jjf().ReadNodePairs(rest);

                    SequenceMatcher2 matcher = new SequenceMatcher2(provider, prefixEndOffsets, suffixEndOffsets, substituteCids, restOfItems);
                    prefixSuffixInfos.Add(matcher);
                }
            }

            prefixSuffixInfosPerGroup.Add(prefixSuffixInfos);
        }

        provider.SetGroups(prefixSuffixInfosPerGroup);

        agir.Add(provider);
    }

    /// <summary>
    /// Format three reads three counted offset lists, each relative to offsetIndex, and then
    /// counted pairs. Each offset list is then expanded into one value set per offset, in the same
    /// order.
    /// </summary>
    internal override void ReadFormatThree(int offsetIndex)
    {
        int fileRangeEntries = jjf().GetReader().ReadUInt16();
        int[] fileRanges = jjf().ReadOffsets(fileRangeEntries, offsetIndex);

        int groupEntries = jjf().GetReader().ReadUInt16();
        int[] groupOffset = jjf().ReadOffsets(groupEntries, offsetIndex);

        int prefixSuffixInfoEntries = jjf().GetReader().ReadUInt16();
        int[] startIndex = jjf().ReadOffsets(prefixSuffixInfoEntries, offsetIndex);

        int groupEntries0 = jjf().GetReader().ReadUInt16();
        // The header fields end here. The ReadIntSets calls below seek to each set, so nothing
        // more can be read from the header afterwards.
        Node2[] groupLenghtEntryArray = jjf().ReadNodePairs(groupEntries0);

        IList<ICollection<int>> itemOffsets = new List<ICollection<int>>(fileRangeEntries);
        jjf().ReadIntSets(fileRanges, itemOffsets);

        IList<ICollection<int>> groups2 = new List<ICollection<int>>(groupEntries);
        jjf().ReadIntSets(groupOffset, groups2);

        IList<ICollection<int>> cu = new List<ICollection<int>>(prefixSuffixInfoEntries);
        jjf().ReadIntSets(startIndex, cu);

        // A single matcher holds all sets and pairs; unlike the other two formats, this one has no
        // groups.
        SequenceMatcher2 prefixSuffixInfo = new SequenceMatcher2(itemOffsets, groups2, cu, groupLenghtEntryArray);

        agir.Add(new CandidateProvider(jjf(), jjd(), prefixSuffixInfo, BlockFormat.Format3));
    }
}
