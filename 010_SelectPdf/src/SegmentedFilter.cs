/*
 * Reads contextual lookup subtables in three formats and applies them to a span of text.
 * ReadSection reads the format number at an offset and dispatches; each reader adds one component.
 * Match tries the components in order. On the first one that yields a rule, it runs the nested
 * lookups named by that rule's records at their positions, then restores the span bounds.
 */
using System;
using System.Collections.Generic;

#pragma warning disable CS1591
#pragma warning disable CS0618
#pragma warning disable CS1573

internal partial class SegmentedFilter : CacheBase
{
    protected internal IList<ITableItem> components;

    protected internal SegmentedFilter(ISampleSource source, int index, int[] ranges)
        : base(source, index, ranges)
    {
        components = new List<ITableItem>();
        fkv();
    }

    /// <summary>
    /// Returns true if any nested lookup matched. If no component yields a rule, the cursor
    /// advances by one so the caller moves past the current position.
    /// </summary>
    public override bool Match(TextSpanList line)
    {
        bool match = false;
        int start = line.Start;
        int end = line.End;
        int cursor = line.Cursor;
        foreach (ITableItem item in components)
        {
            ColumnBuilderBase rule = item.fgv(line);
            if (rule != null)
            {
                int oldEnd = line.End;
                Extent[] extents = rule.fxx();
                MatchContext context = new MatchContext();
                context.kbu = line;
                foreach (Extent extent in extents)
                {
                    // Each record's position is counted from the saved cursor, not from where the
                    // previous record left off. ftg is called veh times to step forward.
                    context.kbw = cursor;
                    for (int i = 0; i < extent.veh; i++)
                    {
                        context.ftg(kbt, kbr);
                    }
                    line.Cursor = context.kbw;
                    // Match is evaluated on the left of the OR, so every record runs even after an
                    // earlier one has matched.
                    match = kbt.rtg(extent.vei).Match(line) | match;
                }
                line.Cursor = line.End;
                line.Start = start;
                // Nested lookups can change the span's end. Example: End is 10 before the rule and
                // a nested match leaves it at 8. Then delta is 2 and the restored End is 10 - 2 =
                // 8, while Start returns to its saved value.
                int delta = oldEnd - line.End;
                line.End = end - delta;
                return match;
            }
        }
        line.Cursor++;
        return match;
    }

    protected internal override void ReadSection(int offset)
    {
        kbt.rsx.rat(offset);
        int format = kbt.rsx.rbb();
        if (format == 1)
        {
            uky(offset);
            return;
        }
        if (format == 2)
        {
            ReadGroupedItems(offset);
            return;
        }
        if (format == 3)
        {
            ReadSubtable(offset);
            return;
        }
        // Any format other than 1, 2 or 3 throws, with the format number added to the message.
        throw new ArgumentException(StringTable.qdu(-1702965085) + format.ToString());
    }

    protected internal virtual void ReadGroupedItems(int offset)
    {
        int coverageOffset = kbt.rsx.rbd();
        int classDefOffset = kbt.rsx.rbd();
        int setCount = kbt.rsx.rbd();
        int[] setOffsets = kbt.rtj(setCount, offset);
        ICollection<int> coverage = new HashSet<int>(kbt.rtl(offset + coverageOffset));
        IndexMap classDef = kbt.rti(offset + classDefOffset);
        blf subTable = new blf(kbt, kbr, coverage, classDef);
        IList<IList<ColumnBuilderBase>> sets = new List<IList<ColumnBuilderBase>>(setCount);
        for (int i = 0; i < setCount; i++)
        {
            // A zero set offset leaves a null entry, which keeps each list index equal to its
            // class value.
            IList<ColumnBuilderBase> rules = null;
            if (setOffsets[i] != 0)
            {
                kbt.rsx.rat(setOffsets[i]);
                int ruleCount = kbt.rsx.rbd();
                int[] ruleOffsets = kbt.rtj(ruleCount, setOffsets[i]);
                rules = new List<ColumnBuilderBase>(ruleCount);
                for (int j = 0; j < ruleCount; j++)
                {
                    kbt.rsx.rat(ruleOffsets[j]);
                    int glyphCount = kbt.rsx.rbd();
                    int recordCount = kbt.rsx.rbd();
                    // Only glyphCount - 1 classes are read; the first input position is not stored
                    // in the rule.
                    int[] inputClasses = kbt.rtk(glyphCount - 1);
                    Extent[] records = kbt.rtm(recordCount);
                    ColumnBuilderBase rule = new blf.blg(subTable, inputClasses, records);
                    rules.Add(rule);
                }
            }
            sets.Add(rules);
        }
        subTable.rnx(sets);
        components.Add(subTable);
    }

    protected internal virtual void ReadSubtable(int offset)
    {
        int glyphCount = kbt.rsx.rbd();
        int recordCount = kbt.rsx.rbd();
        int[] coverageOffsets = kbt.rtj(glyphCount, offset);
        Extent[] records = kbt.rtm(recordCount);
        IList<ICollection<int>> coverages = new List<ICollection<int>>(glyphCount);
        kbt.rtf(coverageOffsets, coverages);
        doq.dor rule = new doq.dor(coverages, records);
        components.Add(new doq(kbt, kbr, rule));
    }
}
