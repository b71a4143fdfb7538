/// <summary>
/// Reads ligature sets from a binary font table and replaces matching glyph sequences in a GlyphRun
/// with one ligature glyph. ReadSequences fills a map from a first-component glyph id to its
/// candidate sequences, each stored as the ligature glyph followed by the remaining component ids.
/// TryMatch tests the run's current glyph against those candidates.
/// </summary>
internal sealed class LigatureSubstitution : ContextRule {
    private System.Collections.Generic.IDictionary<int, System.Collections.Generic.IList<int[]>> ligatures;

    internal LigatureSubstitution(BinaryTableReader reader, int flags, int[] offsets) 
                :base(reader, flags, offsets) {
        ligatures = new System.Collections.Generic.Dictionary<int, System.Collections.Generic.IList<int[]>>();

        __ne08fe4809ea4cdda84ff0583();
    }

    internal override bool TryMatch(GlyphRun run) {
        bool result = false;

        // At or past the end, nothing is tested and the index is not advanced.
        if (run.GetIndex() >= run.GetLength())
        {
            result = false;
        }
        else
        {
            var glyph = run.GetGlyphs()[run.GetIndex()];
            var matched = false;

            if (ligatures.ContainsKey(glyph.GetId()))
            {
                // A glyph for which the metrics table's MatchesVariation returns true under jjd()
                // is not used as a ligature start.
                if (!jjf().GetMetricsTable().MatchesVariation(glyph.GetId(), jjd()))
                {
                    Cursor cursor = new Cursor();

                    cursor.SetSection(run);

                    System.Collections.Generic.IList<int[]> candidates;

                    ligatures.TryGetValue(glyph.GetId(), out candidates);

                    // Candidates are tried in table order and the first full match wins. A
                    // one-element sequence matches with no components to check.
                    foreach (var ligature in candidates)
                    {
                        matched = true;

                        cursor.SetIndex(run.GetIndex());
                        for (int component = 1; component < ligature.Length; component = checked(component + 1))
                        {
                            // Each later component is compared with the glyph the cursor moves to.
                            // A missing glyph or a different id rejects this candidate.
                            cursor.SeekForward(jjf(), jjd());

                            if (cursor.GetCurrent() == null || cursor.GetCurrent().GetId() != ligature[component])
                            {
                                matched = false;

                                break;
                            }
                        }

                        if (matched)
                        {
                            // Example: for first glyph a and stored sequence {L, b, c}, the next
                            // glyphs must be b then c, and ComposeGlyphs gets count 2 and ligature
                            // glyph L.
                            run.ComposeGlyphs(jjf(), jjd(), checked(ligature.Length - 1), ligature[0]);

                            break;
                        }
                    }
                }
            }

            if (matched)
            {
                result = true;
            }

            // The index moves on by one whether or not a ligature was composed.
            var index = checked(run.GetIndex());

            run.SetIndex(checked(index + 1));
        }

        return result;
    }

    internal override void ReadSequences(int offset) {
        jjf().GetReader().SeekTo(checked((long)offset));
        jjf().GetReader().ReadInt16();

        // Coverage and set offsets are relative to this subtable's start, and ligature offsets to
        // their set's start.
        int coverageOffset = checked(jjf().GetReader().ReadUInt16() + offset);
        int setCount = checked(jjf().GetReader().ReadUInt16());
        int[] setOffsets = new int[checked(setCount)];

        for (int i = 0; i < checked(setCount); i = checked(i + 1))
        {
            setOffsets[i] = checked(jjf().GetReader().ReadUInt16() + offset);
        }

        // Coverage entry k is paired with ligature set k, so the coverage order must match the set
        // order.
        var coverage = jjf().ReadIntList(coverageOffset);

        for (int set = 0; set < checked(setCount); set = checked(set + 1))
        {
            jjf().GetReader().SeekTo(checked((long)setOffsets[set]));

            int ligatureCount = checked(jjf().GetReader().ReadUInt16());
            int[] ligatureOffsets = new int[checked(ligatureCount)];

            for (int i = 0; i < checked(ligatureCount); i = checked(i + 1))
            {
                ligatureOffsets[i] = checked(jjf().GetReader().ReadUInt16() + setOffsets[set]);
            }

            var sequences = new System.Collections.Generic.List<int[]>(ligatureCount);

            for (int lig = 0; lig < checked(ligatureCount); lig = checked(lig + 1))
            {
                jjf().GetReader().SeekTo(checked((long)ligatureOffsets[lig]));

                // The component count includes the first glyph, which is the coverage key and is
                // not repeated, so only count - 1 ids follow. Example: a count of 3 gives
                // {ligature, second, third}.
                int ligatureGlyph = checked(jjf().GetReader().ReadUInt16());
                int componentCount = checked(jjf().GetReader().ReadUInt16());
                int[] sequence = new int[checked(componentCount)];

                sequence[0] = ligatureGlyph;

                for (int component = 1; component < checked(componentCount); component = checked(component + 1))
                {
                    sequence[component] = checked(jjf().GetReader().ReadUInt16());
                }

                sequences.Add(sequence);
            }

            // A glyph id that repeats in the coverage keeps only the last set read.
            if (ligatures.ContainsKey(coverage[set]))
            {
                ligatures[coverage[set]] = sequences;
            }
            else
            {
                ligatures.Add(coverage[set], sequences);
            }
        }
    }
}
