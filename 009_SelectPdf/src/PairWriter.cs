/*
 * After RestoreState, reads two integers from the operand stack with arsc, passes them in read
 * order to AddPathSegment, then calls arrx.
 */
#nullable enable
internal sealed class PairWriter : PathBuilder3
{
  public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser)
  {
    PathBuilder3.RestoreState(parser, 2);
    int first = parser.GetOperandStack().arsc();
    int second = parser.GetOperandStack().arsc();
    PathBuilder3.AddPathSegment(parser, first, second);
    parser.GetOperandStack().arrx();
  }
}
