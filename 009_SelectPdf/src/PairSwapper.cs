/// <summary>
/// Pops operand pairs with arsc while arru() / 2 is positive, passes each pair to
/// PathBuilder3.AddMove in pop order, then calls arrx.
/// </summary>
internal sealed class PairSwapper : PathBuilder3
{
    public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser)
    {
        while (parser.GetOperandStack().arru() / 2 > 0)
        {
            int first = parser.GetOperandStack().arsc();
            int second = parser.GetOperandStack().arsc();
            PathBuilder3.AddMove(parser, first, second);
        }
        parser.GetOperandStack().arrx();
    }
}
