/*
 * Consumes the interpreter's pending integer operands as alternating vertical and horizontal
 * segments, always starting with vertical, and then calls rjk() on the pending object.
 */
#pragma warning disable 1591 // disable warning for missing XML code comments

internal sealed class OperandReverser : PathBuilder2
{
	public override void Draw(ContentInterpreter interpreter)
	{
		int num6;
		int num7;
		// An odd rjh() takes the first value alone, but the order stays vertical, horizontal,
		// vertical either way, so values read as 1, 2, 3 give vertical 1, horizontal 2, vertical
		// 3.
		if (interpreter.Pending().rjh() % 2 == 0)
		{
			while (interpreter.Pending().rjh() > 0)
			{
				num6 = interpreter.Pending().rjp();
				num7 = interpreter.Pending().rjp();
				PathBuilder2.AddVertical(interpreter, num6);
				PathBuilder2.AddHorizontal(interpreter, num7);
			}
		}
		else
		{
			num6 = interpreter.Pending().rjp();
			PathBuilder2.AddVertical(interpreter, num6);
			while (interpreter.Pending().rjh() > 0)
			{
				num7 = interpreter.Pending().rjp();
				num6 = interpreter.Pending().rjp();
				PathBuilder2.AddHorizontal(interpreter, num7);
				PathBuilder2.AddVertical(interpreter, num6);
			}
		}
		interpreter.Pending().rjk();
	}
}
