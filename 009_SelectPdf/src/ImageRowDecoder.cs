/// <summary>
/// Turns the parser's operands into curves, taking four at a time from the front. An odd count puts
/// a leading offset on the first curve only. Each curve gets a fixed 0 before its last value, and
/// fewer than four leftovers are discarded.
/// </summary>
internal sealed class ImageRowDecoder : PathBuilder3
{
    public override void Apply(ContentParser2 parser)
    {
        Deque stack = parser.GetOperandStack();
        int x1, y1, x2, y2;
        int offset = 0;
        if (stack.Count() % 2 != 0)
        {
            offset = stack.PopFirstInt();
        }
        x1 = stack.PopFirstInt();
        y1 = stack.PopFirstInt();
        x2 = stack.PopFirstInt();
        y2 = stack.PopFirstInt();
        PathBuilder3.AddCurve(parser, offset, x1, y1, x2, 0, y2);
        while (stack.Count() / 4 > 0)
        {
            x1 = stack.PopFirstInt();
            y1 = stack.PopFirstInt();
            x2 = stack.PopFirstInt();
            y2 = stack.PopFirstInt();
            PathBuilder3.AddCurve(parser, 0, x1, y1, x2, 0, y2);
        }
        stack.Clear();
    }
}
