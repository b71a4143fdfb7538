/*
 * Reads a lookup directory whose header gives three 16-bit offsets, relative to this table's
 * start, to an encoding, a metrics and a location subtable. Each subtable is loaded on its first
 * lookup and then reused. WriteTo and ReadElements persist the three as one block: a presence byte
 * followed by the tables in a fixed order.
 */
using System.Runtime.CompilerServices;
using System.IO;

internal sealed class TableDirectory2 : NativeHandleBase
{

	private ushort encodingTableOffset;

	private ushort metricsTableOffset;

	private ushort locationTableOffset;

	private ResourceDirectory encodingTable;

	private LazyTable locationTable;

	private ResourceTable3 metricsTable;

	internal override uint GetHandle()
	{
		return KeyTable.HashKey011;
	}

	/// <summary>
	/// An offset of 0 leaves the new table unread. Otherwise it reads at this table's offset plus
	/// the given one, so 1000 plus 24 reads from 1024, and the source position is pushed and popped
	/// around the read so the caller's reading resumes where it was.
	/// </summary>
	private void LoadTable<T>(T table, ushort offset) where T : DocumentElement
	{
		if (offset != 0)
		{
			long num = this.Offset() + offset;
			table.zdy(num);
			this.GetSource().PushPosition();
			this.GetSource().Seek(num, SeekOrigin.Begin);
			table.ReadFrom(this.GetSource());
			this.GetSource().PopPosition();
		}
	}

	private void LoadEncodingTable()
	{
		this.encodingTable = new ResourceDirectory(this.GetOwner());
		this.LoadTable<ResourceDirectory>(this.encodingTable, this.encodingTableOffset);
	}

	private void LoadMetricsTable()
	{
		this.metricsTable = new ResourceTable3(this.GetOwner());
		this.LoadTable<ResourceTable3>(this.metricsTable, this.metricsTableOffset);
	}

	private void LoadLocationTable()
	{
		this.locationTable = new LazyTable(this.GetOwner());
		this.LoadTable<LazyTable>(this.locationTable, this.locationTableOffset);
	}

	public LazyObjectRef GetEncodingRecord(uint code)
	{
		LazyObjectRef result;
		if (this.encodingTable == null)
		{
			this.LoadEncodingTable();
			result = this.encodingTable.GetChild(code);
		}
		else
		{
			result = this.encodingTable.GetChild(code);
		}
		return result;
	}

	public VertexList GetGlyphMetrics(ushort glyph)
	{
		VertexList result;
		if (this.metricsTable == null)
		{
			this.LoadMetricsTable();
			result = this.metricsTable.GetItem(glyph);
		}
		else
		{
			result = this.metricsTable.GetItem(glyph);
		}
		return result;
	}

	public TableSection GetGlyphLocation(ushort glyph)
	{
		TableSection result;
		if (this.locationTable == null)
		{
			this.LoadLocationTable();
			result = this.locationTable.GetEntry(glyph);
		}
		else
		{
			result = this.locationTable.GetEntry(glyph);
		}
		return result;
	}

	/// <summary>
	/// The leading 32-bit fixed value is read only to move past it; the three offsets must be read
	/// in this order to match the layout.
	/// </summary>
	public override void ReadFrom(BinaryPacketReader reader)
	{
		reader.ReadFixed32();
		this.encodingTableOffset = reader.ReadUInt16();
		this.metricsTableOffset = reader.ReadUInt16();
		this.locationTableOffset = reader.ReadUInt16();
	}

	/// <summary>
	/// All three tables are reloaded from the source here, replacing any cached ones, so the source
	/// must still be readable when writing.
	/// </summary>
	internal override void WriteTo(BinarySerializer writer)
	{
		this.LoadEncodingTable();
		this.LoadMetricsTable();
		this.LoadLocationTable();
		checked
		{
			if (this.encodingTable == null || this.metricsTable == null || this.locationTable == null)
			{
				writer.WriteByte(0);
			}
			else
			{
				writer.WriteByte(1);
				this.encodingTable.WriteTo(writer);
				this.metricsTable.WriteTo(writer);
				this.locationTable.WriteTo(writer);
			}
		}
	}

	/// <summary>
	/// Must read the tables in the same order WriteTo wrote them; on a zero flag the fields keep
	/// their current values, and later lookups load from the source on demand.
	/// </summary>
	internal override void ReadElements(BinaryPacketReader reader)
	{
		checked
		{
			if (reader.ReadByte() > 0)
			{
				this.encodingTable = new ResourceDirectory(this.GetOwner());
				this.metricsTable = new ResourceTable3(this.GetOwner());
				this.locationTable = new LazyTable(this.GetOwner());
				this.encodingTable.ReadElements(reader);
				this.metricsTable.ReadElements(reader);
				this.locationTable.ReadElements(reader);
			}
		}
	}
}
