/// <summary>
/// Draws curves from groups of six operands and ends with a line
/// </summary>
internal sealed class LegacyV2Reader : PathBuilder2
{
	public override void Draw(ContentInterpreter interpreter)
	{
		ObjectDeque operands = interpreter.Pending();

		// Each pass consumes six operands as one curve; for example, eight operands give one
		// curve, and the remaining two become the line.
		while (operands.GetCount() / 6 > 0)
		{
			int dx1 = operands.PopFirstInt();
			int dy1 = operands.PopFirstInt();
			int dx2 = operands.PopFirstInt();
			int dy2 = operands.PopFirstInt();
			int dx3 = operands.PopFirstInt();
			int dy3 = operands.PopFirstInt();
			PathBuilder2.AddCurve(interpreter, dx1, dy1, dx2, dy2, dx3, dy3);
		}

		// C# evaluates arguments left to right, so the first remaining operand is the x offset and
		// the second the y offset; anything left after that is discarded.
		PathBuilder2.AddLine(interpreter, operands.PopFirstInt(), operands.PopFirstInt());
		operands.Clear();
	}
}
