/// <summary>
/// Pops nine integers from the operand stack, with the top value first, then clears the stack. The
/// first curve is built from the first five popped values with a trailing 0. The second curve uses
/// the next four values, with 0 in its second and sixth positions.
/// </summary>
internal sealed class RecordDecoder2 : PathBuilder3
{
        public override void Execute(ContentParser2 a)
        {
                int num = a.GetOperandStack().PopInt();
                int arg = a.GetOperandStack().PopInt();
                int arg2 = a.GetOperandStack().PopInt();
                int num2 = a.GetOperandStack().PopInt();
                int num3 = a.GetOperandStack().PopInt();
                int arg3 = a.GetOperandStack().PopInt();
                int num4 = a.GetOperandStack().PopInt();
                int arg4 = a.GetOperandStack().PopInt();
                int num5 = a.GetOperandStack().PopInt();
                a.GetOperandStack().Clear();
                PathBuilder3.AddCurve(a, num, arg, arg2, num2, num3, 0);
                PathBuilder3.AddCurve(a, arg3, 0, num4, arg4, num5, 0);
        }
}
