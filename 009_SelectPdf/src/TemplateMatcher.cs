/*
 * Reads cells from a binary font table and uses them to move a glyph by the gap between two anchor
 * offsets. Each cell maps ids of the current glyph to anchor definitions, and ids of a later
 * glyph, found by a cursor, to offset arrays. Every TryMatchAt call that starts inside the run
 * advances its index by one.
 */
using System.Collections.Generic;

internal sealed class TemplateMatcher : ContextRule
{
    private readonly IList<Cell2> cells;

    internal TemplateMatcher(BinaryTableReader reader, int offset, int[] flags) : base(reader, offset, flags)
    {
        cells = new List<Cell2>();

        __ne08fe4809ea4cdda84ff0583();
    }

    internal override void LoadCell(int offset)
    {
        jjf().GetReader().aejf(offset);
        jjf().GetReader().aejn();
        // The first header value is read and dropped; the offsets that follow are relative to the
        // cell's start.
        int definitionKeysOffset = jjf().GetReader().aejn() + offset;
        int arrayKeysOffset = jjf().GetReader().aejn() + offset;
        int arrayWidth = jjf().GetReader().aejn();
        int definitionsOffset = jjf().GetReader().aejn() + offset;
        int arraysOffset = jjf().GetReader().aejn() + offset;
        IList<int> definitionKeys = jjf().ReadIntList(definitionKeysOffset);
        IList<int> arrayKeys = jjf().ReadIntList(arrayKeysOffset);
        IList<AnchorInfo> definitions = jjf(jjf(), definitionsOffset);
        Cell2 cell = new Cell2();

        // Keys and decoded entries are paired by position, so each decoded list must be at least
        // as long as its key list or indexing throws.
        for (int i = 0; i < definitionKeys.Count; i++)
        {
            cell.definitions.Add(definitionKeys[i], definitions[i]);
        }

        IList<Offset[]> arrays = jjd(jjf(), arrayWidth, arraysOffset);

        for (int j = 0; j < arrayKeys.Count; j++)
        {
            cell.arrays.Add(arrayKeys[j], arrays[j]);
        }

        cells.Add(cell);
    }

    internal override bool TryMatchAt(GlyphRun run)
    {
        int index = default;
        bool matched = false;

        if (run.GetIndex() < run.GetLength())
        {
            // When this check on the glyph id is true, the glyph is stepped over and the call
            // reports no match.
            if (jjf().GetMetricsTable().aroa(run.GetGlyphs()[run.GetIndex()].GetId(), jjd()))
            {
                index = run.GetIndex();
                run.SetIndex(index + 1);

                matched = false;
            }
            else
            {
                Cursor cursor = null;

                // One cursor serves every cell: it is built for the first cell holding a
                // definition for the glyph, and its skipping uses that cell's keys.
                foreach (Cell2 cell in cells)
                {
                    AnchorInfo definition;
                    cell.definitions.TryGetValue(run.GetGlyphs()[run.GetIndex()].GetId(), out definition);

                    if (definition != null)
                    {
                        if (cursor == null)
                        {
                            cursor = new Cursor();
                            cursor.SetIndex(run.GetIndex());
                            cursor.SetSection(run);

                            do
                            {
                                cursor.__n7127e7b5833c6498b29febd2(jjf(), jjd());
                            } while (cursor.GetCurrent() != null && cell.definitions.ContainsKey(cursor.GetCurrent().GetId()));

                            if (cursor.GetCurrent() == null)
                            {
                                break;
                            }
                        }

                        Offset[] entries;
                        cell.arrays.TryGetValue(cursor.GetCurrent().GetId(), out entries);

                        if (entries != null)
                        {
                            int classIndex = definition.agis;
                            Offset target = entries[classIndex];
                            Offset source = definition.agit;

                            // Offsets become target minus source per axis: source (10, 5) and
                            // target (40, 20) give (30, 15). The copy keeps id, chars, code point
                            // and score, but isMarked is not copied.
                            run.ReplaceGlyph(run.GetIndex(), new Glyph(run.GetGlyphs()[run.GetIndex()], -source.agjd + target.agjd, -source.agje + target.agje));

                            matched = true;

                            break;
                        }
                    }
                }

                index = run.GetIndex();
                run.SetIndex(index + 1);
            }
        }

        return matched;
    }
}
