/// <summary>
/// Base for character-map subtables. ReadNode reads a ushort format number and builds the matching
/// table for format 0, 4 or 6, returning null for any other format.
/// </summary>
internal abstract class Node
{
	public abstract ushort __n09d1174f3d0a23d9dbedbd45();

	public abstract ushort __n09d1174f3d0a23d9dbedbd45(ushort value);

	public abstract void ReadBody(BinaryPacketReader reader);

	public abstract void __n09d1174f3d0a23d9dbedbd45(BinarySerializer writer);

	public abstract void ReadFrom(BinaryPacketReader reader);

	internal static Node ReadNode(BinaryPacketReader reader)
	{
		switch (reader.ReadUInt16())
		{
		case 0:
		{
			ByteMapTable byteMapTable = new ByteMapTable();
			byteMapTable.ReadBody(reader);
			return byteMapTable;
		}
		case 4:
		{
			GlyphSegmentMap glyphSegmentMap = new GlyphSegmentMap();
			glyphSegmentMap.ReadBody(reader);
			return glyphSegmentMap;
		}
		case 6:
		{
			UShortTable uShortTable = new UShortTable();
			uShortTable.ReadBody(reader);
			return uShortTable;
		}
		default:
			return null;
		}
	}

	/// <summary>
	/// Accepts only formats 0 and 4 and fills the table through ReadFrom instead of ReadBody. It
	/// returns null otherwise, including for format 6.
	/// </summary>
	internal static Node ReadNodeLenient(BinaryPacketReader reader)
	{
		switch (reader.ReadUInt16())
		{
		case 0:
		{
			ByteMapTable byteMapTable = new ByteMapTable();
			byteMapTable.ReadFrom(reader);
			return byteMapTable;
		}
		case 4:
		{
			GlyphSegmentMap glyphSegmentMap = new GlyphSegmentMap();
			glyphSegmentMap.ReadFrom(reader);
			return glyphSegmentMap;
		}
		default:
			return null;
		}
	}
}
