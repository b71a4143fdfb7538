/// <summary>
/// Consumes the parser's whole operand stack. An odd count makes the first value a delta used by
/// the first group only, and each following four values feed one AddCurve call.
/// </summary>
internal sealed class IntegerRunCodec : PathBuilder3
{
    // -------------------------------------------
    // CLASS METHODS
    // -------------------------------------------

    public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser)
    {
        Deque b = parser.GetOperandStack();

        int firstDelta = 0;
        if ((b.Count() % 2) > 0)
        {
            firstDelta = b.PopFirstInt();
        }

        // Leftovers fewer than four are discarded by Clear; with six operands, for example, two
        // remain.
        while ((b.Count() / 4) > 0)
        {
            int l = b.PopFirstInt();
            int t = b.PopFirstInt();
            int r = b.PopFirstInt();
            int bottom = b.PopFirstInt();
            PathBuilder3.AddCurve(parser, l, firstDelta, t, r, bottom, 0);
            firstDelta = 0;
        }
        b.Clear();
    }
}
