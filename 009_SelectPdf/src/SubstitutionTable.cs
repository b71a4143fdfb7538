/*
 * Holds single glyph substitutions as a map from glyph id to replacement id, filled while the rule
 * is built. ApplyLookup works on a GlyphRun one glyph at a time. It replaces the glyph at the
 * run's index when that glyph has a nonzero replacement and the metrics table does not report
 * MatchesVariation for it, then steps past it.
 */
using System;
using System.Collections.Generic;

internal sealed class SubstitutionTable : ContextRule
{
    private Dictionary<int, int> tempMultipleSubstitutions_f6;

    internal SubstitutionTable(BinaryTableReader fontProgram, int offset, int[] glyphs) : base(fontProgram, offset, glyphs)
    {
        // Created before ReadoutSubstitutions, because ReadSubstitutions adds to this map and
        // would fail on null.
        this.tempMultipleSubstitutions_f6 = new Dictionary<int, int>();
        this.ReadoutSubstitutions();
    }

    internal override bool ApplyLookup(GlyphRun input)
    {
        bool affected = false;
        if (input.GetIndex() >= input.GetLength())
        {
            affected = false;
        }
        else
        {
            Glyph cm = input.GetGlyphs()[input.GetIndex()];
            if (!this.GetFontProgram().GetMetricsTable().MatchesVariation(cm.GetId(), this.GetOffset()))
            {
                // A missing key leaves substitute at 0, so a stored replacement of 0 is treated
                // the same as no entry.
                this.tempMultipleSubstitutions_f6.TryGetValue(cm.GetId(), out int substitute);
                if (substitute != 0)
                {
                    input.SubstituteGlyph(this.GetFontProgram(), substitute);
                    affected = true;
                }
            }

            // The index advances whether or not a substitution happened; at or past the end
            // nothing moves and false is returned.
            input.SetIndex(input.GetIndex() + 1);
        }

        return affected;
    }

    internal override void ReadSubstitutions(int subFormat)
    {
        this.GetFontProgram().GetReader().SeekTo(subFormat);
        int coverageFormat = this.GetFontProgram().GetReader().ReadInt16();
        if (coverageFormat == 1)
        {
            int coverage = this.GetFontProgram().GetReader().ReadUInt16();
            int glyphAmount = this.GetFontProgram().GetReader().ReadInt16();
            foreach (int tmpGlyph in this.GetFontProgram().ReadIntList(subFormat + coverage))
            {
                // The same delta applies to every covered glyph: with a delta of 5, glyph 10 maps
                // to 15.
                int tmpSubst = tmpGlyph + glyphAmount;
                this.tempMultipleSubstitutions_f6.Add(tmpGlyph, tmpSubst);
            }
        }
        else if (coverageFormat == 2)
        {
            int coverage = this.GetFontProgram().GetReader().ReadUInt16();
            int substituteCount = this.GetFontProgram().GetReader().ReadUInt16();
            int[] substitutionOffsets = new int[substituteCount];
            for (int tmpIndex = 0; tmpIndex < substituteCount; tmpIndex++)
            {
                substitutionOffsets[tmpIndex] = this.GetFontProgram().GetReader().ReadUInt16();
            }

            IList<int> coverageglyphs = this.GetFontProgram().ReadIntList(subFormat + coverage);
            for (int tmpIndex = 0; tmpIndex < substituteCount; tmpIndex++)
            {
                // Replacements pair with coverage glyphs by position. A duplicate coverage glyph
                // makes Add throw, and a coverage list shorter than the count makes the indexing
                // throw.
                this.tempMultipleSubstitutions_f6.Add(coverageglyphs[tmpIndex], substitutionOffsets[tmpIndex]);
            }
        }
        else
        {
            throw new Exception("Coverage format error!");
        }
    }

    internal override bool HasSubstitution(int gid)
    {
        // Reports only whether the id is in the map, without the variation check that ApplyLookup
        // makes.
        return this.tempMultipleSubstitutions_f6.ContainsKey(gid);
    }
}
