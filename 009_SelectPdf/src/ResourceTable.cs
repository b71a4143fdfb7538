/*
 * Reads a table of entries matched by width and height from OpenType font data, and loads each
 * entry's segment on demand, caching it per entry. ApplyShape must run first, because it creates
 * the entry array and the cache.
 */
using System.Collections.Generic;

internal sealed class ResourceTable : SymbolLayout
{
	public ResourceTable(OpenTypeFontReader reader) : base(reader)
	{
	}

	internal override int Width()
	{
		return this.width;
	}

	public override void ApplyShape(ByteReader3 reader)
	{
		// The first 16-bit value is skipped; the second gives the entry count.
		reader.ReadUInt16();
		this.count = reader.ReadUInt16();
		this.Entries = new Dimensions2[(int)this.count];
		this.cache = new Dictionary<Dimensions2, Segment2>((int)this.count);
		for (int i = 0; i < (int)this.count; i++)
		{
			Dimensions2 entry = new Dimensions2();
			entry.ReadFrom(reader);
			this.Entries[i] = entry;
		}
	}

	public Segment2 FindEntry(ushort width, ushort height)
	{
		Dimensions2 entry = null;
		for (int i = 0; i < (int)this.count; i++)
		{
			// There is no break, so when several entries match, the last one is used.
			if (this.Entries[i].GetWidth() == width && this.Entries[i].GetHeight() == height)
			{
				entry = this.Entries[i];
			}
		}
		if (entry == null)
		{
			return null;
		}
		return this.LoadEntry(entry, this.CreateShape());
	}

	public Segment2 LoadEntry(Dimensions2 entry, ByteReader3 reader)
	{
		Segment2 segment;
		if (!this.cache.TryGetValue(entry, out segment))
		{
			// The segment starts at the entry's length value plus this table's index.
			reader.SetPosition((int)entry.GetLength() + this.GetIndex());
			segment = Segment2.Create(reader);
			this.cache[entry] = segment;
		}
		return segment;
	}

	public Dimensions2[] Entries;

	private Dictionary<Dimensions2, Segment2> cache;

	private ushort count;

	private int width = 2;
}
