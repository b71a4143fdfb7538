/*
 * Defines a multiple-substitution rule with a fixed format key that never matches any input.
 */
using System;

internal sealed class MultipleSubstitutionLookup : SubstitutionRule
{
	#region Properties
	public override UInt32 GetFormat()
	{
		return KeyTable.HashKey068;
	}
	public override SubstitutionRule.SubstitutionKind GetKind()
	{
		return SubstitutionRule.SubstitutionKind.MultipleSubstitution;
	}
	#endregion

	#region Methods
	/// <summary>
	/// Always false, so every value checked is rejected.
	/// </summary>
	public override bool Matches(CodedValue fontProgram)
	{
		return false;
	}
	#endregion
}
