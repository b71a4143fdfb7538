/*
 * Reads one outline record header from a font's sequential source. A signed 16-bit value picks the
 * record class and is kept as the depth, and four more 16-bit values form the bounding rectangle.
 * The chosen subclass then reads its own body through ReadFrom.
 */
using System.Drawing;

internal class LayoutItem : NativeHandleBase
  {
    private readonly ushort ordinal;
    private short depth;
    private Rectangle bounds;

    public LayoutItem(FontBase2 a, ushort c)
      : base(a)
    {
      this.ordinal = c;
      this.SetBounds((Rectangle) DoubleRect.Empty());
    }

    internal override uint GetHandle() => KeyTable.HashKey004;

    internal short GetDepth() => this.depth;

    internal void SetDepth(short a) => this.depth = a;

    public ushort GetOrdinal() => this.ordinal;

    public Rectangle GetBounds() => this.bounds;

    public void SetBounds(Rectangle a) => this.bounds = a;

    public static LayoutItem Create(FontBase2 a, ushort c)
    {
      short num = a.GetSource().ReadInt16();
      LayoutItem item;
      // Zero gives a base item, a positive value gives CoordinateSetDecoder, and a negative one
      // gives RowTransformSource.
      if (num == (short) 0)
        item = new LayoutItem(a, c);
      else if (num > (short) 0)
        item = new CoordinateSetDecoder(a, c);
      else
        item = new RowTransformSource(a, c);
      item.SetDepth(num);
      // C# evaluates arguments left to right, so the four reads become the first point's x and y,
      // then the second point's x and y, in source order.
      item.SetBounds((Rectangle) new DoubleRect(new PointD(a.GetSource().ReadInt16(), a.GetSource().ReadInt16()), new PointD(a.GetSource().ReadInt16(), a.GetSource().ReadInt16())));
      // This must come last, because the subclass continues reading from the position after the
      // header; the base version reads nothing.
      item.ReadFrom(a.GetSource());
      return item;
    }

    public override void ReadFrom(BinaryPacketReader a)
    {
    }
  }
