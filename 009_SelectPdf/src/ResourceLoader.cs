/*
 * Argument guards: each Validate or Check method returns its input unchanged, or throws a plain
 * Exception with a decoded message when the input is null. LoadBytes and ReadBytes turn a non-null
 * string into bytes through DrawingHelpers.EncodeStringBytes.
 */
using System;
using System.IO;

internal sealed class ResourceLoader : CodecBase
	{
		public string EmptyText()
		{
			return string.Empty;
		}

		public CompressionFormat DefaultFlags()
		{
			return CompressionFormat.None;
		}

		public byte[] ValidateBytes(byte[] data)
		{
			if (data == null)
			{
				throw new Exception(StringResolver.Decode(-75901179));
			}
			return data;
		}

		public Stream ValidateStream(Stream stream)
		{
			if (stream == null)
			{
				throw new Exception(StringResolver.Decode(-75901179));
			}
			return stream;
		}

		public byte[] LoadBytes(string text)
		{
			if (text == null)
			{
				throw new Exception(StringResolver.Decode(-75901179));
			}
			return DrawingHelpers.EncodeStringBytes(text);
		}

		/// <summary>
		/// Same as LoadBytes except for the message used when the string is null.
		/// </summary>
		public byte[] ReadBytes(string text)
		{
			if (text == null)
			{
				throw new Exception(StringResolver.Decode(-75902711));
			}
			return DrawingHelpers.EncodeStringBytes(text);
		}

		public byte[] CheckBytes(byte[] data)
		{
			if (data == null)
			{
				throw new Exception(StringResolver.Decode(-75901179));
			}
			return data;
		}

		public Stream CheckStream(Stream stream)
		{
			if (stream == null)
			{
				throw new Exception(StringResolver.Decode(-75901179));
			}
			return stream;
		}
	}
