/// <summary>
/// An operator that ignores the interpreter entirely and leaves its operand stack untouched.
/// </summary>
internal sealed class NullCodec : PathBuilder2
{
    public override void Draw(ContentInterpreter interpreter)
    {
    }
}
