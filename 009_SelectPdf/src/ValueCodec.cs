/// <summary>
/// Takes two values from the operand stack and sets the pending count and the current point
/// </summary>
internal sealed class ValueCodec : PathBuilder3
{
    /// <summary>
    /// The top operand is the count and the next is x; the third is popped and dropped, and y is
    /// always 0.
    /// </summary>
    public override void Execute(ContentParser2 parser)
    {
        int count = parser.GetOperandStack().PopInt();
        int x = parser.GetOperandStack().PopInt();
        parser.GetOperandStack().Pop();
        parser.SetPendingCount(count);
        parser.SetCurrentPoint(new PointD(x, 0d));
    }
}
