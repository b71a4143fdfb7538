/// <summary>
/// Draw operator that gives the interpreter's pending value, reversed, to its default handler.
/// </summary>
internal sealed class ReversingEmitter : PathBuilder2
{
    public override void Draw(ContentInterpreter interpreter)
    {
        interpreter.RunDefault(interpreter.Pending().ReverseValue());
    }
}
