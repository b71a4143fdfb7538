/*
 * Presents a window of length bytes that starts at offset inside another random-access stream.
 * Positions are relative to the window: SeekTo and ReadAt add offset, and they return -1 at or
 * beyond length.
 */
using System;
using System.Diagnostics;

internal sealed class SubStream : IRandomAccessStream, IDisposable
{
	internal SubStream(IRandomAccessStream source, long offset, long length)
	{
		this.source = source;
		this.offset = offset;
		this.length = length;
	}

	public int SeekTo(long position)
	{
		if (position >= this.length)
		{
			return -1;
		}
		return this.source.SeekTo(this.offset + position);
	}

	public int ReadAt(long position, byte[] buffer, int index, int count)
	{
		if (position >= this.length)
		{
			return -1;
		}
		// Reads are clipped at the end of the window: with offset 100 and length 50, ReadAt(40, b,
		// 0, 20) reads 10 bytes from source position 140.
		long num = Math.Min((long)count, this.length - position);
		return this.source.ReadAt(this.offset + position, buffer, index, (int)num);
	}

	public long GetPosition()
	{
		return this.length;
	}

	public void Flush()
	{
		this.source.Flush();
	}

	public void Dispose()
	{
		this.Flush();
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private readonly IRandomAccessStream source;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private readonly long offset;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private readonly long length;
}
