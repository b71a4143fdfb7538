/*
 * Applies attachment positioning read from binary font tables. ReadGroup builds one group per
 * subtable, mapping mark glyph ids to anchor records and base glyph ids to anchor arrays indexed
 * by mark class. ApplyRule looks up the run's current glyph, steps a cursor past fellow marks to a
 * base and replaces the glyph with a positioned copy.
 */
using System.Collections.Generic;

internal sealed class SegmentRewriter : ContextRule
{

	private readonly IList<Cell2> groups;

	internal SegmentRewriter(BinaryTableReader reader, int offset, int[] subtables)
		: base(reader, offset, subtables)
	{
		groups = new List<Cell2>();
		__ne08fe4809ea4cdda84ff0583();
	}

	internal override bool ApplyRule(GlyphRun run)
	{
		bool result = false;
		if (run.GetIndex() >= run.GetLength())
		{
			result = false;
		}
		else
		{
			// When the metrics table's aroa check holds for the current glyph id and jjd(), the
			// glyph is passed over: the index advances and nothing is applied.
			if (jjf().GetMetricsTable().aroa(run.GetGlyphs()[run.GetIndex()].GetId(), jjd()))
			{
				run.SetIndex(run.GetIndex() + 1);
				return false;
			}
			Cursor cursor = null;
			foreach (Cell2 item in groups)
			{
				IList<Offset[]> anchors;
				AnchorInfo mark;
				item.definitions.TryGetValue(run.GetGlyphs()[run.GetIndex()].GetId(), out mark);
				if (mark == null)
				{
					continue;
				}
				// The cursor is built once, from the first group that lists the glyph, and reused
				// for later groups.
				if (cursor == null)
				{
					cursor = new Cursor();
					cursor.SetIndex(run.GetIndex());
					cursor.SetSection(run);
					do
					{
						cursor.__n7127e7b5833c6498b29febd2(jjf(), jjd());
					}
					while (cursor.GetCurrent() != null && item.definitions.ContainsKey(cursor.GetCurrent().GetId()));
					if (cursor.GetCurrent() == null)
					{
						break;
					}
				}
				item.arrayLists.TryGetValue(cursor.GetCurrent().GetId(), out anchors);
				if (anchors == null)
				{
					continue;
				}
				int markClass = mark.agis;
				for (int j = 0; j < anchors.Count; j++)
				{
					if (anchors[j][markClass] == null)
					{
						continue;
					}
					Offset baseAnchor = anchors[j][markClass];
					Offset markAnchor = mark.agit;
					// The offset is the mark anchor minus the base anchor on each axis; a mark at
					// (100, 500) against a base at (300, 700) gives (-200, -200).
					Glyph positioned = new Glyph(run.GetGlyphs()[run.GetIndex()], markAnchor.agjd - baseAnchor.agjd, markAnchor.agje - baseAnchor.agje);
					run.ReplaceGlyph(run.GetIndex(), positioned);
					result = true;
					break;
				}
				// Only the first group with a base record for the cursor's glyph is tried, whether
				// or not an anchor was found.
				break;
			}
			run.SetIndex(run.GetIndex() + 1);
		}
		return result;
	}

	internal override void ReadGroup(int offset)
	{
		jjf().GetReader().aejf(offset);
		jjf().GetReader().aejn();
		// The coverage and array offsets are relative to the subtable start, so offset is added to
		// them.
		int markCoverage = jjf().GetReader().aejn() + offset;
		int baseCoverage = jjf().GetReader().aejn() + offset;
		int classCount = jjf().GetReader().aejn();
		int markArray = jjf().GetReader().aejn() + offset;
		int baseArray = jjf().GetReader().aejn() + offset;
		IList<int> marks = jjf().ReadIntList(markCoverage);
		IList<int> bases = jjf().ReadIntList(baseCoverage);
		IList<AnchorInfo> markRecords = jjf(jjf(), markArray);
		Cell2 item = new Cell2();
		for (int i = 0; i < marks.Count; i++)
		{
			// Coverage order pairs with record order, and a glyph id listed twice makes
			// Dictionary.Add throw.
			item.definitions.Add(marks[i], markRecords[i]);
		}
		IList<IList<Offset[]>> baseRecords = jje(jjf(), classCount, baseArray);
		for (int j = 0; j < bases.Count; j++)
		{
			item.arrayLists.Add(bases[j], baseRecords[j]);
		}
		groups.Add(item);
	}
}
