/// <summary>
/// Holds per-index pairs read as Position records, plus a tail of extra signed values, with both
/// counts taken from the owner; lookups clamp or return zero instead of throwing for most
/// out-of-range indices.
/// </summary>
internal sealed class ChannelTable : NativeHandleBase
{
	private Position[] positions;

	private short[] extraValues;

	internal override uint GetHandle()
	{
		return KeyTable.HashKey009;
	}

	public ushort GetPrimaryValue(int index)
	{
		if (positions == null)
		{
			return 0;
		}
		if (index < positions.Length)
		{
			return positions[index].X();
		}
		// An index past the stored entries reuses the last entry's X value.
		return positions[positions.Length - 1].X();
	}

	public short GetValue(int index)
	{
		if (positions == null || index < 0)
		{
			return 0;
		}
		if (index >= this.positions.Length)
		{
			// Indices beyond the pairs address the extra values; for example, with 3 pairs, index
			// 4 reads extraValues[1].
			int extraIndex = index - this.positions.Length;
			if (this.extraValues == null || extraIndex >= this.extraValues.Length)
			{
				return 0;
			}
			return this.extraValues[extraIndex];
		}
		return positions[index].Y();
	}

	public override void ReadFrom(BinaryPacketReader reader)
	{
		positions = new Position[(int)GetOwner().iat()];
		for (int i = 0; i < positions.Length; i++)
		{
			Position position = new Position();
			position.ReadFrom(reader);
			positions[i] = position;
		}
		long extraCount = (long)GetOwner().__nb41fb9545bd08a013df60442() - (long)GetOwner().iat();
		// A total smaller than the pair count, or too large for an array, yields no extra values.
		if (extraCount < 0 || extraCount > int.MaxValue)
		{
			extraCount = 0;
		}
		extraValues = new short[(int)extraCount];
		for (int j = 0; j < extraValues.Length; j++)
		{
			extraValues[j] = reader.ReadInt16();
		}
	}

	internal override void WriteTo(BinarySerializer writer)
	{
		for (int i = 0; i < positions.Length; i++)
		{
			positions[i].WriteTo(writer);
		}
	}

	internal override void ReadElements(BinaryPacketReader reader)
	{
		// Reads the pairs alone, leaving any previously read extra values in place.
		positions = new Position[(int)GetOwner().iat()];
		for (int i = 0; i < GetOwner().iat(); i++)
		{
			Position position = new Position();
			position.ReadFrom(reader);
			positions[i] = position;
		}
	}
}
