/*
 * Reads big-endian font values from a byte buffer: multi-byte integers are read through
 * ReadBytesReversed so that BitConverter's host-order decoding sees them in the right order, and
 * fixed-point and string formats are built from those reads.
 */
using System;
using System.Text;

internal sealed class BinaryPacketReader : BufferReaderBase
{
	public sbyte ReadSByte()
	{
		return (sbyte)ReadByte();
	}

	public ushort ReadUInt16()
	{
		byte[] array = new byte[2];
		ReadBytesReversed(array, 2);
		return BitConverter.ToUInt16(array, 0);
	}

	public short ReadInt16()
	{
		byte[] array = new byte[2];
		ReadBytesReversed(array, 2);
		return BitConverter.ToInt16(array, 0);
	}

	public uint ReadUInt32()
	{
		byte[] array = new byte[4];
		ReadBytesReversed(array, 4);
		return BitConverter.ToUInt32(array, 0);
	}

	public int ReadInt32()
	{
		byte[] array = new byte[4];
		ReadBytesReversed(array, 4);
		return BitConverter.ToInt32(array, 0);
	}

	public long ReadInt64()
	{
		byte[] array = new byte[8];
		ReadBytesReversed(array, 8);
		return BitConverter.ToInt64(array, 0);
	}

	/// <summary>
	/// A signed 16-bit integer part plus an unsigned 16-bit fraction over 65536. For example, 1 and
	/// 32768 give 1.5, and -1 and 32768 give -0.5.
	/// </summary>
	public float ReadFixed32()
	{
		return (float)ReadInt16() + (float)ReadUInt16() / 65536f;
	}

	/// <summary>
	/// 2.14 fixed point: 16384 gives 1.0 and -16384 gives -1.0.
	/// </summary>
	public float ReadF2Dot14()
	{
		return (float)ReadInt16() / 16384f;
	}

	/// <summary>
	/// A one-byte length prefix limits the string to 255 UTF-8 bytes, and a zero length returns an
	/// empty string.
	/// </summary>
	public string ReadString()
	{
		byte length = ReadByte();
		byte[] array = new byte[(int)length];
		for (int i = 0; i < (int)length; i++)
		{
			array[i] = ReadByte();
		}
		return Encoding.UTF8.GetString(array, 0, array.Length);
	}
}
