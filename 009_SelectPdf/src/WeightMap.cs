/*
 * Holds a signed adjustment for each ordered pair of 16-bit codes, nested by first code and filled
 * by ReadFrom or ReadElements; absent pairs give 0.
 */
using System.Collections.Generic;

internal sealed class WeightMap : StatusRegister
{
	private Dictionary<ushort, Dictionary<ushort, short>> pairTable;

	/// <summary>
	/// Order matters: with {5: {7: -40}}, (5,7) gives -40 but (7,5) and (5,8) give 0. pairTable is
	/// assigned only by the two readers, so one must run first.
	/// </summary>
	public override short ComputeDelta(ushort first, ushort second)
	{
		if (pairTable.TryGetValue(first, out Dictionary<ushort, short> value))
		{
			if (value.TryGetValue(second, out short value2))
			{
				return value2;
			}
		}
		return 0;
	}

	public override void ReadFrom(BinaryPacketReader reader)
	{
		ushort num = reader.ReadUInt16();
		pairTable = new Dictionary<ushort, Dictionary<ushort, short>>(num);
		// Three 16-bit values after the count are read and discarded.
		reader.ReadUInt16();
		reader.ReadUInt16();
		reader.ReadUInt16();
		for (int i = 0; i < num; i++)
		{
			ushort num2 = reader.ReadUInt16();
			Dictionary<ushort, short> dictionary;
			ushort num3 = reader.ReadUInt16();
			short value = reader.ReadInt16();
			// Records sharing a first code share one inner dictionary; a repeated pair keeps the
			// last value read.
			if (!pairTable.TryGetValue(num2, out dictionary))
			{
				dictionary = new Dictionary<ushort, short>();
				pairTable[num2] = dictionary;
			}
			dictionary[num3] = value;
		}
	}

	internal override void WriteTo(BinarySerializer writer)
	{
		base.WriteTo(writer);
		// Counts are cast to ushort, so only their low 16 bits are written.
		writer.WriteUInt16((ushort)pairTable.Count);
		foreach (ushort key in pairTable.Keys)
		{
			Dictionary<ushort, short> dictionary = pairTable[key];
			writer.WriteUInt16(key);
			writer.WriteUInt16((ushort)dictionary.Count);
			foreach (ushort key2 in dictionary.Keys)
			{
				writer.WriteUInt16(key2);
				writer.WriteInt16(dictionary[key2]);
			}
		}
	}

	internal override void ReadElements(BinaryPacketReader reader)
	{
		ushort num = reader.ReadUInt16();
		pairTable = new Dictionary<ushort, Dictionary<ushort, short>>(num);
		for (int i = 0; i < num; i++)
		{
			ushort num2 = reader.ReadUInt16();
			ushort num3 = reader.ReadUInt16();
			Dictionary<ushort, short> dictionary = new Dictionary<ushort, short>(num3);
			for (int j = 0; j < num3; j++)
			{
				ushort key = reader.ReadUInt16();
				dictionary[key] = reader.ReadInt16();
			}
			pairTable[num2] = dictionary;
		}
	}
}
