/// <summary>
/// Passes the arsc value divided by the arsa value to arrx; a zero divisor gives infinity or NaN,
/// not an exception.
/// </summary>
internal sealed class RatioOperator : PathBuilder3
{
    public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser)
    {
        double first = parser.GetOperandStack().arsa();
        double second = parser.GetOperandStack().arsc();
        parser.GetOperandStack().arrx(second / first);
    }
}
