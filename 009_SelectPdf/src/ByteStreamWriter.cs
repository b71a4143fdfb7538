/*
 * Keeps the given array by reference and writes all of it to a stream in one call.
 */
using System.IO;

internal sealed class ByteStreamWriter
{
	private readonly byte[] data;

	internal ByteStreamWriter(byte[] bytes)
	{
		data = bytes;
	}

	internal void WriteTo(Stream stream)
	{
		stream.Write(data, 0, data.Length);
	}
}
