/// <summary>
/// Reads operands from the front of the parser's stack six at a time and adds one curve for each
/// full group of six. It then takes the next two operands as a move point and clears whatever is
/// left.
/// </summary>
internal sealed class PolygonReader : PathBuilder3
{
	public override void Execute(ContentParser2 responseInfo)
	{
		Deque stack = responseInfo.GetOperandStack();
		while (stack.Count() / 6 > 0)
		{
			int x1 = stack.PopFirstInt();
			int y1 = stack.PopFirstInt();
			int x2 = stack.PopFirstInt();
			int y2 = stack.PopFirstInt();
			int x3 = stack.PopFirstInt();
			int y3 = stack.PopFirstInt();
			PathBuilder3.AddCurve(responseInfo, x1, y1, x2, y2, x3, y3);
		}
		PathBuilder3.AddMove(responseInfo, stack.PopFirstInt(), stack.PopFirstInt());
		stack.Clear();
	}
}
