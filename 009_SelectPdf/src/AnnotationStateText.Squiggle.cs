/*
 * Reads a stream to its end and returns the bytes. It returns null for an unreadable stream and
 * rewinds a seekable stream first, so the result holds everything in the stream, not just the
 * bytes after its current position.
 */
using System.Collections.Generic;

internal static class StreamExtensions
{
	internal static byte[] ReadAllBytes(System.IO.Stream a)
	{
		if (!a.CanRead)
		{
			return null;
		}
		if (a.CanSeek)
		{
			a.Seek(0L, System.IO.SeekOrigin.Begin);
		}
		List<byte> list = new List<byte>();
		byte[] array = new byte[1024];
		int num;
		while ((num = a.Read(array, 0, 1024)) > 0)
		{
			for (int i = 0; i < num; i++)
			{
				list.Add(array[i]);
			}
		}
		return list.ToArray();
	}
}
