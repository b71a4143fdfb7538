/// <summary>
/// Sets optional index 2, takes two lengths from the interpreter's pending operands, adds an arc
/// with them, then calls rjk.
/// </summary>
internal sealed class PairFrameHandler : PathBuilder2
{
    public override void Draw(ContentInterpreter interpreter)
    {
        SetOptionalIndex(interpreter, 2);
        int length1 = interpreter.Pending().rjp();
        int length2 = interpreter.Pending().rjp();
        AddArc(interpreter, length1, length2);
        interpreter.Pending().rjk();
    }
}
