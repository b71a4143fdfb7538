/*
 * Reads a table of 16-bit offsets and parses each entry only when it is first requested. ReadFrom
 * reads a count, then that many offsets, and sizes an equal-length cache of null entries. GetEntry
 * loads a missing entry from the table's own start plus its offset, keeping it only if its leading
 * code passes TableSection.IsReservedCode. WriteTo writes the count, then each entry, loading any
 * that are still missing and writing KeyTable.ByteMask for those that fail to load.
 */
using System.IO;

internal sealed class LazyTable : DocumentElement
{
    private ushort[] offsets;

    private TableSection[] entries;

    /// <summary>
    /// Offsets are relative to this table, so offset 6 on a table at position 100 reads its code at
    /// absolute position 106.
    /// </summary>
    private TableSection LoadEntry(BinaryPacketReader reader, ushort offset)
    {
        reader.PushPosition();
        long position = Offset() + offset;
        reader.Seek(position, SeekOrigin.Begin);
        ushort code = reader.ReadUInt16();

        if (!TableSection.IsReservedCode(code))
        {
            reader.PopPosition();
            return null;
        }

        TableSection section = new TableSection(GetOwner(), code);
        section.SetOffset(position);
        section.ReadFrom(reader);
        reader.PopPosition();
        return section;
    }

    /// <summary>
    /// Needs ReadFrom to have run first, and index must be below the stored count; a null result is
    /// not cached, so a rejected entry is read again on each call.
    /// </summary>
    public TableSection GetEntry(ushort index)
    {
        if (this.entries[(int)index] == null && this.offsets != null)
        {
            this.entries[(int)index] = this.LoadEntry(this.GetSource(), this.offsets[(int)index]);
        }

        return this.entries[(int)index];
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        ushort count = reader.ReadUInt16();
        this.offsets = new ushort[(int)count];
        this.entries = new TableSection[(int)count];
        ushort i = 0;

        while ((int)i < (int)count)
        {
            this.offsets[(int)i] = reader.ReadUInt16();
            i += 1;
        }
    }

    internal override void WriteTo(BinarySerializer writer)
    {
        writer.WriteUInt16((ushort)this.offsets.Length);
        ushort i = 0;

        while ((int)i < this.offsets.Length)
        {
            TableSection section = this.GetEntry(i);

            if (section == null)
            {
                // The marker keeps one written item per slot, so the count written above still
                // matches.
                writer.WriteUInt16(KeyTable.ByteMask);
            }
            else
            {
                section.WriteTo(writer);
            }

            i += 1;
        }
    }

    /// <summary>
    /// Walks the entries in order: a code, then that section's elements unless the code is the
    /// marker; the sections only move the reader forward and are not kept, so entries stay null.
    /// </summary>
    internal override void ReadElements(BinaryPacketReader reader)
    {
        ushort count = reader.ReadUInt16();
        this.entries = new TableSection[(int)count];
        ushort i = 0;

        while ((int)i < (int)count)
        {
            ushort code = reader.ReadUInt16();

            if (code != KeyTable.ByteMask)
            {
                new TableSection(this.GetOwner(), code).ReadElements(reader);
            }

            i += 1;
        }
    }
}
