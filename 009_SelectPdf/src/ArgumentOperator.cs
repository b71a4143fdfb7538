/// <summary>
/// Path operator: while more than six operands remain, it pops pairs from the front as moves, then
/// draws one curve from the next six operands and clears the stack.
/// </summary>
internal sealed class ArgumentOperator : PathBuilder3
{
		public override void Execute(ContentParser2 parser)
		{
			Deque stack = parser.GetOperandStack();
			while (stack.Count() > 6)
			{
				AddMove(parser, stack.PopFirstInt(), stack.PopFirstInt());
			}
			int dx1 = stack.PopFirstInt();
			int dy1 = stack.PopFirstInt();
			int dx2 = stack.PopFirstInt();
			int dy2 = stack.PopFirstInt();
			int dx3 = stack.PopFirstInt();
			int dy3 = stack.PopFirstInt();
			AddCurve(parser, dx1, dy1, dx2, dy2, dx3, dy3);
			stack.Clear();
		}
	}
