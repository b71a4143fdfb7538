/*
 * Implements the Flate filter: Encode compresses bytes, strings or streams through DeflateWriter,
 * and Decode decompresses through DeflateDecoder. Strings are converted with UTF-8 in both
 * directions. When DeflateDecoder throws one of two recognised messages, Decode either retries one
 * byte at a time or falls back to System.IO.Compression's DeflateStream, and returns whatever
 * output was recovered.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Text;

internal sealed class FlateCodec : IBlobStore
{
	private CompressionLevel2 compressionLevel;

	private static string filterName = bsg.FlateDecode.ToString();

	public FlateCodec()
	{
		compressionLevel = CompressionLevel2.Normal;
	}

	public FlateCodec(CompressionLevel2 level)
		: this()
	{
		compressionLevel = level;
	}

	public string Name()
	{
		return filterName;
	}

	public Alphabet Open()
	{
		return Alphabet.Zlib;
	}

	public Encoding GetEncoding()
	{
		return Encoding.UTF8;
	}

	public CompressionLevel2 GetCompressionLevel()
	{
		return compressionLevel;
	}

	public void SetCompressionLevel(CompressionLevel2 level)
	{
		if (compressionLevel != level)
		{
			compressionLevel = level;
		}
	}

	public byte[] Encode(byte[] data)
	{
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75525268));
		}
		byte[] result = null;
		using (MemoryStream stream = new MemoryStream(data))
		{
			using (Stream encoded = Encode(stream))
			{
				// Position is reset to 0 because the compressed stream is left positioned at its
				// end after writing.
				BinaryReader binaryReader = new BinaryReader(encoded)
				{
					BaseStream = { 
						Position = 0L
					}
				};
				result = binaryReader.ReadBytes((int)encoded.Length);
				binaryReader.Close();
			}
		}
		return result;
	}

	public Stream Encode(Stream data)
	{
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75525253));
		}
		MemoryStream memoryStream = new MemoryStream();
		CompressionLevel3 level = (CompressionLevel3)GetCompressionLevel();
		DeflateWriter writer = new DeflateWriter(memoryStream, level, false);
		byte[] buffer = null;
		// Inputs up to 90,000,000 bytes are read in a single buffer the size of the whole input,
		// while larger ones are read in quarter-size chunks. An empty input gives a zero-length
		// buffer, so the loop ends at once and only the final xne call writes output.
		buffer = ((data.Length <= 90000000) ? new byte[data.Length] : new byte[data.Length / 4]);
		data.Position = 0L;
		int read;
		while ((read = data.Read(buffer, 0, buffer.Length)) > 0)
		{
			writer.xne(buffer, 0, read, false);
		}
		// The parameterless xne call completes the compressed output after the last chunk.
		writer.xne();
		return memoryStream;
	}

	public byte[] Encode(string data)
	{
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75525258));
		}
		byte[] result = null;
		using (MemoryStream stream = new MemoryStream(GetEncoding().GetBytes(data)))
		{
			using (Stream encoded = Encode(stream))
			{
				result = PdfStream2.ReadAllBytes(encoded);
			}
		}
		return result;
	}

	public byte[] Decode(string data)
	{
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75525363));
		}
		byte[] result = null;
		using (MemoryStream stream = new MemoryStream(GetEncoding().GetBytes(data)))
		{
			using (Stream decoded = Decode(stream))
			{
				result = PdfStream2.ReadAllBytes(decoded);
			}
		}
		return result;
	}

	public byte[] Decode(byte[] data)
	{
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75525352));
		}
		// An empty input is returned as the same array instance without decoding.
		if (data.Length == 0)
		{
			return data;
		}
		byte[] result = null;
		using (MemoryStream stream = new MemoryStream(data))
		{
			using (Stream decoded = Decode(stream))
			{
				result = PdfStream2.ReadAllBytes(decoded);
			}
		}
		return result;
	}

	public Stream Decode(Stream data)
	{
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75525353));
		}
		MemoryStream memoryStream = new MemoryStream();
		// The 32-byte buffer bounds how much output is lost if decoding fails partway, because
		// failure restarts from the beginning.
		byte[] buffer = new byte[32];
		DeflateDecoder decoder = new DeflateDecoder(data);
		int read;
		try
		{
			while ((read = decoder.Read(buffer, 0, buffer.Length)) > 0)
			{
				memoryStream.Write(buffer, 0, read);
			}
			return memoryStream;
		}
		catch (Exception ex)
		{
			// Restarts from the beginning, reading one byte at a time. If it fails again, every
			// byte decoded before the failure is still returned.
			if (ex.Message == StringResolver.Decode(-75756579))
			{
				data.Position = 0L;
				decoder = new DeflateDecoder(data);
				buffer = new byte[1];
				memoryStream = new MemoryStream();
				try
				{
					while ((read = decoder.Read(buffer, 0, buffer.Length)) > 0)
					{
						memoryStream.Write(buffer, 0, read);
					}
					return memoryStream;
				}
				catch
				{
					return memoryStream;
				}
			}
			if (ex.Message == StringResolver.Decode(-75757377))
			{
				try
				{
					// The two bytes skipped are the zlib header, because DeflateStream reads raw
					// deflate data. leaveOpen keeps the caller's stream usable. Any failure
					// returns the partial output.
					data.Position = 0L;
					data.ReadByte();
					data.ReadByte();
					using (DeflateStream deflateStream = new DeflateStream(data, CompressionMode.Decompress, leaveOpen: true))
					{
						buffer = new byte[4096];
						memoryStream = new MemoryStream();
						int count;
						while ((count = deflateStream.Read(buffer, 0, 4096)) > 0)
						{
							memoryStream.Write(buffer, 0, count);
						}
					}
					return memoryStream;
				}
				catch
				{
					return memoryStream;
				}
			}
			throw;
		}
	}
}
