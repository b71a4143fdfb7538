/*
 * Presents data from a base stream, run through the DeflateStream engine, as a forward-only
 * readable stream. Each Read refills a 512-byte input buffer from the base stream as needed and
 * lets the engine write into the caller's buffer. The noWrap constructor makes Read call Inflate.
 * The level constructor sets HasHeader, so Read calls Deflate instead. Seeking, length, position
 * and writing all throw, and disposing this stream also disposes the base stream.
 */
using System;
using System.Diagnostics;
using System.IO;

internal sealed class InflateStream : Stream
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected int FlushMode;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected bool HasHeader;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected Stream BaseStream;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected bool IsDisposed;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool endOfInput;

	/// <summary>
	/// The engine reads straight from InputBuffer, and its InputOffset and AvailableInput track how
	/// much of the last base read is still unconsumed.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected DeflateStream Inflater = new DeflateStream();

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected byte[] InputBuffer = new byte[512];

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected byte[] SingleByteBuffer = new byte[1];

	public InflateStream(Stream stream, bool noWrap)
	{
		BaseStream = stream;
		Inflater.InitInflateNoWrap(noWrap);
		HasHeader = false;
		Inflater.InputBuffer = InputBuffer;
		Inflater.InputOffset = 0;
		Inflater.AvailableInput = 0;
	}

	public InflateStream(Stream stream, int level)
	{
		BaseStream = stream;
		Inflater.InitDeflate(level);
		HasHeader = true;
		Inflater.InputBuffer = InputBuffer;
		Inflater.InputOffset = 0;
		Inflater.AvailableInput = 0;
	}

	public sealed override bool CanRead
	{
		get
		{
			return !IsDisposed;
		}
	}

	public sealed override bool CanSeek => false;

	public sealed override bool CanWrite => false;

	protected override void Dispose(bool disposing)
	{
		if (disposing && !IsDisposed)
		{
			IsDisposed = true;
			BaseStream.Dispose();
		}
		base.Dispose(disposing);
	}

	public sealed override void Flush()
	{
	}

	public int GetFlushMode()
	{
		return FlushMode;
	}

	public void SetFlushMode(int p)
	{
		FlushMode = p;
	}

	public sealed override long Length => throw new NotSupportedException();

	public sealed override long Position
	{
		get
		{
			throw new NotSupportedException();
		}
		set
		{
			throw new NotSupportedException();
		}
	}

	/// <summary>
	/// Loops until some output is produced or the engine returns something other than 0. For
	/// example, count 100 with 40 bytes of room left at the end returns 60. A return of 0 means end
	/// of stream, including when the base stream is exhausted and the engine reports -5.
	/// </summary>
	public override int Read(byte[] buffer, int offset, int count)
	{
		if (count == 0)
		{
			return 0;
		}
		Inflater.OutputBuffer = buffer;
		Inflater.OutputOffset = offset;
		Inflater.AvailableOutput = count;
		int num;
		do
		{
			// Refills only once the previous chunk is fully consumed. A non-positive base read
			// marks end of input, so later passes stop reading.
			if (Inflater.AvailableInput == 0 && !endOfInput)
			{
				Inflater.InputOffset = 0;
				Inflater.AvailableInput = BaseStream.Read(InputBuffer, 0, InputBuffer.Length);
				if (Inflater.AvailableInput <= 0)
				{
					Inflater.AvailableInput = 0;
					endOfInput = true;
				}
			}
			num = (HasHeader ? Inflater.Deflate(FlushMode) : Inflater.Inflate(FlushMode));
			if (endOfInput && num == -5)
			{
				return 0;
			}
			// Any engine result other than 0 or 1 becomes an IOException carrying the engine's
			// message.
			if (num != 0 && num != 1)
			{
				throw new IOException((HasHeader ? StringTable.qdu(-1703357723) : StringTable.qdu(-1703357714)) + StringTable.qdu(-1703357700) + Inflater.Message);
			}
			if ((endOfInput || num == 1) && Inflater.AvailableOutput == count)
			{
				return 0;
			}
		}
		while (Inflater.AvailableOutput == count && num == 0);
		return count - Inflater.AvailableOutput;
	}

	/// <summary>
	/// Returns -1 at end of stream, otherwise the byte as a value from 0 to 255.
	/// </summary>
	public override int ReadByte()
	{
		if (Read(SingleByteBuffer, 0, 1) <= 0)
		{
			return -1;
		}
		return SingleByteBuffer[0];
	}

	public sealed override long Seek(long offset, SeekOrigin origin)
	{
		throw new NotSupportedException();
	}

	public sealed override void SetLength(long value)
	{
		throw new NotSupportedException();
	}

	public long GetBytesRead()
	{
		return Inflater.TotalInBytes;
	}

	public long GetBytesWritten()
	{
		return Inflater.TotalOutBytes;
	}

	public sealed override void Write(byte[] buffer, int offset, int count)
	{
		throw new NotSupportedException();
	}
}
