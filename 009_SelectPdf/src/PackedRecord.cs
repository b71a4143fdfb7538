/*
 * Holds a fixed-layout binary record. ReadFrom walks the whole record in a set order, keeping the
 * level, count, bounds, flags and priority and reading past the other fields. WriteTo and
 * ReadElements carry only the count.
 */
using System.Security.Cryptography;

internal sealed class PackedRecord : NativeHandleBase
{
    ushort flags;
    ushort level;
    short offset;
    ushort count;
    DoubleRect bounds;
    short priority;

    internal override uint GetHandle() { return KeyTable.HashKey007; }
    public ushort GetLevel() { return level; }
    void SetLevel(ushort value) { this.level = value; }
    public short GetOffset() { return offset; }
    void SetOffset(short value) { this.offset = value; }
    public ushort GetCount() { return count; }
    void SetCount(ushort value) { this.count = value; }
    public DoubleRect GetBounds() { return bounds; }
    void SetBounds(DoubleRect value) { this.bounds = value; }
    public short GetPriority() { return priority; }
    void SetPriority(short value) { this.priority = value; }

    public bool IsHidden() { return HasFlag(0); }
    public bool IsLocked() { return HasFlag(1); }
    /// <summary>
    /// Tests one bit of the stored flags, so bit 0 answers IsHidden and bit 1 answers IsLocked; for
    /// example, flags 0x0003 make both true and 0x0002 makes only IsLocked true.
    /// </summary>
    bool HasFlag(byte bit) { return (this.flags & (0x1 << bit)) != 0; }

    /// <summary>
    /// Every read advances the reader, so the discarded reads must stay in place and in this order
    /// or all later fields land at the wrong offsets.
    /// </summary>
    public override void ReadFrom(BinaryPacketReader reader)
    {
        reader.ReadFixed32();
        reader.ReadFixed32();
        reader.ReadUInt32();
        reader.ReadUInt32();
        SetLevel(reader.ReadUInt16());
        SetCount(reader.ReadUInt16());
        reader.ReadInt64();
        reader.ReadInt64();
        // C# evaluates arguments left to right, so the four Int16 reads fill the first point's two
        // coordinates and then the second point's.
        SetBounds(new DoubleRect(new PointD(reader.ReadInt16(), reader.ReadInt16()), new PointD(reader.ReadInt16(), reader.ReadInt16())));
        this.flags = reader.ReadUInt16();
        reader.ReadUInt16();
        reader.ReadInt16();
        SetPriority(reader.ReadInt16());
        reader.ReadInt16();
    }

    /// <summary>
    /// Only the count is written, matching ReadElements, which reads nothing but the count back.
    /// </summary>
    internal override void WriteTo(BinarySerializer writer)
    {
        writer.WriteUInt16(GetCount());
    }

    internal override void ReadElements(BinaryPacketReader reader)
    {
        SetCount(reader.ReadUInt16());
    }
}
