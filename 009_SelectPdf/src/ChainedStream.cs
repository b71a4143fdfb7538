/*
 * Presents a sequence of parts as one forward-only, read-only stream. When the current part's
 * stream runs dry, each read opens the next part's stream from the DefiniteLengthStream, so
 * callers see the bytes of all parts back to back. Length, Position, Seek, SetLength and Write all
 * throw NotSupportedException.
 */
using System;
using System.Diagnostics;
using System.IO;

internal sealed class ChainedStream : Stream
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DefiniteLengthStream _parts;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Stream _current;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool _closed;

	/// <summary>
	/// Tells a stream that has not yet opened its first part apart from one whose parts are used
	/// up, since _current is null in both cases.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool _notStarted = true;

	internal ChainedStream(DefiniteLengthStream parts)
	{
		_parts = parts;
	}

	/// <summary>
	/// Fills the buffer across part boundaries and returns less than count only once the last part
	/// ends. Example: with count 10, the current part has 4 bytes left and the next has 20. It
	/// reads 4, the current part then returns 0, the next part is opened and 6 more bytes are read,
	/// so it returns 10.
	/// </summary>
	public override int Read(byte[] buffer, int offset, int count)
	{
		if (_current == null)
		{
			if (!_notStarted)
			{
				return 0;
			}
			IStreamProvider provider = (IStreamProvider)_parts.NextPart();
			if (provider == null)
			{
				return 0;
			}
			_notStarted = false;
			_current = provider.OpenStream();
		}
		int total = 0;
		while (true)
		{
			int read = _current.Read(buffer, offset + total, count - total);
			if (read > 0)
			{
				total += read;
				if (total != count)
				{
					continue;
				}
				return total;
			}
			IStreamProvider nextProvider = (IStreamProvider)_parts.NextPart();
			if (nextProvider == null)
			{
				// Clearing _current while _notStarted is false makes every later call return 0 at
				// once.
				_current = null;
				return total;
			}
			_current = nextProvider.OpenStream();
		}
	}

	/// <summary>
	/// Follows the same rule as Read, one byte at a time, and moves past parts that are already at
	/// their end until a byte is found or the parts run out.
	/// </summary>
	public override int ReadByte()
	{
		if (_current == null)
		{
			if (!_notStarted)
			{
				return -1;
			}
			IStreamProvider provider = (IStreamProvider)_parts.NextPart();
			if (provider == null)
			{
				return -1;
			}
			_notStarted = false;
			_current = provider.OpenStream();
		}
		while (true)
		{
			int value = _current.ReadByte();
			if (value >= 0)
			{
				return value;
			}
			IStreamProvider nextProvider = (IStreamProvider)_parts.NextPart();
			if (nextProvider == null)
			{
				_current = null;
				return -1;
			}
			_current = nextProvider.OpenStream();
		}
	}

	public sealed override bool CanRead => !_closed;

	public sealed override bool CanSeek => false;

	public sealed override bool CanWrite => false;

	/// <summary>
	/// Only sets _closed, which CanRead reports; the current part's stream is left as it is.
	/// </summary>
	public override void Close()
	{
		_closed = true;
	}

	public sealed override void Flush()
	{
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

	public sealed override long Seek(long offset, SeekOrigin origin)
	{
		throw new NotSupportedException();
	}

	public sealed override void SetLength(long value)
	{
		throw new NotSupportedException();
	}

	public sealed override void Write(byte[] buffer, int offset, int count)
	{
		throw new NotSupportedException();
	}
}
