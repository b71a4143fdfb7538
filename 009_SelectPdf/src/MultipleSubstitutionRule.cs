/// <summary>
/// Substitution rule that reports a fixed identifier and the multiple-substitution kind. Its
/// Matches returns false for every value, so it never applies to any input.
/// </summary>
internal sealed class MultipleSubstitutionRule : SubstitutionRule
{
    [System.Runtime.CompilerServices.SpecialName]
    public override uint RuleId()
    {
        return KeyTable.HashKey100;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override SubstitutionRule.SubstitutionKind Kind()
    {
        return SubstitutionRule.SubstitutionKind.MultipleSubstitution;
    }

    public override bool Matches( CodedValue value )
    {
        return false;
    }
}
