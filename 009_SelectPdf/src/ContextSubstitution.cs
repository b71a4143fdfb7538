/*
 * Positions a mark glyph on the base glyph before it, using anchors read from font subtables.
 * ReadSubtable runs once for each subtable that ReadSubtables visits. It builds a rule that maps
 * mark glyph ids to a mark class and anchor, and base glyph ids to one anchor per class.
 * TryMatchRule then uses these rules on the glyph at the run's index and always moves the index on
 * by one.
 */
using System.Collections.Generic;

internal sealed class ContextSubstitution : ContextRule
{
	/// <summary>
	/// Built by the field initializer, so the list exists before the constructor body calls
	/// ReadSubtables.
	/// </summary>
	private readonly IList<Cell2> rules = new List<Cell2>();

	internal ContextSubstitution(BinaryTableReader icu, int text, int[] codes)
		: base(icu, text, codes)
	{
		ReadSubtables();
	}

	/// <summary>
	/// Returns true only when the current glyph was moved. The method returns early without
	/// advancing only when the index is already at or past the run length.
	/// </summary>
	internal override bool TryMatchRule(GlyphRun st)
	{
		Cursor cursor;
		bool result = false;
		if (st.GetIndex() >= st.GetLength())
		{
			return false;
		}
		if (GetTableReader().GetMetricsTable().IsSkipped(st.GetGlyphs()[st.GetIndex()].GetId(), GetLookupFlag()))
		{
			st.SetIndex(st.GetIndex() + 1);
			return false;
		}
		cursor = null;
		foreach (Cell2 rule in rules)
		{
			AnchorInfo value;
			rule.definitions.TryGetValue(st.GetGlyphs()[st.GetIndex()].GetId(), out value);
			if (value == null)
			{
				continue;
			}
			// The backward search runs once, for the first rule that knows the mark. Later rules
			// reuse the base it found and are skipped if they have no entry for that base.
			if (cursor == null)
			{
				cursor = new Cursor();
				cursor.SetIndex(st.GetIndex());
				cursor.SetSection(st);
				bool blocked;
				do
				{
					// Each step moves back past glyphs the lookup flag skips. If any glyph from
					// the new position up to, but not including, the previous one has glyph class
					// 1, the search gives up and no base is used.
					int previous = cursor.GetIndex();
					blocked = false;
					cursor.SeekBackward(GetTableReader(), GetLookupFlag());
					if (cursor.GetIndex() != -1)
					{
						for (int i = cursor.GetIndex(); i < previous; i++)
						{
							int glyphClass;
							GetTableReader().GetMetricsTable().GetGlyphDefinitions().GetGlyphClasses().TryGetValue(st.GetGlyphs()[i].GetId(), out glyphClass);
							if (glyphClass == 1)
							{
								blocked = true;
								break;
							}
						}
					}
					if (blocked)
					{
						cursor.SetCurrent(null);
						break;
					}
				}
				while (cursor.GetCurrent() != null && !rule.arrays.ContainsKey(cursor.GetCurrent().GetId()));
				if (cursor.GetCurrent() == null)
				{
					// With no base found, no rule is tried further and the glyph stays unmoved.
					break;
				}
			}
			Offset[] value2;
			rule.arrays.TryGetValue(cursor.GetCurrent().GetId(), out value2);
			if (value2 == null)
			{
				continue;
			}
			// The offset is the base anchor minus the mark anchor. Example: a base anchor at (500,
			// 700) and a mark anchor at (250, 0) give (250, 700).
			int classIndex = value.markClass;
			Offset baseAnchor = value2[classIndex];
			Offset markAnchor = value.anchor;
			st.ReplaceGlyph(st.GetIndex(), new Glyph(st.GetGlyphs()[st.GetIndex()], -markAnchor.x + baseAnchor.x, -markAnchor.y + baseAnchor.y));
			result = true;
			break;
		}
		st.SetIndex(st.GetIndex() + 1);
		return result;
	}

	/// <summary>
	/// Offsets in the subtable are relative to its start cp, so each one has cp added. The first
	/// ushort is read and ignored.
	/// </summary>
	internal override void ReadSubtable(int cp)
	{
		GetTableReader().GetReader().Seek(cp);
		GetTableReader().GetReader().ReadUShort();
		int markCoverage = GetTableReader().GetReader().ReadUShort() + cp;
		int baseCoverage = GetTableReader().GetReader().ReadUShort() + cp;
		int classCount = GetTableReader().GetReader().ReadUShort();
		int markArray = GetTableReader().GetReader().ReadUShort() + cp;
		int baseArray = GetTableReader().GetReader().ReadUShort() + cp;
		IList<int> marks = GetTableReader().ReadIntList(markCoverage);
		IList<int> bases = GetTableReader().ReadIntList(baseCoverage);
		IList<AnchorInfo> markRecords = ReadMarkArray(GetTableReader(), markArray);
		Cell2 rule = new Cell2();
		// Coverage order pairs the i-th covered glyph with the i-th record, so there must be at
		// least as many records as covered glyphs.
		for (int i = 0; i < marks.Count; i++)
		{
			rule.definitions.Add(marks[i], markRecords[i]);
		}
		IList<Offset[]> baseRecords = ReadBaseArray(GetTableReader(), classCount, baseArray);
		for (int j = 0; j < bases.Count; j++)
		{
			rule.arrays.Add(bases[j], baseRecords[j]);
		}
		rules.Add(rule);
	}
}
