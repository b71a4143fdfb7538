/// <summary>
/// A single-substitution rule with priority KeyTable.affd that reports a value as final only when
/// its kind is StateKind.Final.
/// </summary>
internal sealed class FinalStateRule : SubstitutionRule
{
    public override uint GetPriority()
    {
        return KeyTable.affd;
    }

    public override SubstitutionKind GetSubstitutionKind()
    {
        return SubstitutionKind.SingleSubstitution;
    }

    public override bool IsFinalState(CodedValue value)
    {
        return value.GetKind() == StateKind.Final;
    }
}
