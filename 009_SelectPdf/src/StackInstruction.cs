/// <summary>
/// Pops n and then count from the end of the operand stack: n 3 pushes 3 to the graphics stack, n 0
/// moves two operands, and any other n moves count operands, so operands [a, b, 2, 5] push b then
/// a. The operand stack is then cleared.
/// </summary>
internal sealed class StackInstruction : PathBuilder3
{
    public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser)
    {
        int n = parser.GetOperandStack().PopLastInt(), count = parser.GetOperandStack().PopLastInt(), c;

        switch (n)
        {
            case 3:
            {
                parser.GetGraphicsStack().Append(3);
                break;
            }

            case 0:
            {
                parser.GetGraphicsStack().Append(parser.GetOperandStack().PopLast());
                parser.GetGraphicsStack().Append(parser.GetOperandStack().PopLast());
                break;
            }

            default:
            {
                for (c = 0; c < count; c++)
                {
                    parser.GetGraphicsStack().Append(parser.GetOperandStack().PopLast());
                }

                break;
            }
        }

        parser.GetOperandStack().Clear();
    }
}
