/// <summary>
/// Turns operands, in the order NextInt yields them, into alternating horizontal and vertical
/// moves. With an even count, each pair is horizontal then vertical. With an odd count, the first
/// is horizontal and each later pair is vertical then horizontal, so 10 20 30 gives H10, V20, H30.
/// The stack is then cleared.
/// </summary>
internal sealed class ArgumentReorderer : PathBuilder3
{
    public override void Execute(ContentParser2 a)
    {
        if (a.GetOperandStack().Count() % 2 == 0)
        {
            while (a.GetOperandStack().Count() > 0)
            {
                int count = a.GetOperandStack().NextInt();
                int totalHeight = a.GetOperandStack().NextInt();
                PathBuilder3.MoveHorizontal(a, count);
                PathBuilder3.MoveVertical(a, totalHeight);
            }
        }
        else
        {
            int totalHeight = a.GetOperandStack().NextInt();
            PathBuilder3.MoveHorizontal(a, totalHeight);
            while (a.GetOperandStack().Count() > 0)
            {
                int count = a.GetOperandStack().NextInt();
                int totalHeight2 = a.GetOperandStack().NextInt();
                PathBuilder3.MoveVertical(a, count);
                PathBuilder3.MoveHorizontal(a, totalHeight2);
            }
        }
        a.GetOperandStack().Clear();
    }
}
