/*
 * Collects extension records in call order and packs them into an ExtensionSet. Each Add method
 * wraps its arguments in one record object, passes the leading bool through unchanged, and appends
 * the record to a single list without checking for repeated kinds. Build copies that list into a
 * Packet array in the same order. Build never clears the list, so records added afterwards also
 * appear in every later Build.
 */
using System;
using System.Collections;

internal sealed class RecordBuilder
{
	/// <summary>
	/// The list is untyped, and Build casts each entry to Packet, so an entry of any other type
	/// makes Build throw.
	/// </summary>
	private IList records = ListFactory.gjr();

	public void AddFlag(bool flag, bool flag2)
	{
		records.Add(new BooleanValue3(flag, flag2));
	}

	public void AddToggle(bool flag, bool flag2)
	{
		records.Add(new ToggleRecord(flag, flag2));
	}

	public void AddByte(bool flag, byte b)
	{
		records.Add(new ByteRecord(flag, b));
	}

	public void AddIntPair(bool flag, int i, int i2)
	{
		records.Add(new ByteHeader(flag, i, i2));
	}

	public void AddLong(bool flag, long l)
	{
		records.Add(new LongRecord(flag, l));
	}

	public void AddCounter(bool flag, long l)
	{
		records.Add(new BigEndianFieldCodec(flag, l));
	}

	public void AddDate(bool flag, DateTime dateTime)
	{
		records.Add(new TimestampCodec(flag, dateTime));
	}

	/// <summary>
	/// The three int-array methods all build a KeyTable and differ only in the ExtensionKind they
	/// give it.
	/// </summary>
	public void AddIntArray(bool flag, int[] iArray)
	{
		records.Add(new KeyTable(ExtensionKind.IntArray, flag, iArray));
	}

	public void AddIndexList(bool flag, int[] iArray)
	{
		records.Add(new KeyTable(ExtensionKind.IndexList, flag, iArray));
	}

	public void AddRangeList(bool flag, int[] iArray)
	{
		records.Add(new KeyTable(ExtensionKind.RangeList, flag, iArray));
	}

	public void AddInt(bool flag, int i)
	{
		records.Add(new IntRecord(flag, i));
	}

	public void AddText(bool flag, string text)
	{
		if (text == null)
			throw new ArgumentNullException(StringTable.qdu(-1703194423));

		records.Add(new Latin1Codec(flag, text));
	}

	public void AddBytes(bool flag, byte[] array)
	{
		if (array == null)
			throw new ArgumentNullException(StringTable.qdu(-1703194426));

		records.Add(new Latin1Codec(flag, false, array));
	}

	/// <summary>
	/// Keeps only the tail of the writer's bytes. It drops 3 leading bytes when the output is
	/// longer than 257 bytes and 2 otherwise. For example, 10 bytes give an 8-byte copy from offset
	/// 2, and 300 bytes give 297 bytes from offset 3.
	/// </summary>
	public void AddEncodedPayload(bool flag, DataWriter writer)
	{
		byte[] array = writer.ToBytes();
		byte[] array2;
		// Output shorter than 2 bytes gives a negative length here, and the allocation throws.
		if (array.Length - 1 > 256)
		{
			array2 = new byte[array.Length - 3];
		}
		else
		{
			array2 = new byte[array.Length - 2];
		}
		Array.Copy(array, array.Length - array2.Length, array2, 0, array2.Length);
		records.Add(new ByteArrayRecord(flag, false, array2));
	}

	public void AddSwitch(bool flag, bool flag2)
	{
		records.Add(new BooleanValue2(flag, flag2));
	}

	public void AddNamedFlag(bool flag, bool bl, string text, string text2)
	{
		records.Add(new NamedFlagRecord(flag, bl, text, text2));
	}

	public void AddTaggedValue(bool flag, RevocationReason reason, string text)
	{
		records.Add(new TaggedRecord(flag, reason, text));
	}

	public void AddKeyedBytes(bool flag, KeyAlgorithm algorithm, byte[] array)
	{
		records.Add(new KeyedBytesRecord(flag, ByteKind.ContextSpecific, algorithm, array));
	}

	public void AddDuration(bool flag, long l)
	{
		records.Add(new BigEndianCodec(flag, l));
	}

	public ExtensionSet Build()
	{
		Packet[] packets = new Packet[records.Count];
		for (int i = 0; i < records.Count; i++)
		{
			packets[i] = (Packet)records[i];
		}
		return new ExtensionSet(packets);
	}
}
