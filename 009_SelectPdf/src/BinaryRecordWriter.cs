/*
 * Writes little-endian headers and fixed-size record tables into an in-memory buffer; AddRecord
 * collects records in the records list, which can then be passed to WriteRecords.
 */
using System.Collections.Generic;
using System.IO;

internal sealed class BinaryRecordWriter
{
	internal MemoryStream buffer;

	internal FileHeader2 header;

	internal Record2 currentRecord = new Record2();

	internal List<Record2> records = new List<Record2>();

	public BinaryRecordWriter()
	{
		buffer = new MemoryStream();
	}

	internal void AddRecord(int start, int count, Tag type, TiffFieldType name)
	{
		Record2 record = new Record2();
		record.abeh = start;
		record.abei = (uint)count;
		record.abef = type;
		record.abeg = name;
		records.Add(record);
	}

	internal void WriteHeader(FileHeader2 selector)
	{
		Write(selector.artg);
		Write(selector.arth);
		Write((int)selector.arti);
	}

	internal void WriteRecords(List<Record2> plcEntries)
	{
		// Each record takes 12 bytes (two 16-bit codes, the start and the count), after a 16-bit
		// count and before a 4-byte zero, so three records produce 42 bytes; a count above 32767
		// wraps in the cast.
		int count = plcEntries.Count;
		Write((short)count);
		for (int i = 0; i < count; i++)
		{
			Write((short)plcEntries[i].abef);
			Write((short)plcEntries[i].abeg);
			Write(plcEntries[i].abeh);
			Write((int)plcEntries[i].abei);
		}
		Write(0);
	}

	private void Write(short val)
	{
		byte[] array = new byte[2];
		array[0] = (byte)val;
		array[1] = (byte)(val >> 8);
		buffer.Write(array, 0, 2);
	}

	private void Write(int val)
	{
		byte[] array = new byte[4];
		array[0] = (byte)val;
		array[1] = (byte)(val >> 8);
		array[2] = (byte)(val >> 16);
		array[3] = (byte)(val >> 24);
		buffer.Write(array, 0, 4);
	}
}
