/// <summary>
/// When at least four values are pending, pops four ints, maps the first two through KeyNameTable
/// to names and passes both names with the fourth value before the third to AppendTransformed. The
/// optional index is then reset and rjk runs in either case.
/// </summary>
internal sealed class TextPairOperation : PathBuilder2
{
	public override void Draw(ContentInterpreter interpreter)
	{
		if (interpreter.Pending().rjh() >= 4)
		{
			int firstIndex = interpreter.Pending().rjm();
			int secondIndex = interpreter.Pending().rjm();
			int thirdValue = interpreter.Pending().rjm();
			int fourthValue = interpreter.Pending().rjm();
			string firstName = KeyNameTable.GetKeyNames()[firstIndex];
			string secondName = KeyNameTable.GetKeyNames()[secondIndex];
			interpreter.AppendTransformed(firstName, secondName, fourthValue, thirdValue);
		}
		PathBuilder2.SetOptionalIndex(interpreter, 0);
		interpreter.Pending().rjk();
	}
}
