/*
 * Base for readers that decode numbers and strings from random-access bytes, leaving ReadByte and
 * ReadBytes to subclasses. Every multi-byte read is built from single ReadByte calls, and their
 * order depends on one flag. When the flag is set, the byte at the lowest offset is the most
 * significant; otherwise it is the least. The floating-point reads reuse the integer reads, and
 * the string reads use ReadBytes, optionally cut at the first zero byte.
 */
using System;
using System.Text;

internal abstract class BinaryReaderBase
{
	#region Fields

	/// <summary>
	/// True makes the byte at the lowest offset the most significant. IsLittleEndian returns and
	/// sets this same flag.
	/// </summary>
	private bool swapBytes;

	#endregion

	#region Constructor

	internal BinaryReaderBase(bool swapBytes)
	{
		this.swapBytes = swapBytes;
	}

	#endregion

	#region Properties

	internal bool IsLittleEndian()
	{
		return swapBytes;
	}

	internal void IsLittleEndian(bool value)
	{
		swapBytes = value;
	}

	#endregion

	#region Methods

	internal abstract BinaryReaderBase WithEndian(bool e);
	internal abstract BinaryReaderBase Offset(int p);

	internal abstract int Tell(int c);
	internal abstract byte ReadByte(int e);
	internal abstract byte[] ReadBytes(int z, int l);
	internal abstract bool Contains(int offset, int j);
	internal abstract long Size();

	/// <summary>
	/// Gets the signed byte at the specified index.
	/// </summary>
	/// <param name="offset">The offset.</param>
	/// <returns>The value at specified position.</returns>
	internal sbyte ReadSByte(int offset)
	{
		return (sbyte)this.ReadByte(offset);
	}

	/// <summary>
	/// Gets the unsigned at the specified index.
	/// </summary>
	/// <param name="offset">The offset.</param>
	/// <returns>The value at the specified position.</returns>
	internal ushort ReadUInt16(int offset)
	{
		// For bytes 0x12 0x34 at offset, the result is 0x1234 when swapBytes is set and 0x3412
		// otherwise.
		if (swapBytes)
			return (ushort)(ReadByte(offset) << 8 | ReadByte(offset + 1));
		return (ushort)(ReadByte(offset + 1) << 8 | ReadByte(offset));
	}

	/// <summary>
	/// Gets the short value at the specified index.
	/// </summary>
	/// <param name="offset">The offset.</param>
	/// <returns>The value at the specified position.</returns>
	internal short ReadInt16(int offset)
	{
		// The cast to short keeps the low 16 bits, so bytes 0xFF 0xFE read with swapBytes set give
		// -2.
		if (swapBytes)
			return (short)(ReadByte(offset) << 8 | ReadByte(offset + 1));
		return (short)(ReadByte(offset + 1) << 8 | ReadByte(offset));
	}

	/// <summary>
	/// Gets the 24 bit integer number at the specified index.
	/// </summary>
	/// <param name="offset">The offset.</param>
	/// <returns>The value at the specified position.</returns>
	internal int ReadInt24(int offset)
	{
		// No sign extension is applied, so the result is always between 0 and 0xFFFFFF.
		if (swapBytes)
			return ReadByte(offset) << 16 | this.ReadByte(offset + 1) << 8 | ReadByte(offset + 2);
		return ReadByte(offset + 2) << 16 | ReadByte(offset + 1) << 8 | ReadByte(offset);
	}

	/// <summary>
	/// Gets the unsigned int value at the specified index.
	/// </summary>
	/// <param name="offset">The offset.</param>
	/// <returns>The value at the specified position.</returns>
	internal uint ReadUInt32(int offset)
	{
		// In the first branch the shifts are done on int and may give a negative value, but the
		// cast to uint keeps the same bits. Both branches therefore yield the same pattern for the
		// same byte order.
		if (swapBytes)
			return (uint)(ReadByte(offset) << 24 | ReadByte(offset + 1) << 16 | ReadByte(offset + 2) << 8 | ReadByte(offset + 3));
		return (uint)ReadByte(offset + 3) << 24 | (uint)ReadByte(offset + 2) << 16 | (uint)ReadByte(offset + 1) << 8 | ReadByte(offset);
	}

	/// <summary>
	/// Gets the integer value at the specified index.
	/// </summary>
	/// <param name="offset">The offset.</param>
	/// <returns>The value at the specified position.</returns>
	internal int ReadInt32(int offset)
	{
		// A most significant byte of 0x80 or more gives a negative result, because the shift by 24
		// sets the sign bit.
		if (swapBytes)
			return ReadByte(offset) << 24 | ReadByte(offset + 1) << 16 | ReadByte(offset + 2) << 8 | ReadByte(offset + 3);
		return ReadByte(offset + 3) << 24 | ReadByte(offset + 2) << 16 | ReadByte(offset + 1) << 8 | ReadByte(offset);
	}

	/// <summary>
	/// Gets the long value at the specified index.
	/// </summary>
	/// <param name="offset">The offset.</param>
	/// <returns>The value at the specified position.</returns>
	internal long ReadInt64(int offset)
	{
		// Each byte is widened before shifting, so shifts of 32 or more keep their bits instead of
		// wrapping within an int.
		if (swapBytes)
			return (long)((ulong)ReadByte(offset) << 56 | (ulong)this.ReadByte(offset + 1) << 48 | (ulong)ReadByte(offset + 2) << 40 | (ulong)ReadByte(offset + 3) << 32
				| (ulong)ReadByte(offset + 4) << 24 | (ulong)ReadByte(offset + 5) << 16 | (ulong)ReadByte(offset + 6) << 8 | (ulong)ReadByte(offset + 7));
		return (long)ReadByte(offset + 7) << 56 | (long)ReadByte(offset + 6) << 48 | (long)ReadByte(offset + 5) << 40 | (long)ReadByte(offset + 4) << 32 |
			(long)ReadByte(offset + 3) << 24 | (long)ReadByte(offset + 2) << 16 | (long)ReadByte(offset + 1) << 8 | (long)ReadByte(offset);
	}

	/// <summary>
	/// Gets the float value at the specified index.
	/// </summary>
	/// <param name="offset">The offset.</param>
	/// <returns>The value at the specified position.</returns>
	internal float ReadSingle(int offset)
	{
		// Reinterprets the 32 bits as a float. GetBytes and ToSingle use the same machine byte
		// order, so the bit pattern passes through unchanged.
		return BitConverter.ToSingle(BitConverter.GetBytes(this.ReadUInt32(offset)), 0);
	}

	/// <summary>
	/// Gets the double value at the specified index.
	/// </summary>
	/// <param name="offset">The offset.</param>
	/// <returns>The value at the specified position.</returns>
	internal double ReadDouble(int offset)
	{
		// Reinterprets the 64-bit pattern from ReadInt64 as a double, with no numeric conversion.
		return BitConverter.Int64BitsToDouble(this.ReadInt64(offset));
	}

	/// <summary>
	/// Gets the string in the specifed offset and length.
	/// </summary>
	/// <param name="offset">The offset.</param>
	/// <param name="length">The length.</param>
	/// <param name="textEncoding">The text encoding to use.</param>
	/// <returns>The string at the specified position.</returns>
	internal string ReadString(int offset, int length, System.Text.Encoding textEncoding)
	{
		byte[] tempExpr = this.ReadBytes(offset, length);
		return textEncoding.GetString(tempExpr, 0, tempExpr.Length);
	}

	/// <summary>
	/// Gets the 0 terminated string in the specifed offset and length.
	/// </summary>
	/// <param name="offset">The beginnging of the string.</param>
	/// <param name="length">Number of bytes to convert.</param>
	/// <param name="textEncoding">The text encoding to use; UTF-8 when null.</param>
	/// <returns>The string at the specified position.</returns>
	internal string ReadStringOrDefault(int offset, int length, System.Text.Encoding textEncoding)
	{
		byte[] data = ReadNullTerminated(offset, length);
		return (textEncoding == null ? Encoding.UTF8 : textEncoding).GetString(data, 0, data.Length);
	}

	/// <summary>
	/// Gets the 0 terminated string in the specifed offset and length.
	/// </summary>
	/// <param name="offset">The beginnging of the string.</param>
	/// <param name="length">Number of bytes to convert.</param>
	/// <param name="textEncoding">The text encoding to use.</param>
	/// <returns>The string at the specified position.</returns>
	internal string ReadFixedString(int offset, int length, System.Text.Encoding textEncoding)
	{
		// Unlike ReadStringOrDefault, this method has no fallback, so textEncoding must not be
		// null.
		byte[] data = ReadNullTerminated(offset, length);
		return textEncoding.GetString(data, 0, data.Length);
	}

	/// <summary>
	/// Gets the byte array from the data, cut at the first 0 byte.
	/// </summary>
	/// <param name="offset">The offset.</param>
	/// <param name="length">The length.</param>
	/// <returns>The byte array from the data.</returns>
	internal byte[] ReadNullTerminated(int offset, int length)
	{
		byte[] tempBuffer = this.ReadBytes(offset, length);

		//Check for the 0 end.
		int index = 0;
		// Stops at the first zero byte. For bytes 41 42 00 43 and length 4, index ends at 2 and a
		// two-byte array is returned.
		for (; index < tempBuffer.Length && tempBuffer[index] != 0; index++)
		{ }

		//If no need to cut the buffer.
		if (index == length)
			return tempBuffer;

		// Reached when a zero was found or when ReadBytes returned fewer than length bytes. A zero
		// at the first position gives an empty array.
		byte[] buffer = new byte[index];
		if (index > 0)
			Array.Copy(tempBuffer, 0, buffer, 0, index);
		return buffer;
	}

	#endregion
}
