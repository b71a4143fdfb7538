/// <summary>
/// Draws alternating curves from the pending operands, then clears them. With a count of 8n or
/// 8n+1, each group of eight becomes a curve starting vertically, then one starting horizontally,
/// and a final lone operand becomes the last curve's fifth value. Other counts first take four
/// operands, plus a fifth when exactly one more remains, for one vertical-start curve. After that
/// come groups of eight as horizontal-then-vertical pairs. For operands 10 to 80 in steps of ten,
/// AddCurve gets (0,10,20,30,40,0) and (50,0,60,70,0,80).
/// </summary>
internal sealed class PixelBlockReader : PathBuilder2
{
	public override void Draw(ContentInterpreter interpreter)
	{
		ObjectDeque operands = interpreter.Pending();
		if (operands.GetCount() % 8 == 0 || operands.GetCount() % 8 == 1)
		{
			while (operands.GetCount() / 8 > 0)
			{
				int firstDy1 = operands.PopFirstInt();
				int firstDx2 = operands.PopFirstInt();
				int firstDy2 = operands.PopFirstInt();
				int firstDx3 = operands.PopFirstInt();
				int secondDx1 = operands.PopFirstInt();
				int secondDx2 = operands.PopFirstInt();
				int secondDy2 = operands.PopFirstInt();
				int secondDy3 = operands.PopFirstInt();
				int secondDx3 = ((operands.GetCount() == 1) ? operands.PopFirstInt() : 0);
				PathBuilder2.AddCurve(interpreter, 0, firstDy1, firstDx2, firstDy2, firstDx3, 0);
				PathBuilder2.AddCurve(interpreter, secondDx1, 0, secondDx2, secondDy2, secondDx3, secondDy3);
			}
			operands.Clear();
			return;
		}
		int lastDelta;
		int startDy1 = operands.PopFirstInt();
		int startDx2 = operands.PopFirstInt();
		int startDy2 = operands.PopFirstInt();
		int startDx3 = operands.PopFirstInt();
		lastDelta = ((operands.GetCount() == 1) ? operands.PopFirstInt() : 0);
		PathBuilder2.AddCurve(interpreter, 0, startDy1, startDx2, startDy2, startDx3, lastDelta);
		int horizontalDx1, horizontalDx2, horizontalDy2, horizontalDy3, verticalDy1, verticalDx2, verticalDy2, verticalDx3;
		while (operands.GetCount() / 8 > 0)
		{
			horizontalDx1 = operands.PopFirstInt();
			horizontalDx2 = operands.PopFirstInt();
			horizontalDy2 = operands.PopFirstInt();
			horizontalDy3 = operands.PopFirstInt();
			verticalDy1 = operands.PopFirstInt();
			verticalDx2 = operands.PopFirstInt();
			verticalDy2 = operands.PopFirstInt();
			verticalDx3 = operands.PopFirstInt();
			lastDelta = ((operands.GetCount() == 1) ? operands.PopFirstInt() : 0);
			PathBuilder2.AddCurve(interpreter, horizontalDx1, 0, horizontalDx2, horizontalDy2, 0, horizontalDy3);
			PathBuilder2.AddCurve(interpreter, 0, verticalDy1, verticalDx2, verticalDy2, verticalDx3, lastDelta);
		}
		operands.Clear();
	}
}
