/*
 * Maps glyph IDs to replacement glyph sequences and applies the mapping to a glyph run, one
 * position at a time. The constructor creates the dictionary before calling
 * __ne08fe4809ea4cdda84ff0583. ReadCoverage fills the dictionary from a format-1 subtable read
 * through jjf().GetReader(). TryAdvance looks up the glyph at the run's index and swaps in its
 * sequence.
 */
using System;
using System.Collections.Generic;

internal sealed class LookupContext : ContextRule
{
    private IDictionary<int, int[]> substitutions;

    internal LookupContext(BinaryTableReader table, int offset, int[] values)
        : base(table, offset, values)
    {
        this.substitutions = new Dictionary<int, int[]>();
        __ne08fe4809ea4cdda84ff0583();
    }

    /// <summary>
    /// Returns true only when the aroa check on the glyph's ID returned false and the glyph had a
    /// non-empty sequence. Whenever the index was inside the run it advances by one. At or past the
    /// end of the run, the method returns false without moving the index.
    /// </summary>
    internal override bool TryAdvance(GlyphRun run)
    {
        bool applied = false;
        if (run.GetIndex() < run.GetLength())
        {
            Glyph glyph = run.GetGlyphs()[run.GetIndex()];
            int[] sequence;
            if (!jjf().GetMetricsTable().aroa(glyph.GetId(), jjd()))
            {
                substitutions.TryGetValue(glyph.GetId(), out sequence);
                if (sequence != null && sequence.Length != 0)
                {
                    run.ReplaceWithSequence(jjf(), sequence);
                    applied = true;
                }
            }

            run.SetIndex(run.GetIndex() + 1);
        }
        else
        {
            applied = false;
        }

        return applied;
    }

    /// <summary>
    /// Moves the reader to offset and reads the format, then the coverage offset and the sequence
    /// count. Sequence offsets are read relative to offset, and the coverage list at offset plus
    /// the coverage offset. The n-th covered glyph maps to the n-th sequence, whose length is read
    /// first and passed to ReadIndexArray.
    /// </summary>
    internal override void ReadCoverage(int offset)
    {
        int index,
            sequenceCount;
        jjf().GetReader().aejf(offset);
        int format = jjf().GetReader().aejm();
        if (format == 1)
        {
            int coverageOffset = jjf().GetReader().aejn();
            sequenceCount = jjf().GetReader().aejn();
            int[] sequenceOffsets = jjf().ReadOffsets(sequenceCount, offset);
            IList<int> coverage = jjf().ReadIntList(offset + coverageOffset);
            for (index = 0; index < sequenceCount; index++)
            {
                jjf().GetReader().aejf(sequenceOffsets[index]);
                int glyphCount = jjf().GetReader().aejn();
                // A glyph ID repeated in the coverage list makes Add throw ArgumentException.
                substitutions.Add(coverage[index], jjf().ReadIndexArray(glyphCount));
            }

            return;
        }

        // Any format other than 1 throws, with the format number appended to the message.
        throw new Exception(StringResolver.Decode(-75596905) + format.ToString());
    }

    internal override bool HasEntry(int glyphId)
    {
        return substitutions.ContainsKey(glyphId);
    }
}
