/*
 * Flate-compresses a byte array or a stream's full contents at the best compression level.
 */
using System.IO;

public sealed class DataCompressor : EmbeddedFile
{
	public static byte[] Compress(byte[] data)
	{
		FlateCodec codec = new FlateCodec(CompressionLevel2.Best);
		byte[] result = codec.Encode(data);
		return result;
	}

	public static byte[] CompressStream(Stream stream)
	{
		BinaryReader binaryReader = new BinaryReader(stream);
		FlateCodec codec = new FlateCodec(CompressionLevel2.Best);
		// Needs a stream that reports Length, and closing the reader also closes the stream.
		byte[] result = codec.Encode(binaryReader.ReadBytes((int)stream.Length));
		binaryReader.Close();
		return result;
	}
}
