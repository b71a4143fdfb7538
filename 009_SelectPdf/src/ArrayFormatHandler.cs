/// <summary>
/// Draw moves values waiting on the interpreter's pending stack onto its operand stack, then always
/// empties the pending stack. With exactly three pending values it pushes the number 3 instead of
/// moving them. For other nonzero counts it pops each pending value in turn and pushes it in the
/// order Pop returns them.
/// </summary>
internal sealed class ArrayFormatHandler : PathBuilder2
{
    public override void Draw(ContentInterpreter interpreter)
    {
        int num = interpreter.Pending().Count();
        int length = interpreter.Pending().Count();
        switch (num)
        {
            case 3:
                interpreter.Operands().Push(3);
                break;

            case 2:
                interpreter.Operands().Push(interpreter.Pending().Pop());
                interpreter.Operands().Push(interpreter.Pending().Pop());
                break;

            default:
                for (int i = 0; i < length; i++)
                {
                    interpreter.Operands().Push(interpreter.Pending().Pop());
                }
                break;
        }
        interpreter.Pending().Clear();
    }
}
