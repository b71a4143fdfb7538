/// <summary>
/// Reads a big-endian 16-bit format code and builds the matching reader: 4 gives CmapSegmentTable,
/// 6 gives StartIndexedValues and any other code ByteLookupTable; each then loads from the same
/// reader, starting right after the code.
/// </summary>
internal abstract class Segment2
{
	private ushort mode;

	public abstract ushort Mode();
	public abstract ushort Mode(ushort p0);

	public abstract void Load(ByteReader3 p0);

	public static Segment2 Create(ByteReader3 wrapMode)
	{
		switch (wrapMode.ReadInt16BigEndian())
		{
		case 4:
		{
			CmapSegmentTable cmapSegmentTable = new CmapSegmentTable();
			cmapSegmentTable.Load(wrapMode);
			return cmapSegmentTable;
		}
		case 6:
		{
			StartIndexedValues startIndexedValues = new StartIndexedValues();
			startIndexedValues.Load(wrapMode);
			return startIndexedValues;
		}
		default:
		{
			ByteLookupTable byteLookupTable = new ByteLookupTable();
			byteLookupTable.Load(wrapMode);
			return byteLookupTable;
		}
		}
	}
}
