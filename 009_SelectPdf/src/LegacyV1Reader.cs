/// <summary>
/// Draws a pair of curves from nine operands
/// </summary>
internal sealed class LegacyV1Reader : PathBuilder2
{
	public override void Draw(ContentInterpreter interpreter)
	{
		// Nine operands are taken from the front in order; the join between the two curves has
		// zero vertical offset, and so does the second curve's first control point; its end returns to the starting height.
		int dx1 = interpreter.Pending().PopFirstInt();
		int dy1 = interpreter.Pending().PopFirstInt();
		int dx2 = interpreter.Pending().PopFirstInt();
		int dy2 = interpreter.Pending().PopFirstInt();
		int dx3 = interpreter.Pending().PopFirstInt();
		int dx4 = interpreter.Pending().PopFirstInt();
		int dx5 = interpreter.Pending().PopFirstInt();
		int dy5 = interpreter.Pending().PopFirstInt();
		int dx6 = interpreter.Pending().PopFirstInt();

		// Operands beyond the nine are dropped.
		interpreter.Pending().Clear();
		PathBuilder2.AddCurve(interpreter, dx1, dy1, dx2, dy2, dx3, 0);
		PathBuilder2.AddCurve(interpreter, dx4, 0, dx5, dy5, dx6, -(dy1 + dy2 + dy5));
	}
}
