/// <summary>
/// Pops y and then x, clears any remaining operands, and makes that point the parser's absolute
/// current point.
/// </summary>
internal sealed class TextPositionOperator : PathBuilder3 {
    public override void Execute(ContentParser2 parser) {
        int y = parser.GetOperandStack().PopLastInt();
        int x = parser.GetOperandStack().PopLastInt();
        parser.GetOperandStack().Clear();
        parser.SetCurrentPoint(new PointD(x, y));
    }
}
