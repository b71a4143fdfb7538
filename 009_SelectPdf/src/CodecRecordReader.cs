/// <summary>
/// Pops top and then bottom, discards one more operand, marks top and sets the current point to
/// (bottom, 0).
/// </summary>
internal sealed class CodecRecordReader : PathBuilder2
{
    public override void Draw(ContentInterpreter interpreter)
    {
        int top = interpreter.Pending().PopInt32();
        int bottom = interpreter.Pending().PopInt32();

        interpreter.Pending().Pop();

        interpreter.Mark(new int?(top));
        interpreter.CurrentPoint(new PointD(bottom, 0d));
    }
}
