/// <summary>
/// Decodes one compact font curve command by consuming the whole operand stack in groups of eight.
/// Each group produces two curves, and zeros are passed in alternating argument slots. A stack
/// count of 4 or 5 modulo 8 first takes four operands for a leading curve, plus a fifth when
/// exactly one operand is left. In either branch, a final lone operand becomes the last argument of
/// the closing curve. For example, 13 operands give one leading curve and then one eight-operand
/// group, and the thirteenth operand ends that group's second curve. Any operands left over are
/// cleared.
/// </summary>
internal sealed class BlockDecoder2 : PathBuilder3
{
	public override void Execute(ContentParser2 a)
	{
		Deque stack = a.GetOperandStack();
		if (stack.Count() % 8 != 0 && stack.Count() % 8 != 1)
		{
			int num = stack.PopFirstInt();
			int num2 = stack.PopFirstInt();
			int num3 = stack.PopFirstInt();
			int num4 = stack.PopFirstInt();
			int num5 = ((stack.Count() == 1) ? stack.PopFirstInt() : 0);
			PathBuilder3.AddCurve(a, 0, num, num2, num3, num4, num5);
			while (stack.Count() / 8 > 0)
			{
				int num6 = stack.PopFirstInt();
				int num7 = stack.PopFirstInt();
				int num8 = stack.PopFirstInt();
				int num9 = stack.PopFirstInt();
				int num10 = stack.PopFirstInt();
				int num11 = stack.PopFirstInt();
				int num12 = stack.PopFirstInt();
				int num13 = stack.PopFirstInt();
				num5 = ((stack.Count() == 1) ? stack.PopFirstInt() : 0);
				PathBuilder3.AddCurve(a, num6, 0, num7, num8, 0, num9);
				PathBuilder3.AddCurve(a, 0, num10, num11, num12, num13, num5);
			}
			stack.Clear();
			return;
		}
		int num14 = 0;
		int num15 = 0;
		int num16 = 0;
		int num17 = 0;
		int num18 = 0;
		int num19 = 0;
		int num20 = 0;
		int num21 = 0;
		int num22 = 0;
		while (stack.Count() / 8 > 0)
		{
			num14 = stack.PopFirstInt();
			num15 = stack.PopFirstInt();
			num16 = stack.PopFirstInt();
			num17 = stack.PopFirstInt();
			num18 = stack.PopFirstInt();
			num19 = stack.PopFirstInt();
			num20 = stack.PopFirstInt();
			num21 = stack.PopFirstInt();
			num22 = ((stack.Count() == 1) ? stack.PopFirstInt() : 0);
			PathBuilder3.AddCurve(a, 0, num14, num15, num16, num17, 0);
			PathBuilder3.AddCurve(a, num18, 0, num19, num20, num22, num21);
		}
		stack.Clear();
	}
}
