/// <summary>
/// Draw operator that calls aptg(true) on the interpreter's current matrix.
/// </summary>
internal sealed class CriticalFlagVisitor : PathBuilder2
{
	public override void Draw(ContentInterpreter interpreter)
	{
		interpreter.Matrix().aptg(true);
	}
}
