/// <summary>
/// Reads the interpreter's pending operand stack as curve segments. With an odd count, the first
/// operand goes to the first segment only; each further group of four adds one curve, and leftover
/// operands are discarded.
/// </summary>
internal sealed class OperatorReader : PathBuilder2
{
	public override void Draw(ContentInterpreter interpreter)
	{
		ObjectDeque stack = interpreter.Pending();
		int num = 0;
		if (stack.GetCount() % 2 != 0)
		{
			num = stack.PopFirstInt();
		}
		int x = stack.PopFirstInt();
		int y = stack.PopFirstInt();
		int cx = stack.PopFirstInt();
		int cy = stack.PopFirstInt();
		PathBuilder2.AddCurve(interpreter, num, x, y, cx, 0, cy);
		while (stack.GetCount() / 4 > 0)
		{
			x = stack.PopFirstInt();
			y = stack.PopFirstInt();
			cx = stack.PopFirstInt();
			cy = stack.PopFirstInt();
			PathBuilder2.AddCurve(interpreter, 0, x, y, cx, 0, cy);
		}
		stack.Clear();
	}
}
