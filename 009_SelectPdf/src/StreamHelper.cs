/*
 * Reads a stream's entire content into a byte array, rewinding it first when the stream is
 * seekable.
 */
using System.Collections.Generic;
using System.IO;

internal static class StreamHelper
	{
		internal static byte[] ReadAllBytes(Stream stream)
		{
			// An unreadable stream gives null rather than an exception, so callers must check the
			// result.
			if (!stream.CanRead)
			{
				return null;
			}
			if (stream.CanSeek)
			{
				stream.Seek(0L, SeekOrigin.Begin);
			}
			// Bytes are gathered 1024 at a time; a stream that cannot seek yields only what
			// remains from its current position.
			List<byte> list = new List<byte>();
			byte[] array = new byte[1024];
			int count;
			while ((count = stream.Read(array, 0, 1024)) > 0)
			{
				for (int i = 0; i < count; i++)
				{
					list.Add(array[i]);
				}
			}
			return list.ToArray();
		}
	}
