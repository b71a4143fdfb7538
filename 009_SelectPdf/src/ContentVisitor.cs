/// <summary>
/// Moves the interpreter's last operand onto the end of its pending list.
/// </summary>
internal sealed class ContentVisitor : PathBuilder2
{
	public override void Draw(ContentInterpreter interpreter)
	{
		interpreter.Pending().AddLast(interpreter.Operands().RemoveLast());
	}
}
