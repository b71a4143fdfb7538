/// <summary>
/// Pops five operands from the interpreter's pending stack, ignoring the top and the bottom one. It
/// marks with the second, then sets the current point to the fourth and third as x and y.
/// </summary>
internal sealed class BoundsSerializer : PathBuilder2
{
    public override void Draw(ContentInterpreter interpreter)
    {
        interpreter.Pending().PopInt();
        int markId = interpreter.Pending().PopInt();
        int y = interpreter.Pending().PopInt();
        int x = interpreter.Pending().PopInt();
        interpreter.Pending().Pop();
        interpreter.Mark(new int?(markId));
        interpreter.CurrentPoint(new PointD(x, y));
    }
}
