/*
 * Runs a chained context rule over a glyph run. The glyph at the run's index is either stepped
 * over or offered to the format 1 and format 2 sub-rules read from the font table. The run index
 * moves forward by one whenever nothing matches.
 */
#pragma warning disable 1591

using System.Collections.Generic;

internal sealed class ChainedRule : ContextRule
{
    private IList<ContextRule> subRules = new List<ContextRule>();

    internal ChainedRule(BinaryTableReader reader, int offset, int[] lookups) : base(reader, offset, lookups)
    {
        this.__ne08fe4809ea4cdda84ff0583();
    }

    internal override bool TryMatch(GlyphRun run)
    {
        if (run.GetIndex() >= run.GetLength())
        {
            return false;
        }

        // When aroa accepts the glyph id for jjd(), the glyph is stepped over and no sub-rule is
        // tried.
        if (this.jjf().GetMetricsTable().aroa(run.GetGlyphs()[run.GetIndex()].GetId(), this.jjd()))
        {
            run.SetIndex(run.GetIndex() + 1);
            return false;
        }

        foreach (ContextRule rule in this.subRules)
        {
            // The first sub-rule that matches ends the search and leaves the index wherever that
            // rule put it.
            if (rule.TryMatch(run))
            {
                return true;
            }
        }

        run.SetIndex(run.GetIndex() + 1);
        return false;
    }

    internal override void AddFormatRule(int offset)
    {
        this.jjf().GetReader().aejf((long)offset);
        int format = this.jjf().GetReader().aejm();
        // A format other than 1 or 2 adds no sub-rule and is otherwise ignored.
        if (format == 1)
        {
            this.subRules.Add(new ContextualSubstitution(this.jjf(), this.jjd(), offset, RuleFormat.Format1));
            return;
        }

        if (format == 2)
        {
            this.subRules.Add(new ContextualSubstitution(this.jjf(), this.jjd(), offset, RuleFormat.Format2));
        }
    }
}
