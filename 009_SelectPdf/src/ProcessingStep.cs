/// <summary>
/// Passes the interpreter to the inherited Draw and ignores the byte array.
/// </summary>
internal sealed class ProcessingStep : ParityAssigner
{
	public void ProcessInput(ContentInterpreter a, byte[] c)
	{
		this.Draw(a);
	}
}
