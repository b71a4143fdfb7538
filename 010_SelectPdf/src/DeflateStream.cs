/*
 * Holds the buffers, offsets, running totals and Adler-32 checksum shared between a caller and one
 * compression or decompression engine, in the manner of a zlib stream. The caller sets the input
 * and output fields, calls an Init method, then calls Deflate or Inflate as often as needed, and
 * finally the matching End method. Every entry point other than the Init methods returns -2 when
 * its engine was never initialized or has already been ended. ReadInput and FlushPendingOutput
 * move bytes between these buffers and the deflate state, advancing offsets, shrinking available
 * counts and adding to the totals.
 */
using System;

internal sealed class DeflateStream
{
	public byte[] InputBuffer;

	public int InputOffset;

	public int AvailableInput;

	public long TotalInBytes;

	public byte[] OutputBuffer;

	public int OutputOffset;

	public int AvailableOutput;

	public long TotalOutBytes;

	public string Message;

	internal Deflater DeflateState;

	internal InflateState InflateState;

	internal int State;

	public long ChecksumValue;

	internal Adler32Checksum Checksum = new Adler32Checksum();

	public int InitInflate()
	{
		return InitInflateWindow(15);
	}

	public int InitInflateNoWrap(bool nowrap)
	{
		return InitInflateCore(15, nowrap);
	}

	public int InitInflateWindow(int windowBits)
	{
		return InitInflateCore(windowBits, wrapperType: false);
	}

	/// <summary>
	/// A true wrapperType passes the window size negated to InflateState.Initialize, so the default
	/// of 15 becomes -15.
	/// </summary>
	public int InitInflateCore(int windowBits, bool wrapperType)
	{
		InflateState = new InflateState();
		return InflateState.Initialize(this, wrapperType ? (-windowBits) : windowBits);
	}

	public int Inflate(int flush)
	{
		if (InflateState == null)
		{
			return -2;
		}
		return InflateState.Decompress(this, flush);
	}

	public int EndInflate()
	{
		if (InflateState == null)
		{
			return -2;
		}
		int result = InflateState.Release(this);
		// Clearing the field after release makes later calls return -2 rather than reach a
		// released state.
		InflateState = null;
		return result;
	}

	public int SyncInflate()
	{
		if (InflateState == null)
		{
			return -2;
		}
		return InflateState.Sync(this);
	}

	public int SetInflateDictionary(byte[] dictionary, int dictLength)
	{
		if (InflateState == null)
		{
			return -2;
		}
		return InflateState.SetDictionary(this, dictionary, dictLength);
	}

	public int InitDeflate(int level)
	{
		return InitDeflateLevel(level, 15);
	}

	public int InitDeflateNoWrap(int level, bool wrapperType)
	{
		return InitDeflateCore(level, 15, wrapperType);
	}

	public int InitDeflateLevel(int level, int bits)
	{
		return InitDeflateCore(level, bits, wrapperType: false);
	}

	public int InitDeflateCore(int level, int bits, bool wrapperType)
	{
		DeflateState = new Deflater();
		return DeflateState.Initialize(this, level, wrapperType ? (-bits) : bits);
	}

	public int Deflate(int level)
	{
		if (DeflateState == null)
		{
			return -2;
		}
		return DeflateState.Deflate(this, level);
	}

	public int EndDeflate()
	{
		if (DeflateState == null)
		{
			return -2;
		}
		int result = DeflateState.End();
		DeflateState = null;
		return result;
	}

	public int DeflateWithParams(int bits, int value)
	{
		if (DeflateState == null)
		{
			return -2;
		}
		return DeflateState.SetParams(this, bits, value);
	}

	public int SetDeflateDictionary(byte[] dictionary, int dictLength)
	{
		if (DeflateState == null)
		{
			return -2;
		}
		return DeflateState.SetDictionary(this, dictionary, dictLength);
	}

	internal void FlushPendingOutput()
	{
		// Copies only what fits: with 10 bytes pending and 4 output slots free, 4 bytes move, 6
		// stay pending and PendingOffset advances by 4.
		int num = DeflateState.PendingCount;
		if (num > AvailableOutput)
		{
			num = AvailableOutput;
		}
		if (num == 0)
		{
			return;
		}
		Array.Copy(DeflateState.PendingBuffer, DeflateState.PendingOffset, OutputBuffer, OutputOffset, num);
		OutputOffset += num;
		DeflateState.PendingOffset += num;
		TotalOutBytes += num;
		AvailableOutput -= num;
		DeflateState.PendingCount -= num;
		if (DeflateState.PendingCount == 0)
		{
			// Once the pending buffer is drained, the next output starts again from its beginning.
			DeflateState.PendingOffset = 0;
		}
	}

	internal int ReadInput(byte[] buffer, int offset, int count)
	{
		int num = AvailableInput;
		if (num > count)
		{
			num = count;
		}
		if (num == 0)
		{
			return 0;
		}
		AvailableInput -= num;
		// The checksum covers the bytes still at InputOffset, before the copy advances it, and is
		// updated only when DeflateState.NoHeader is 0; this method needs an initialized deflate
		// state.
		if (DeflateState.NoHeader == 0)
		{
			ChecksumValue = Checksum.Update(ChecksumValue, InputBuffer, InputOffset, num);
		}
		Array.Copy(InputBuffer, InputOffset, buffer, offset, num);
		InputOffset += num;
		TotalInBytes += num;
		return num;
	}

	/// <summary>
	/// Drops the buffers, message and checksum object but leaves InflateState and DeflateState as
	/// they are, so the End methods remain separate calls.
	/// </summary>
	public void Release()
	{
		InputBuffer = null;
		OutputBuffer = null;
		Message = null;
		Checksum = null;
	}
}
