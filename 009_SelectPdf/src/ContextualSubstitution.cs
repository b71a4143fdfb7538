/*
 * Reads a pair-adjustment subtable in its constructor, in format 1 or format 2, and uses it to
 * match glyph pairs in a run. Format 1 builds a nested dictionary keyed by first glyph ID and then
 * second glyph ID. Format 2 builds one row of values per first-glyph class and keeps a coverage
 * list and two class definitions. ApplyCurrent finds the second glyph with a cursor that seeks
 * forward from the current index. On a match it rewrites both glyphs and moves the index to the
 * second glyph, so the next call can pair it with the glyph after it. Load does nothing; all
 * reading happens in the constructor.
 */
using System;
using System.Collections.Generic;

internal sealed class ContextualSubstitution : ContextRule
{
	private CodeMap firstClassDef;

	private CodeMap secondClassDef;

	private Dictionary<int, Dictionary<int, fij>> pairSets = new Dictionary<int, Dictionary<int, fij>>();

	private IList<int> coverage;

	private IDictionary<int, fij[]> classValues = new Dictionary<int, fij[]>();

	private RuleFormat format;

	/// <summary>
	/// The feature argument is passed on as the subtable location. The first fields are read from
	/// the reader's current position with no seek, so the reader must already sit inside the
	/// subtable.
	/// </summary>
	internal ContextualSubstitution(BinaryTableReader engine, int location, int feature, RuleFormat positionFormat)
		: base(engine, location, null)
	{
		format = positionFormat;
		ReadSubtable(feature);
	}

	internal override bool ApplyCurrent(GlyphRun context)
	{
		if (format == RuleFormat.Format1)
		{
			return ApplyPairFormat1(context);
		}
		return ApplyPairFormat2(context);
	}

	private bool ApplyPairFormat1(GlyphRun context)
	{
		bool result = false;
		// An index outside the range from offset up to length returns false and leaves the index
		// unchanged.
		if (context.GetIndex() >= context.GetLength() || context.GetIndex() < context.GetOffset())
		{
			return false;
		}
		Glyph glyph = context.GetGlyphs()[context.GetIndex()];
		Dictionary<int, fij> pairValues = null;
		pairSets.TryGetValue(glyph.GetId(), out pairValues);
		if (pairValues != null)
		{
			Cursor next = new Cursor();
			next.SetSection(context);
			next.SetIndex(context.GetIndex());
			// The seek can skip glyphs, so the pair is formed with the next glyph it lands on, not
			// always with the adjacent one.
			next.SeekForward(jjf(), jjd());
			if (next.GetCurrent() != null)
			{
				fij pairValue = null;
				pairValues.TryGetValue(next.GetCurrent().GetId(), out pairValue);
				// If the second glyph has no entry for this first glyph, false is returned and the
				// index stays put.
				if (pairValue == null)
				{
					return result;
				}
				Glyph item = next.GetCurrent();
				context.ReplaceGlyph(context.GetIndex(), new Glyph(glyph, 0, 0));
				context.ReplaceGlyph(next.GetIndex(), new Glyph(item, 0, 0));
				// Moving to the second glyph lets it start the next pair on the following call.
				context.SetIndex(next.GetIndex());
				result = true;
			}
		}
		return result;
	}

	private bool ApplyPairFormat2(GlyphRun context)
	{
		if (context.GetIndex() >= context.GetLength() || context.GetIndex() < context.GetOffset())
		{
			return false;
		}
		Glyph glyph = context.GetGlyphs()[context.GetIndex()];
		// Glyphs missing from coverage are rejected before any class lookup.
		if (!coverage.Contains(glyph.GetId()))
		{
			return false;
		}
		// The first glyph's class selects the row of values; a class with no row returns false.
		int coverageIndex = firstClassDef.Lookup(glyph.GetId());
		classValues.TryGetValue(coverageIndex, out fij[] pairValueList);
		if (pairValueList == null)
		{
			return false;
		}
		Cursor next = new Cursor();
		next.SetSection(context);
		next.SetIndex(context.GetIndex());
		next.SeekForward(jjf(), jjd());
		if (next.GetCurrent() == null)
		{
			return false;
		}
		Glyph glyph2 = next.GetCurrent();
		int coverageIndex2 = secondClassDef.Lookup(glyph2.GetId());
		// The second glyph's class indexes that row; with class2Count of 3, class 3 is rejected.
		if (coverageIndex2 >= pairValueList.Length)
		{
			return false;
		}
		fij HorizontalAdvanceFactor = pairValueList[coverageIndex2];

		context.ReplaceGlyph(context.GetIndex(), new Glyph(glyph, 0, 0));
		context.ReplaceGlyph(next.GetIndex(), new Glyph(glyph2, 0, 0));
		context.SetIndex(next.GetIndex());
		return true;
	}

	internal override void Load(int location)
	{
	}

	private void ReadSubtable(int location)
	{
		// Formats other than 1 and 2 read nothing and leave every table empty.
		RuleFormat tkv = format;
		if (tkv != RuleFormat.Format1)
		{
			if (tkv != RuleFormat.Format2)
			{
				return;
			}
		}
		else
		{
			ReadFormat1(location);
			return;
		}
		ReadFormat2(location);
	}

	private void ReadFormat1(int location)
	{
		// Coverage, like the other offsets, is relative to the subtable start, so the location is
		// added.
		int coverageOffset = jjf().GetReader().aejn() + location;
		int valueFormat = jjf().GetReader().aejn();
		int valueFormat2 = jjf().GetReader().aejn();
		int pairSetCount = jjf().GetReader().aejn();
		int[] array = jjf().ReadOffsets(pairSetCount, location);
		IList<int> item4 = jjf().ReadIntList(coverageOffset);
		// The loop is bounded by the smallest of the three counts, so extra offsets or coverage
		// IDs are ignored.
		int mappedCount = Math.Min(Math.Min(pairSetCount, item4.Count), array.Length);
		for (int num = 0; num < mappedCount; num++)
		{
			Dictionary<int, fij> pairValues = new Dictionary<int, fij>();
			pairSets.Add(item4[num], pairValues);
			jjf().GetReader().aejf(array[num]);
			int pairValueCount = jjf().GetReader().aejn();
			for (int item = 0; item < pairValueCount; item++)
			{
				// Each record holds the second glyph ID followed by two value records, read with
				// the first and second value formats.
				int key = jjf().GetReader().aejn();
				fij pair = new fij();
				pair.aror = jjd(jjf(), valueFormat);
				pair.aros = jjd(jjf(), valueFormat2);
				pairValues.Add(key, pair);
			}
		}
	}

	private void ReadFormat2(int a)
	{
		int class2Count = 0;
		int coverageOffset = jjf().GetReader().aejn() + a;
		int valueFormat = jjf().GetReader().aejn();
		int valueFormat2 = jjf().GetReader().aejn();
		int classDefOffset = jjf().GetReader().aejn() + a;
		int classDefOffset2 = jjf().GetReader().aejn() + a;
		int class1Count = jjf().GetReader().aejn();
		class2Count = jjf().GetReader().aejn();
		// Values are read row by row; class1Count 2 and class2Count 3 read 6 pairs into rows 0 and
		// 1.
		for (int num = 0; num < class1Count; num++)
		{
			fij[] valueList = new fij[class2Count];
			classValues.Add(num, valueList);
			for (int item = 0; item < class2Count; item++)
			{
				fij pair = new fij();
				pair.aror = jjd(jjf(), valueFormat);
				pair.aros = jjd(jjf(), valueFormat2);
				valueList[item] = pair;
			}
		}
		coverage = new List<int>(jjf().ReadIntList(coverageOffset));
		firstClassDef = jjd(jjf().GetReader(), classDefOffset);
		secondClassDef = jjd(jjf().GetReader(), classDefOffset2);
	}
}
