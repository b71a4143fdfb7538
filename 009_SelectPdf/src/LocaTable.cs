/// <summary>
/// Loads a font's glyph offset table, with one entry per glyph plus one. Offsets are read as
/// doubled 16-bit values or as 32-bit values, depending on the head table's format. GetOffset
/// returns -1 for indexes out of range and for a glyph whose offset equals the next one, meaning
/// the glyph has no data.
/// </summary>
internal sealed class LocaTable : SymbolLayout
{
	private uint[] offsets;

	private int startPosition;

	private int width = 3;

	public LocaTable(OpenTypeFontReader a) : base(a)
	{
	}

	internal override int Width()
	{
		return width;
	}

	public uint[] Offsets()
	{
		return offsets;
	}

	public void Offsets(uint[] a)
	{
		offsets = a;
	}

	public long GetOffset(ushort a)
	{
		if (Offsets() == null)
		{
			return -1L;
		}
		if (a >= Offsets().Length)
		{
			return -1L;
		}
		if (a < Offsets().Length - 1 && Offsets()[a + 1] == Offsets()[a])
		{
			return -1L;
		}
		return (long)Offsets()[a];
	}

	public override void ApplyShape(ByteReader3 a)
	{
		startPosition = a.GetPosition();
		offsets = new uint[GetSource().MapCharacterToGlyph() + 1];
		a.SetPosition(startPosition);
		for (int i = 0; i < offsets.Length; i++)
		{
			if (GetSource().GetHeadTable().GetIndexToLocFormat() == 0)
			{
				// Format 0 stores half the offset, so a stored 0x0014 becomes 40.
				offsets[i] = a.ReadUInt16() * 2u;
			}
			else
			{
				offsets[i] = (uint)a.ReadUInt32AsULong();
			}
		}
	}
}
