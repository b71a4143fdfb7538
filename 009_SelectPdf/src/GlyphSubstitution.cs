/*
 * Builds a table from glyph ID to its alternate glyph set out of an alternate-substitution
 * subtable, then applies it to a glyph run one position at a time. Load reads the coverage offset,
 * the set count, the set offsets and each set's glyph array, and pairs coverage glyph IDs with
 * sets by position. ApplyCurrent swaps the glyph at the run's index for its first alternate and
 * always moves the index on by one, so a caller walks the run by calling it repeatedly.
 */
using System;
using System.Collections.Generic;

internal sealed class GlyphSubstitution : ContextRule
{
	private IDictionary<int, int[]> substLookups;

	internal GlyphSubstitution(BinaryTableReader engine, int location, int[] substGlyphIds)
		: base(engine, location, substGlyphIds)
	{
		substLookups = new Dictionary<int, int[]>();
		__ne08fe4809ea4cdda84ff0583();
	}

	internal override bool ApplyCurrent(GlyphRun context)
	{
		bool gsubFound = false;
		// At or past the end of the run, nothing changes and false is returned.
		if (context.GetIndex() < context.GetLength())
		{
			Glyph glyph = context.GetGlyphs()[context.GetIndex()];

			int[] substSequence;
			// Glyphs for which this metrics check is true are never substituted but still advance
			// the index.
			if (!jjf().GetMetricsTable().aroa(glyph.GetId(), jjd()))
			{
				// Query dictionary of substitutions
				substLookups.TryGetValue(glyph.GetId(), out substSequence);
				if (substSequence != null && substSequence.Length > 0)
				{
					// Yes, we found a lookup glyph; let's substitute
					context.SubstituteGlyph(jjf(), substSequence[0]);
					gsubFound = true;
				}
			}

			// One glyph to right; for next substitution
			context.SetIndex(context.GetIndex() + 1);
		}
		return gsubFound;
	}

	internal override void Load(int subtablelocation)
	{
		jjf().GetReader().aejf(subtablelocation);
		jjf().GetReader().aejm();

		// We now have an Alternate Substitution Subtable and we need to build a lookup
		// dictionary that we can query when we want to check substitutions

		// Offset to Coverage table (from the beginning of substitution subtable)
		int coverageOffset = jjf().GetReader().aejn();

		// Get the count of alternate sets
		int glyphCount = jjf().GetReader().aejn();

		// Now we know the number of glyphs. For each glyph we need offset of substitute
		int[][] alternateSet = new int[glyphCount][];

		// Get the set of offsets
		int[] alternateSetOffsets = jjf().ReadOffsets(glyphCount, subtablelocation);
		for (int alternateSetOctr = 0; alternateSetOctr < glyphCount; alternateSetOctr++)
		{
			jjf().GetReader().aejf(alternateSetOffsets[alternateSetOctr]);

			int alternateGlyphCount = jjf().GetReader().aejn();
			alternateSet[alternateSetOctr] = jjf().ReadIndexArray(alternateGlyphCount);
		}

		// Lookup glyph ID's for our glyphs that need to have a substitution
		IList<int> glyphIds = jjf().ReadIntList(subtablelocation + coverageOffset);

		// Go build our table
		int mappedCount = Math.Min(glyphCount, glyphIds.Count);
		for (int glyphOctr = 0; glyphOctr < mappedCount; glyphOctr++)
		{
			substLookups.Add(glyphIds[glyphOctr], alternateSet[glyphOctr]);
		}
	}

	/// <summary>
	/// True for any covered glyph, even one whose alternate set is empty.
	/// </summary>
	internal override bool HasSubstitution(int glyphIndex)
	{
		var result = substLookups.ContainsKey(glyphIndex);
		return result;
	}
}
