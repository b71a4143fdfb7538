/*
 * Holds a 16-bit flag word read from font data and exposes its low four bits as separate tests.
 * Read consumes three 16-bit header fields and builds a WeightMap only when the flag word's high
 * byte is zero; otherwise it skips the whole section by its declared length and returns null.
 * ReadLeaf reads just the flag word before the elements. Subclasses supply ComputeDelta, and
 * WriteTo emits only the flag word.
 */
using System;
using System.IO;
using System.Text;

internal abstract class StatusRegister : DocumentElement
{
    ushort value;

    public abstract short ComputeDelta(ushort first, ushort second);

    public ushort Flags()
    {
        return value;
    }

    void SetFlags(ushort value)
    {
        this.value = value;
    }

    public bool IsFirstFlagSet()
    {
        return IsFlagSet(0);
    }

    public bool IsSecondFlagSet()
    {
        return IsFlagSet(1);
    }

    public bool IsThirdFlagSet()
    {
        return IsFlagSet(2);
    }

    public bool IsFourthFlagSet()
    {
        return IsFlagSet(3);
    }

    internal static StatusRegister Read(FontBase2 font, BinaryPacketReader reader)
    {
        long start = reader.GetPosition();

        reader.ReadUInt16();
        ushort sectionLen = reader.ReadUInt16();
        ushort value = reader.ReadUInt16();

        // GetBytes follows machine byte order; on little-endian systems index 1 is the high byte,
        // so 0x0003 is accepted and 0x0103 is skipped.
        if (BitConverter.GetBytes(value)[1] == 0)
        {
            WeightMap section = new WeightMap(font);
            section.SetFlags(value);
            section.ReadFrom(reader);
            return section;
        }
        else
        {
            // The offset counts from the position before the header, so the section length
            // includes the three header fields.
            reader.Seek(start + sectionLen, SeekOrigin.Begin);
        }

        return null;
    }

    internal static StatusRegister ReadLeaf(FontBase2 font, BinaryPacketReader reader)
    {
        // Unlike Read, a rejected value leaves the reader just past the flag word and skips
        // nothing.
        ushort value = reader.ReadUInt16();
        if (BitConverter.GetBytes(value)[1] == 0)
        {
            WeightMap section = new WeightMap(font);
            section.SetFlags(value);
            section.ReadElements(reader);
            return section;
        }
        return null;
    }

    bool IsFlagSet(byte flag)
    {
        return BitUtility.TestBit(Flags(), flag);
    }

    internal override void WriteTo(BinarySerializer writer)
    {
        writer.WriteUInt16(Flags());
    }
}
