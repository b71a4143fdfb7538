using System;
using System.Text;
using System.IO;

internal abstract class ConvolutionFilter : IDeviceCapabilities
{
	public abstract int GetFilterLength();

	public abstract int GetStride();

	public abstract int GetRowCount();

	public abstract int GetColumnCount();

	public abstract bool IsEnabled();

	public abstract int GetTopMargin();

	public abstract int GetLeftMargin();

	public abstract int GetRightMargin();

	public abstract int GetDepth();

	public abstract int GetBottomMargin();

	public abstract int GetOffsetX();

	public abstract int GetOffsetY();

	public abstract void InverseTransformBlock(object source, int sourceOffset, int count, int step, object first, int firstOffset, int firstStep, object second, int secondOffset, int secondStep);

	public abstract void TransformBlock(object source, int sourceOffset, int count, int step, object first, int firstOffset, int firstStep, object second, int secondOffset, int secondStep);

	public abstract float[] GetCoefficientsA();

	public abstract float[] GetCoefficientsB();

	public abstract bool CanAccept(int row, int column, int depth);

	private static readonly string[][] nameTable = new string[][]
	{
		new string[] 
		{      
			StringResolver.Decode(-75509291), 
			StringResolver.Decode(-75509276), 
			StringResolver.Decode(-75509319), 
			null 
		}
	};

	public static string[][] GetNameTable()
	{
		return nameTable;
	}

	public virtual float[] ConvolveWithFirst(float[] floats, float[] floats2)
	{
		return Convolve(floats, GetCoefficientsA(), floats2);
	}

	public virtual float[] ConvolveWithSecond(float[] floats, float[] floats2)
	{
		return Convolve(floats, GetCoefficientsB(), floats2);
	}

	private static float[] Convolve(float[] kernel, float[] data, float[] results)
	{
		if (kernel == null)
		{
			kernel = new float[] { 1 };
		}

		if (results == null)
		{
			results = new float[kernel.Length * 2 + data.Length - 2];
		}

		for (int i = 0; i < kernel.Length * 2 + data.Length - 2; i++)
		{
			float mul = 0f;

			// depending on i range can be outside of certain indices
			int start = Math.Max((i - data.Length + 2) / 2, 0);
			int end = Math.Min(i / 2 + 1, kernel.Length);
			int ind = 2 * start - i + data.Length - 1;

			// this loop implements the actual convolution
			for (int j = start; j < end; j++)
			{
				mul += kernel[j] * data[ind];
				ind += 2;
			}

			results[i] = mul;
		}
		return results;
	}
}
internal sealed class Bounds
{
	private Single left, top, right, bottom;

	public Bounds()
	{
		left = top = right = bottom = 0.5f;
	}

	public Bounds(float left, float top, float right, float bottom)
	{
		this.left = left;
		this.top = top;
		this.right = right;
		this.bottom = bottom;
	}

	public Single GetLeft()
	{
		return left;
	}

	public void SetLeft(float left)
	{
		this.left = left;
	}

	public Single GetTop()
	{
		return top;
	}
	public void SetTop(float top)
	{
		this.top = top;
	}

	public Single GetRight()
	{
		return right;
	}

	public void SetRight(float right)
	{
		this.right = right;
	}

	public Single GetBottom()
	{
		return bottom;
	}

	public void SetBottom(float bottom)
	{
		this.bottom = bottom;
	}

	public void SetAll(Single value)
	{
		left = top = right = bottom = value;
	}
}
internal sealed class BufferedStreamReader
{
	private Stream stream;
	private int bufferLen;
	private int granularity;
	private byte[] buffer;
	private int bufAmountUsed;
	private int position;
	private bool atEOF;

	internal BufferedStreamReader(Stream input, int bufferLength, int growAmount, int maxBufferLength)
	{
		// Some checks on the arguments
		if (bufferLength < 0 || growAmount <= 0 || maxBufferLength <= 0 || input == null)
		{
			throw new System.ArgumentException();
		}

		stream = input;
		if (bufferLength < Int32.MaxValue)
		{
			bufferLength++;
		}
		buffer = new byte[bufferLength];
		granularity = growAmount;
		if (maxBufferLength < Int32.MaxValue)
		{
			maxBufferLength++;
		}
		bufferLen = maxBufferLength;
		position = 0;
		bufAmountUsed = 0;
		atEOF = false;
	}

	internal int GetPosition()
	{
		return position;
	}

	private void Resize()
	{
		// Resizes the byte[] buffer array.

		byte[] tmp = null;

		int newLen = granularity + buffer.Length;
		if (newLen > bufferLen)
		{
			newLen = bufferLen - buffer.Length;
		}

		// Throw an IOException if we can't resize: the buffer's equal to or
		// greater than bufferLen.
		if (newLen <= 0)
		{
			throw new IOException
			(
				StringResolver.Decode(-75565186) +
				bufferLen.ToString() +
				StringResolver.Decode(-75670783)
			);
		}

		// Otherwise, try to resize
		try
		{
			tmp = new byte[buffer.Length + Math.Min(granularity, newLen)];
		}
		catch (OutOfMemoryException)
		{
			throw new IOException(StringResolver.Decode(-75565283));
		}

		// Copy the contents to the resized buffer
		Array.Copy(buffer, 0, tmp, 0, bufAmountUsed);

		// The resized buffer is now 'the' buffer
		buffer = tmp;
	}

	private void Fill()
	{
		// If we're at EOF, can't read any more bytes

		if (atEOF == true)
		{
			throw new ArgumentException(StringResolver.Decode(-75565259));
		}

		// How many bytes would the underlying stream like us to retrieve?
		int toRetrieve = (int)(stream.Length - stream.Position);

		// Retrieve at least one byte if the stream thinks it has
		// none left.
		if (toRetrieve == 0)
			toRetrieve = 1;

		// Loop until we resize our buffer enough to accomodate
		// toRetrieve.
		while ((bufAmountUsed + toRetrieve) > buffer.Length)
		{
			Resize();
		}

		// We read in toRetrieve bytes, and keep retrying until
		// we get at least one byte back or until there are no more
		// bytes left to read.
		int numRead;
		do
		{
			numRead = stream.Read(buffer, bufAmountUsed, toRetrieve);

			// Did we actually get any bytes from the stream?
			if (numRead > 0)
			{
				// Increment the final amount read
				bufAmountUsed += numRead;

				// Decrement the amount left to read from the stream
				toRetrieve -= numRead;
			}

		} while (toRetrieve > 0 && numRead > 0);

		// Did the stream say that there are no bytes left to read?
		if (numRead <= 0)
		{
			atEOF = true;
			stream = null;
		}
	}

	internal void Release()
	{
		buffer = null;

		// We're not supposed to close/dispose the stream.
		// Just dereference it in case the user never closed it.
		if (atEOF == false)
		{
			stream = null;
		}
	}

	internal void Seek(int newPosition)
	{
		if (atEOF && (newPosition > bufAmountUsed))
		{
			// If we're at EOF and the new position is
			// beyond what we've read in so far, signal EOF.
			throw new EndOfStreamException();
		}

		position = newPosition;
	}

	internal int ReadAll()
	{
		while (!atEOF)
		{
			Fill();
		}

		return bufAmountUsed;
	}

	internal byte ReadByte()
	{
		return this.ReadByteInternal();
	}

	internal byte ReadByteInternal()
	{
		if (position < bufAmountUsed)
		{
			return buffer[position++];
		}

		while (!atEOF && position >= bufAmountUsed)
		{
			Fill();
		}

		if (position >= bufAmountUsed)
		{
			throw new EndOfStreamException();
		}

		return buffer[position++];
	}

	internal void ReadBytes(byte[] buf, int offset, int length)
	{
		if ((position + length) <= bufAmountUsed)
		{
			Array.Copy(buffer, position, buf, offset, length);
			position += length;
		}
		else
		{
			while (!atEOF && (position + length) > bufAmountUsed)
			{
				Fill();
			}

			if ((position + length) > bufAmountUsed)
			{
				throw new System.IO.EndOfStreamException();
			}

			Array.Copy(buffer, position, buf, offset, length);
			position += length;
		}
	}

	internal byte ReadUInt8WithinBuffer()
	{
		if (position < bufAmountUsed)
		{
			return buffer[position++];
		}

		return ReadByteInternal();
	}

	internal short ReadInt16()
	{
		if (position + 1 < bufAmountUsed)
		{
			return (short)((buffer[position++] << 8) |
				(buffer[position++] & 0xff));
		}
		else
		{
			// Not enough bytes within the buffer
			return (short)((ReadByteInternal() << 8) | ReadByteInternal());
		}
	}

	internal int ReadUInt16()
	{
		if (position + 1 < bufAmountUsed)
		{
			return ((buffer[position++] & 0xff) << 8) |
				(buffer[position++] & 0xff);
		}
		else
		{
			// Not enough bytes within the buffer
			return (ReadByteInternal() << 8) | ReadByteInternal();
		}
	}

	internal int ReadInt32()
	{
		if (position + 3 < bufAmountUsed)
		{
			return (buffer[position++] << 24) |
				((buffer[position++] & 0xff) << 16) |
				((buffer[position++] & 0xff) << 8) |
				(buffer[position++] & 0xff);
		}
		else
		{
			// Not enough bytes within the buffer
			return (ReadByteInternal() << 24) | (ReadByteInternal() << 16) | (ReadByteInternal() << 8) | ReadByteInternal();
		}
	}

	internal long ReadUInt32()
	{
		if (position + 3 < bufAmountUsed)
		{
			return (0xFFFFFFFFL & ((buffer[position++] << 24) |
				((buffer[position++] & 0xff) << 16) |
				((buffer[position++] & 0xff) << 8) |
				(buffer[position++] & 0xff)));
		}
		else
		{
			// Not enough bytes within the buffer
			return (0xFFFFFFFFL & ((ReadByteInternal() << 24) |
				(ReadByteInternal() << 16) |
				(ReadByteInternal() << 8) |
				ReadByteInternal()));
		}
	}

	internal long ReadUInt64()
	{
		if (position + 7 < bufAmountUsed)
		{
			return (((long)buffer[position++] & 0xff) << 56) |
				(((long)buffer[position++] & 0xff) << 48) |
				(((long)buffer[position++] & 0xff) << 40) |
				(((long)buffer[position++] & 0xff) << 32) |
				(((long)buffer[position++] & 0xff) << 24) |
				(((long)buffer[position++] & 0xff) << 16) |
				(((long)buffer[position++] & 0xff) << 8) |
				(long)(buffer[position++] & 0xff);
		}
		else
		{
			// Not enough bytes within the buffer
			return (((long)ReadByteInternal() & 0xff) << 56) |
				(((long)ReadByteInternal() & 0xff) << 48) |
				(((long)ReadByteInternal() & 0xff) << 40) |
				(((long)ReadByteInternal() & 0xff) << 32) |
				(((long)ReadByteInternal() & 0xff) << 24) |
				(((long)ReadByteInternal() & 0xff) << 16) |
				(((long)ReadByteInternal() & 0xff) << 8) |
				((long)ReadByteInternal() & 0xff);
		}
	}

	internal float ReadSingle()
	{
		int ival;
		if (position + 3 < bufAmountUsed)
		{
			ival = (buffer[position++] << 24) |
				((buffer[position++] & 0xff) << 16) |
				((buffer[position++] & 0xff) << 8) |
				(buffer[position++] & 0xff);
		}
		else
		{
			// Not enough bytes within the buffer
			ival = (ReadByteInternal() << 24) | (ReadByteInternal() << 16) | (ReadByteInternal() << 8) | ReadByteInternal();
		}
		return BitConverter.ToSingle(BitConverter.GetBytes(ival), 0);
	}

	internal double ReadDouble()
	{
		long lval;
		if (position + 7 < bufAmountUsed)
		{
			lval = (((long)buffer[position++] & 0xff) << 56) |
				(((long)buffer[position++] & 0xff) << 48) |
				(((long)buffer[position++] & 0xff) << 40) |
				(((long)buffer[position++] & 0xff) << 32) |
				(((long)buffer[position++] & 0xff) << 24) |
				(((long)buffer[position++] & 0xff) << 16) |
				(((long)buffer[position++] & 0xff) << 8) |
				(long)(buffer[position++] & 0xff);
		}
		else
		{
			// Not enough bytes within the buffer
			lval = (((long)ReadByteInternal() << 56)
				| ((long)ReadByteInternal() << 48)
				| ((long)ReadByteInternal() << 40)
				| ((long)ReadByteInternal() << 32)
				| ((long)ReadByteInternal() << 24)
				| ((long)ReadByteInternal() << 16)
				| ((long)ReadByteInternal() << 8)
				| (long)ReadByteInternal());
		}
		return BitConverter.ToDouble(BitConverter.GetBytes(lval), 0);
	}

	internal int Skip(int n)
	{
		if (atEOF && (position + n) > bufAmountUsed)
		{
			throw new EndOfStreamException();
		}

		position += n;
		return n;
	}

	internal void Flush()
	{
	}
	internal void Write(byte b)
	{
		throw new IOException(StringResolver.Decode(-75565869));
	}
	internal void Write(int i)
	{
		throw new IOException(StringResolver.Decode(-75565869));
	}
	internal void WriteInt16(int i)
	{
		throw new IOException(StringResolver.Decode(-75565869));
	}
	internal void WriteCount(int i)
	{
		throw new IOException(StringResolver.Decode(-75565869));
	}
	internal void Write(long l)
	{
		throw new IOException(StringResolver.Decode(-75565869));
	}
	internal void Write(float f)
	{
		throw new IOException(StringResolver.Decode(-75565869));
	}
	internal void Write(double d)
	{
		throw new IOException(StringResolver.Decode(-75565869));
	}
}
