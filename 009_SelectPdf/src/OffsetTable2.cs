/// <summary>
/// Reads GlyphCount()+1 glyph offsets, doubling each 16-bit value when the header's IndexFormat()
/// is 0 (50 becomes 100) and reading 32-bit values otherwise. GetOffset returns -1 when the table
/// is unread, the index is out of range, or an offset equals the next one.
/// </summary>
internal sealed class OffsetTable2 : NativeHandleBase
{
	private uint[] _offsets;

	[System.Runtime.CompilerServices.SpecialName]
	internal override uint GetHandle()
	{
		return KeyTable.HashKey006;
	}

	public long GetOffset(ushort index)
	{
		if (_offsets == null || index >= _offsets.Length || (index < _offsets.Length - 1 && _offsets[index + 1] == _offsets[index]))
		{
			return -1L;
		}
		return _offsets[index];
	}

	public override void ReadFrom(BinaryPacketReader reader)
	{
		_offsets = new uint[GetOwner().GlyphCount() + 1];
		for (int i = 0; i < _offsets.Length; i++)
		{
			if (GetOwner().Header().IndexFormat() == 0)
			{
				_offsets[i] = 2u * reader.ReadUInt16();
			}
			else
			{
				_offsets[i] = reader.ReadUInt32();
			}
		}
	}
}
