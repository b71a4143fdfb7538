/*
 * Holds a 256-entry byte map read from a binary stream and maps an index to its byte.
 */
using System;

internal sealed class ByteMapTable : Node
{
    private byte[] map;

    public override ushort Length
    {
        get
        {
            throw new NotSupportedException();
        }
    }

    public override ushort Map(ushort index)
    {
        // Indexes past the end map to 0; the table must be read first, since map is null until
        // ReadBody or ReadFrom runs.
        if (index >= 0 && index < this.map.Length)
            return this.map[index];
        else
            return 0;
    }

    public override void ReadBody(BinaryPacketReader reader)
    {
        // Two 16-bit header values are read and discarded before the 256 bytes, whereas ReadFrom
        // reads the bytes with no header.
        reader.ReadUInt16();
        reader.ReadUInt16();
        this.map = new byte[256];
        for (int i = 0; i < 256; i++)
            this.map[i] = reader.ReadByte();
    }

    public override void Write(BinarySerializer writer)
    {
        writer.WriteUInt16((ushort)0);
        for (int i = 0; i < 256; i++)
            writer.WriteByte(this.map[i]);
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        this.map = new byte[256];
        for (int i = 0; i < 256; i++)
            this.map[i] = reader.ReadByte();
    }
}
