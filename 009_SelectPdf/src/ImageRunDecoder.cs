/// <summary>
/// Turns pending operands into curves in groups of four. If the operand count is odd, the first
/// operand is used only for the first curve and then reset to 0. Leftover operands are discarded.
/// </summary>
internal sealed class ImageRunDecoder : PathBuilder2
{
	public override void Draw(ContentInterpreter interpreter)
	{
		ObjectDeque stack = interpreter.Pending();
		int start = 0;
		if (stack.GetCount() % 2 != 0)
		{
			start = stack.PopFirstInt();
		}
		while (stack.GetCount() / 4 > 0)
		{
			int first = stack.PopFirstInt();
			int second = stack.PopFirstInt();
			int third = stack.PopFirstInt();
			int fourth = stack.PopFirstInt();
			AddCurve(interpreter, first, start, second, third, fourth, 0);
			start = 0;
		}
		stack.Clear();
	}
}
