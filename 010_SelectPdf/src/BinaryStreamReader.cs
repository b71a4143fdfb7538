/*
 * Reads little-endian values from a stream, adding each read's size to position before reading, so
 * GetPosition counts the requested bytes. ReadUInt16 and ReadInt32 return 0 when the first byte is
 * missing.
 */
using System.IO;

internal sealed class BinaryStreamReader
{
	internal Stream stream;
	internal int position;

	public BinaryStreamReader(Stream st)
	{
		stream = st;
	}

	public int ReadUInt16()
	{
		position += 2;
		int ch1 = Extensions.ReadByte(stream);
		if (ch1 < 0)
			return 0;
		// Low byte first: 0x34 then 0x12 gives 0x1234.
		return ch1 + (Extensions.ReadByte(stream) << 8) & 65535;
	}

	public int ReadInt16()
	{
		int v = ReadUInt16();
		// Maps 32768 to 65535 onto negatives, e.g. 65535 becomes -1.
		if (v > 32767)
			v -= 65536;
		return v;
	}

	public int ReadInt32()
	{
		position += 4;
		int ch1 = Extensions.ReadByte(stream);
		if (ch1 < 0)
			return 0;
		int ch2 = Extensions.ReadByte(stream) << 8;
		int ch3 = Extensions.ReadByte(stream) << 16;
		return ch1 + ch2 + ch3 + (Extensions.ReadByte(stream) << 24);
	}

	public int ReadByte()
	{
		++position;
		return Extensions.ReadByte(stream) & 0xff;
	}

	public void Skip(int count)
	{
		position += count;
		StreamCopier.rye(this.stream, (long)count);
	}

	public int GetPosition()
	{
		return position;
	}

	public ColorValue2 ReadHeader()
	{
		int red = ReadByte();
		int green = ReadByte();
		int blue = ReadByte();

		// The fourth byte is read and discarded.
		ReadByte();

		RgbColor bb = new RgbColor(red, green, blue);

		return bb;
	}
}
