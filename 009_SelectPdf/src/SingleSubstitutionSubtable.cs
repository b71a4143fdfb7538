	/// <summary>
	/// Reports itself as a single-substitution rule with type code KeyTable.HashKey059, and matches
	/// only glyphs whose kind is StateKind.Isolated.
	/// </summary>
	internal sealed class SingleSubstitutionSubtable : SubstitutionRule
	{
		public override SubstitutionRule.SubstitutionKind GetSubtableFormat()
		{
			return SubstitutionRule.SubstitutionKind.SingleSubstitution;
		}

		public override uint LookupTypeCode()
		{
			return KeyTable.HashKey059;
		}

		public override bool MatchesIsolatedGlyph(CodedValue glyph)
		{
			return glyph.GetKind() == StateKind.Isolated;
		}
	}
