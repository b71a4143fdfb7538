/// <summary>
/// Draw starts a new subpath on the interpreter from a clone of its pending value.
/// </summary>
internal sealed class ChainVisitor : PathBuilder2
{
	public override void Draw(ContentInterpreter interpreter)
	{
		interpreter.SubpathStart(interpreter.Pending().Clone());
	}
}
