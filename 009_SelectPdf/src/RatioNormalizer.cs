/// <summary>
/// Divides the first pending value, read as an integer, by the last one, read as a double, and
/// appends the result; for example, pending [6, 4, 2] becomes [4, 3].
/// </summary>
internal sealed class RatioNormalizer : PathBuilder2
{
    public override void Draw(ContentInterpreter a)
    {
        double divisor = a.Pending().PopLastDouble();
        double dividend = a.Pending().PopFirstInt();
        a.Pending().AddLast(dividend / divisor);
    }
}
