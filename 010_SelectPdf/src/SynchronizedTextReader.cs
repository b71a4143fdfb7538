/*
 * Serializes reads from a wrapped TextReader: both Read overloads take one private lock, so
 * concurrent callers never interleave calls on the inner reader, and disposing this reader also
 * disposes the inner one.
 */
using System.IO;

internal abstract class SynchronizedTextReader
	: TextReader
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	protected TextReader inner;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private readonly object syncRoot = new object();

    protected SynchronizedTextReader(TextReader reader)
	{
		inner = reader;
	}

    public override int Read()
	{
		lock (syncRoot)
			return inner.Read();
	}

    public override int Read(char[] buffer, int index, int count)
	{
		lock (syncRoot)
			return inner.Read(buffer, index, count);
	}

    protected override void Dispose(
		bool disposing)
	{
		// The inner reader is disposed only on explicit disposal, not on the finalizer path.
		if (disposing)
		{
			inner.Dispose();
		}
		base.Dispose(disposing);
	}
}
