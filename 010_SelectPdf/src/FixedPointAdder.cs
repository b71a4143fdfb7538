/// <summary>
/// Keeps one fixed FieldElement operand and applies it to each given point through fhb.
/// </summary>
internal sealed class FixedPointAdder : IRecordTransform
{
    protected readonly FieldElement operand;
    public FixedPointAdder(FieldElement value)
    {
        operand = value;
    }
    public FieldElement2 AddFixedPoint(FieldElement2 point)
    {
        return point.fhb(operand);
    }
}
