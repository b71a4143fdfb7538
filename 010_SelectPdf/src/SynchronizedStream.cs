/// <summary>
/// Wraps another IPositionSource so that reads, length queries and Close from several threads run
/// one at a time on the shared source.
/// </summary>
internal sealed class SynchronizedStream : IPositionSource
{
	private readonly IPositionSource source;

	/// <summary>
	/// Outside code cannot lock this private object, so it cannot block these calls.
	/// </summary>
	private readonly object syncRoot = new object();

	public SynchronizedStream(IPositionSource source)
	{
		this.source = source;
	}

	public int ReadByteAt(long position)
	{
		lock (syncRoot)
		{
			return source.ReadByteAt(position);
		}
	}

	public int ReadAt(long position, byte[] buffer, int offset, int count)
	{
		lock (syncRoot)
		{
			return source.ReadAt(position, buffer, offset, count);
		}
	}

	public long GetLength()
	{
		lock (syncRoot)
		{
			return source.GetLength();
		}
	}

	public void Close()
	{
		lock (syncRoot)
		{
			source.Close();
		}
	}
}
