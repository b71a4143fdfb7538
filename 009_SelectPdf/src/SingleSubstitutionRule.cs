/// <summary>
/// Substitution rule of the single-substitution kind, with a fixed key-table constant as its mask;
/// only values of the Initial state kind count as initial.
/// </summary>
internal sealed class SingleSubstitutionRule : SubstitutionRule
{
    public override uint Mask
    {
        get
        {
            return KeyTable.HashKey058;
        }
    }

    public override SubstitutionRule.SubstitutionKind Kind
    {
        get
        {
            return SubstitutionRule.SubstitutionKind.SingleSubstitution;
        }
    }

    public override bool IsInitialState(CodedValue a)
    {
        return a.GetKind() == StateKind.Initial;
    }
}
