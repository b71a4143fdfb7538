/*
 * Base for encoders whose subclasses turn a byte, a range or a final range into new arrays and
 * keep pending output behind GetBuffer. The virtual helpers copy that output into a caller's array
 * at an offset and return the number of bytes written. A null encode result counts as zero bytes.
 * Output that would run past the end of the target throws before anything from that step is
 * copied.
 */
using System;

internal abstract class BufferWriter2 : Transform2
{
	protected static readonly byte[] EmptyBytes = new byte[0];

	[System.Runtime.CompilerServices.SpecialName]
	public abstract string ReadToken();

	public abstract void SetFlag(bool p0, ByteSource2 p1);

	[System.Runtime.CompilerServices.SpecialName]
	public abstract int GetBlockSize();

	public abstract int Encode(int p0);

	public abstract int GetFinalSize(int p0);

	public abstract byte[] EncodeByte(byte p0);

	public abstract void Reset();

	public abstract byte[] EncodeRange(byte[] p0, int p1, int p2);

	public abstract byte[] GetBuffer();

	public abstract byte[] EncodeFinalRange(byte[] p0, int p1, int p2);

	/// <summary>
	/// Returns 0 without touching output when EncodeByte yields null.
	/// </summary>
	public virtual int EncodeInto(byte input, byte[] output, int outputOffset)
	{
		byte[] array = EncodeByte(input);
		if (array == null)
		{
			return 0;
		}
		if (outputOffset + array.Length > output.Length)
		{
			throw new Exception(StringResolver.Decode(-75587540));
		}
		array.CopyTo(output, outputOffset);
		return array.Length;
	}

	/// <summary>
	/// The whole-array overloads pass offset 0 and input.Length, so a null input throws
	/// NullReferenceException.
	/// </summary>
	public virtual byte[] EncodeBytes(byte[] input)
	{
		return this.EncodeRange(input, 0, input.Length);
	}

	public virtual int EncodeIntoBuffer(byte[] input, byte[] output, int outputOffset)
	{
		return this.EncodeIntoBufferRange(input, 0, input.Length, output, outputOffset);
	}

	public virtual int EncodeIntoBufferRange(byte[] input, int inputOffset, int length, byte[] output, int outputOffset)
	{
		byte[] array = EncodeRange(input, inputOffset, length);
		if (array == null)
		{
			return 0;
		}
		if (outputOffset + array.Length > output.Length)
		{
			throw new Exception(StringResolver.Decode(-75587540));
		}
		array.CopyTo(output, outputOffset);
		return array.Length;
	}

	public virtual byte[] EncodeFinal(byte[] input)
	{
		return this.EncodeFinalRange(input, 0, input.Length);
	}

	public virtual int EncodeAt(byte[] output, int outputOffset)
	{
		byte[] array = GetBuffer();
		if (outputOffset + array.Length > output.Length)
		{
			throw new Exception(StringResolver.Decode(-75587540));
		}
		array.CopyTo(output, outputOffset);
		return array.Length;
	}

	public virtual int EncodeFinalInto(byte[] input, byte[] output, int outputOffset)
	{
		return this.EncodeFinalIntoRange(input, 0, input.Length, output, outputOffset);
	}

	/// <summary>
	/// The range output is copied first and GetBuffer's bytes go right after it. For example, 3
	/// bytes at offset 10 put the buffer's 2 bytes at 13, and the method returns 5. If only the
	/// second copy overflows, the first has already been written.
	/// </summary>
	public virtual int EncodeFinalIntoRange(byte[] input, int inputOffset, int length, byte[] output, int outputOffset)
	{
		int num = 0;
		num += this.EncodeIntoBufferRange(input, inputOffset, length, output, outputOffset);
		return num + this.EncodeAt(output, outputOffset + num);
	}
}
