/*
 * Holds values read from a fixed-layout font header table. ApplyShape reads the fields in table
 * order, keeps resolution, tracking, a bounding box, a flag word and an offset, and discards the
 * rest. The reads must stay in this order because each one advances the reader. ApplyShape assigns
 * neither leading nor width.
 */
using System.Drawing;

internal sealed class HeaderRecord : SymbolLayout
{
	[System.Runtime.CompilerServices.SpecialName]
	internal override int Width()
	{
		return this.width;
	}

	public ushort GetResolution()
	{
		return this.resolution;
	}

	private void SetResolution(ushort a)
	{
		this.resolution = a;
	}

	public short GetLeading()
	{
		return this.leading;
	}

	private void SetLeading(short a)
	{
		this.leading = a;
	}

	public ushort GetTracking()
	{
		return this.tracking;
	}

	private void SetTracking(ushort a)
	{
		this.tracking = a;
	}

	public RectangleF GetBounds()
	{
		return this.bounds;
	}

	private void SetBounds(RectangleF a)
	{
		this.bounds = a;
	}

	public short GetOffset()
	{
		return this.offset;
	}

	private void SetOffset(short a)
	{
		this.offset = a;
	}

	public bool IsVisible()
	{
		return this.IsFlagSet(0);
	}

	public bool IsLocked()
	{
		return this.IsFlagSet(1);
	}

	private bool IsFlagSet(byte a)
	{
		// Tests bit a of the flag word. For example, flags 0x0003 makes both IsVisible (bit 0) and
		// IsLocked (bit 1) true.
		return (this.flags & 1 << a) != 0;
	}

	public override void ApplyShape(ByteReader3 a)
	{
		// Two fixed-point values and then two 32-bit values are read only to move past them.
		a.ReadFixed();
		a.ReadFixed();
		a.ReadUInt32AsULong();
		a.ReadUInt32AsULong();
		this.resolution = a.ReadUInt16();
		this.tracking = a.ReadUInt16();
		a.ReadInt64();
		a.ReadInt64();
		// Four signed 16-bit values become x, y, width and height of the RectangleF, in the order
		// they are read.
		this.bounds = new RectangleF((float)a.ReadInt16(), (float)a.ReadInt16(), (float)a.ReadInt16(), (float)a.ReadInt16());
		this.flags = a.ReadUInt16();
		a.ReadUInt16();
		// One 16-bit value is skipped before the offset and one after it, so the reader ends past
		// the whole record.
		a.ReadInt16();
		this.offset = a.ReadInt16();
		a.ReadInt16();
	}

	private ushort flags;

	private ushort resolution;

	private short leading;

	private ushort tracking;

	private int width;

	private RectangleF bounds;

	private short offset;
}
