/*
 * Builds a byte buffer in memory. Multi-byte integers are written most significant byte first, and
 * strings as a one-byte length followed by their UTF-8 bytes.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;

internal sealed class BinarySerializer : IDisposable
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private readonly BinaryWriter writer;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private readonly Stream stream;

	public BinarySerializer()
	{
		this.stream = new MemoryStream();
		this.writer = new BinaryWriter(this.stream);
	}

	/// <summary>
	/// BitConverter gives bytes in machine order, least significant first on the usual platforms,
	/// so emitting them from last to first gives big-endian output: 0x1234 becomes 0x12, 0x34.
	/// </summary>
	private void WriteReversed(byte[] bytes, int count)
	{
		for (int num = count - 1; num >= 0; num--)
		{
			this.WriteByte(bytes[num]);
		}
	}

	public void WriteByte(byte value)
	{
		this.writer.Write(value);
	}

	public void WriteSByte(sbyte value)
	{
		this.WriteByte((byte)value);
	}

	public void WriteUInt16(ushort value)
	{
		this.WriteReversed(BitConverter.GetBytes(value), 2);
	}

	public void WriteInt16(short value)
	{
		this.WriteReversed(BitConverter.GetBytes(value), 2);
	}

	public void WriteUInt32(uint value)
	{
		this.WriteReversed(BitConverter.GetBytes(value), 4);
	}

	public void WriteInt32(int value)
	{
		this.WriteReversed(BitConverter.GetBytes(value), 4);
	}

	/// <summary>
	/// The length prefix holds the byte count modulo 256: a 300-byte string is prefixed with 44,
	/// and all 300 bytes still follow.
	/// </summary>
	public void WriteString(string value)
	{
		byte[] bytes = Encoding.UTF8.GetBytes(value);
		this.WriteByte((byte)bytes.Length);
		for (int i = 0; i < bytes.Length; i++)
		{
			this.WriteByte(bytes[i]);
		}
	}

	public byte[] ToArray()
	{
		return StreamExtensions.ReadAllBytes(this.stream);
	}

	public void Dispose()
	{
		// Flushes before closing so that buffered bytes reach the stream first.
		this.writer.Flush();
		this.stream.Close();
		this.writer.Close();
	}
}
