/*
 * Opens a literal-data packet over an output stream and writes its header: a format byte, a
 * filename-length byte, the filename bytes, and a four-byte big-endian time divided by 1000. Only
 * one packet can be open at a time, and Close finishes it so the next can be opened.
 */
using System;
using System.IO;

internal sealed class LiteralWriter : IResettable
{
	private ByteWriter2 output;

	private bool oldFormat;

	public LiteralWriter(bool useOldFormat)
	{
		oldFormat = useOldFormat;
	}

	private void WriteHeader(ByteWriter2 literalOStream, char fileModeValue, byte[] encodedFilename, long modificationTime)
	{
		literalOStream.qeg(new byte[2]
		{
			(byte)fileModeValue,
			(byte)encodedFilename.Length
		});
		literalOStream.qeg(encodedFilename);
		long num = modificationTime / 1000;
		literalOStream.qeg(new byte[4]
		{
			(byte)(num >> 24),
			(byte)(num >> 16),
			(byte)(num >> 8),
			(byte)num
		});
	}

	public Stream OpenFromNamed(Stream outputStream, char format, string filename, long length, DateTime modificationTime)
	{
		if (output != null)
		{
			throw new InvalidOperationException(StringTable.qdu(-1703238348));
		}
		if (outputStream == null)
		{
			throw new ArgumentNullException(StringTable.qdu(-1703236955));
		}
		long num = RandomSource.nyp(modificationTime);
		byte[] bytes = TextEncoding.rxr(filename);
		// The declared length covers the header too: 2 bytes, plus the name, plus 4. A 100-byte
		// body with a 5-byte encoded name gives 111.
		output = new ByteWriter2(outputStream, KeyMaterial.LiteralData, length + 2 + bytes.Length + 4, oldFormat);
		WriteHeader(output, format, bytes, num);
		return new OwnedStreamWrapper(this, output);
	}

	public Stream OpenFromTimed(Stream outputStream, char format, string filename, DateTime modificationTime, byte[] buffer)
	{
		if (output != null)
		{
			throw new InvalidOperationException(StringTable.qdu(-1703238348));
		}
		if (outputStream == null)
		{
			throw new ArgumentNullException(StringTable.qdu(-1703236942));
		}
		long num = RandomSource.nyp(modificationTime);
		byte[] bytes = TextEncoding.rxr(filename);
		// This form hands ByteWriter2 the caller's buffer instead of a total length.
		output = new ByteWriter2(outputStream, KeyMaterial.LiteralData, buffer);
		WriteHeader(output, format, bytes, num);
		return new OwnedStreamWrapper(this, output);
	}

	public Stream OpenFromFile(Stream outputStream, char format, FileInfo file)
	{
		return OpenFromNamed(outputStream, format, file.Name, file.Length, file.LastWriteTime);
	}

	public void Close()
	{
		// Calls heb and then Flush, then clears output so another Open may follow. A second Close
		// does nothing.
		if (output != null)
		{
			output.heb();
			output.Flush();
			output = null;
		}
	}
}
