/*
 * Finds the substitution candidates for a glyph id, using one of three kinds of font data chosen
 * by the BlockFormat given at construction. Format1 looks the id up in a dictionary of lists.
 * Format2 checks a set of ids and then turns the id into an index in the groups list through the
 * secondary code map. Format3 checks the first child set of one table and returns that table. Each
 * constructor fills only the fields for its own format, so the format must match the constructor
 * that was used.
 */
using System;
using System.Collections.Generic;

internal sealed class CandidateProvider : SequenceMatcher
{
    private IDictionary<int, IList<SchemaBase>> fontMap_F1;

    private BlockFormat fontsFormat;

    private ICollection<int> fontMap_F2;

    private IList<IList<SchemaBase>> fontMap_F2_widths;

    private CodeMap widths_F1;

    private CodeMap widths_F2;

    private CodeMap widths_F3;

    private SchemaBase touniTable_F3;

    internal CandidateProvider(BinaryTableReader fontProgram, int offset, IDictionary<int, IList<SchemaBase>> fontMap, BlockFormat fontsFormat) : base(fontProgram, offset)
    {
        this.fontMap_F1 = fontMap;
        this.fontsFormat = fontsFormat;
    }

    /// <summary>
    /// The groups list is left unset here, so SetGroups must supply it before Match runs in
    /// Format2, because Match indexes into it.
    /// </summary>
    internal CandidateProvider(BinaryTableReader fontProgram, int offset, ICollection<int> fontMap, CodeMap w1, CodeMap lw_F2, CodeMap w2, BlockFormat fontsFormat) : base(fontProgram, offset)
    {
        this.fontMap_F2 = fontMap;
        this.widths_F1 = w1;
        this.widths_F2 = lw_F2;
        this.widths_F3 = w2;
        this.fontsFormat = fontsFormat;
    }

    internal CandidateProvider(BinaryTableReader fontProgram, int offset, SequenceMatcher2 fontMap_F3, BlockFormat fontsFormat) : base(fontProgram, offset)
    {
        this.touniTable_F3 = fontMap_F3;
        this.fontsFormat = fontsFormat;
    }

    internal IList<IList<SchemaBase>> GetGroups()
    {
        return this.fontMap_F2_widths;
    }

    internal void SetGroups(IList<IList<SchemaBase>> value)
    {
        this.fontMap_F2_widths = value;
    }

    internal CodeMap GetSecondary()
    {
        return this.widths_F2;
    }

    internal void SetSecondary(CodeMap value)
    {
        this.widths_F2 = value;
    }

    internal CodeMap GetTertiary()
    {
        return this.widths_F3;
    }

    internal void SetTertiary(CodeMap value)
    {
        this.widths_F3 = value;
    }

    internal CodeMap GetPrimary()
    {
        return this.widths_F1;
    }

    internal void SetPrimary(CodeMap value)
    {
        this.widths_F1 = value;
    }

    /// <summary>
    /// Every miss returns a new empty list rather than a shared one.
    /// </summary>
    internal override IList<SchemaBase> Match(int cid)
    {
        switch (this.fontsFormat)
        {
            case BlockFormat.Format1:
                // A cid is served only when it is present and the metrics table from Owner() does
                // not report MatchesVariation for it at Slot(); otherwise it is treated as a miss.
                if (this.fontMap_F1.ContainsKey(cid) && !this.Owner().GetMetricsTable().MatchesVariation(cid, this.Slot()))
                {
                    IList<SchemaBase> tounicodes;
                    this.fontMap_F1.TryGetValue(cid, out tounicodes);
                    return tounicodes;
                }

                return new List<SchemaBase>();
            case BlockFormat.Format2:
                if (this.fontMap_F2.Contains(cid) && !this.Owner().GetMetricsTable().MatchesVariation(cid, this.Slot()))
                {
                    // The secondary map turns the cid into a position in the groups list: a Lookup
                    // result of 2 returns the third group.
                    int widthindex = this.widths_F2.Lookup(cid);
                    return this.fontMap_F2_widths[widthindex];
                }

                return new List<SchemaBase>();
            case BlockFormat.Format3:
                // Only the first child set is checked, and a hit returns the Format3 table itself
                // wrapped in a one-item list.
                if (((SequenceMatcher2)this.touniTable_F3).ChildSets()[0].Contains(cid) && !this.Owner().GetMetricsTable().MatchesVariation(cid, this.Slot()))
                {
                    return new List<SchemaBase>() { this.touniTable_F3 };
                }

                return new List<SchemaBase>();
        }

        return new List<SchemaBase>();
    }
}
