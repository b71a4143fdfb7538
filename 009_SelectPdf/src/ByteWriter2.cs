internal sealed partial class ByteWriter2
{
	private sealed partial class WriterState
	{
		private int value;

		private bool flag;
	}

	/// <summary>
	/// Each call builds a new WriterState, so no state carries over between calls.
	/// </summary>
	internal byte[] ToBytes(int a, bool c)
	{
		return new WriterState().Build(a, c);
	}
}
