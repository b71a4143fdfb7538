/*
 * Writes a KeyData to bytes and reads it back, storing the bytes in a dictionary under key 14. The
 * blob holds an int array followed by a byte array, both written through BinaryIO.
 */
using System;
using System.Collections;
using System.IO;

internal abstract class KeyBlobCodec
{
	public static void StoreKey(IDictionary values, KeyData key)
	{
		values[14] = KeyToBytes(key);
	}

	public static KeyData LoadKey(IDictionary values)
	{
		byte[] array = BinaryIO.TransferBytes(values, 14);
		if (array != null)
		{
			return BytesToKey(array);
		}
		return null;
	}

	public static byte[] KeyToBytes(KeyData key)
	{
		if (key == null)
		{
			throw new ArgumentNullException(StringTable.Get(-1703167610));
		}
		MemoryStream memoryStream = new MemoryStream();
		BinaryIO.TransferInt32(key.GetValues(), memoryStream);
		BinaryIO.TransferBytes(key.GetData(), memoryStream);
		return memoryStream.ToArray();
	}

	public static KeyData BytesToKey(byte[] data)
	{
		if (data == null)
		{
			throw new ArgumentNullException(StringTable.Get(-1703167597));
		}
		MemoryStream memoryStream = new MemoryStream(data, true);
		int num = BinaryIO.TransferInt32(memoryStream);
		// The length prefix must be even and at least 2, and half of it is the number of ints
		// read, so a prefix of 6 reads 3 ints.
		if (num < 2 || (num & 1) != 0)
		{
			throw new AlertException(50);
		}
		int[] array = BinaryIO.ReadInts(num / 2, memoryStream);
		byte[] array2 = BinaryIO.ReadBytes(memoryStream);
		StreamCloser.Close(memoryStream);
		return new KeyData(array, array2);
	}
}
