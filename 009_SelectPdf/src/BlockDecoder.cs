/*
 * Turns the operand stack into curves whose start and end tangents alternate between horizontal
 * and vertical, then empties the stack.
 */
using System;

internal sealed class BlockDecoder : PathBuilder3
{
	public override void Execute(ContentParser2 parser)
	{
		Deque stack = parser.GetOperandStack();
		// A count of 8n or 8n+1 is read entirely as groups of eight; any other count first takes
		// four operands for a single curve.
		if (stack.Count() % 8 == 0 || stack.Count() % 8 == 1)
		{
			while (stack.Count() / 8 > 0)
			{
				int dx1 = stack.PopFirstInt();
				int dx2 = stack.PopFirstInt();
				int dy2 = stack.PopFirstInt();
				int dy3 = stack.PopFirstInt();
				int dy4 = stack.PopFirstInt();
				int dx5 = stack.PopFirstInt();
				int dy5 = stack.PopFirstInt();
				int dx6 = stack.PopFirstInt();
				int last = (stack.Count() == 1) ? stack.PopFirstInt() : 0;
				PathBuilder3.AddCurve(parser, dx1, 0, dx2, dy2, 0, dy3);
				PathBuilder3.AddCurve(parser, 0, dy4, dx5, dy5, dx6, last);
			}
		}
		else
		{
			int first1 = stack.PopFirstInt();
			int first2 = stack.PopFirstInt();
			int first3 = stack.PopFirstInt();
			int first4 = stack.PopFirstInt();
			// The extra operand is taken only when exactly one remains. With 13 operands, four go
			// to the first curve with 0 here, eight go to the loop, and the thirteenth goes to the
			// final curve.
			int last = (stack.Count() == 1) ? stack.PopFirstInt() : 0;
			PathBuilder3.AddCurve(parser, first1, 0, first2, first3, last, first4);
			while (stack.Count() / 8 > 0)
			{
				int value1 = stack.PopFirstInt();
				int value2 = stack.PopFirstInt();
				int value3 = stack.PopFirstInt();
				int value4 = stack.PopFirstInt();
				int value5 = stack.PopFirstInt();
				int value6 = stack.PopFirstInt();
				int value7 = stack.PopFirstInt();
				int value8 = stack.PopFirstInt();
				last = ((stack.Count() == 1) ? stack.PopFirstInt() : 0);
				PathBuilder3.AddCurve(parser, 0, value1, value2, value3, value4, 0);
				PathBuilder3.AddCurve(parser, value5, 0, value6, value7, last, value8);
			}
		}
		stack.Clear();
	}
}
