/// <summary>
/// Pops five values from the interpreter's pending stack and discards the fifth. It maps the first
/// two through the key-name table to names and passes those names to AppendTransformed with the
/// fourth value before the third. It then clears the stack.
/// </summary>
internal sealed class StringRecordHandler : PathBuilder2
{
	public override void Draw(ContentInterpreter interpreter)
	{
		int blockKey = interpreter.Pending().Pop();
		int streamKey = interpreter.Pending().Pop();
		int firstValue = interpreter.Pending().Pop();
		int secondValue = interpreter.Pending().Pop();
		interpreter.Pending().Pop();
		string ogBlockType = KeyNameTable.GetKeyNames()[blockKey];
		string streamType = KeyNameTable.GetKeyNames()[streamKey];
		interpreter.AppendTransformed(ogBlockType, streamType, secondValue, firstValue);
		interpreter.Pending().Clear();
	}
}
