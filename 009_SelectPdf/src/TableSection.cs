/*
 * Reads and writes a font table whose records are found either through a list of offsets or one
 * after another in the data. ReadFrom reads only the offsets, and Elements later seeks to each
 * offset to read the records on first use. ReadElements reads the records sequentially instead.
 * WriteTo always writes the records inline after a header. Apply passes a value through every
 * record in table order.
 */
using System.Collections.Generic;
using System.IO;

// Font table made of a list of records, each located by an offset from the start of the table.
internal sealed class TableSection : DocumentElement
{
    /// <summary>
    /// Each offset is relative to the table's own start and is filled by ReadFrom.
    /// </summary>
    private ushort[] offsets;
    private RecordFactory2[] elements;
    private ushort identifier;
    private ushort revision;

    public TableSection(FontBase2 a, ushort c)
        : base(a)
    {
        SetIdentifier(c);
    }

    public ushort Identifier() => identifier;

    private void SetIdentifier(ushort a) => identifier = a;

    public ushort Revision() => revision;

    private void SetRevision(ushort a) => revision = a;

    public IEnumerable<RecordFactory2> Elements()
    {
        // Records are read lazily once and then cached; this needs offsets from ReadFrom unless
        // ReadElements already filled the array.
        if (elements == null)
        {
            elements = new RecordFactory2[offsets.Length];
            for (int i = 0; i < offsets.Length; i++)
            {
                elements[i] = ReadElementAt(GetSource(), offsets[i]);
            }
        }

        return elements;
    }

    internal static bool IsReservedCode(ushort a)
    {
        switch (a)
        {
            case (ushort)1:
            case (ushort)2:
                return true;
            default:
                if (a != (ushort)4)
                {
                    return false;
                }

                return true;
        }
    }

    private RecordFactory2 ReadElementAt(BinaryPacketReader a, ushort c)
    {
        // Example: a table at offset 1000 with a record offset of 12 seeks to 1012 and stores 1012
        // on the record; the previous reader position is restored afterwards.
        a.PushPosition();
        long num = Offset() + c;
        a.Seek(num, SeekOrigin.Begin);
        RecordFactory2 obj = RecordFactory2.ReadRecord(GetOwner(), a, Identifier());
        obj.Offset(num);
        a.PopPosition();
        return obj;
    }

    public ObjectArray Apply(ObjectArray a)
    {
        ObjectArray current = a;
        // Each record's result becomes the next record's input, so order matters; with no records,
        // the input is returned unchanged.
        foreach (RecordFactory2 obj in Elements())
        {
            ObjectArray next = obj.Resolve(current);
            current = next;
        }

        return current;
    }

    public override void ReadFrom(BinaryPacketReader a)
    {
        // The identifier is not read here; it comes from the constructor.
        SetRevision(a.ReadUInt16());
        ushort num = a.ReadUInt16();
        offsets = new ushort[num];
        for (int i = 0; i < num; i++)
        {
            offsets[i] = a.ReadUInt16();
        }
    }

    internal override void WriteTo(BinarySerializer a)
    {
        // After the identifier, the output has the layout that ReadElements reads: revision,
        // count, then the records inline.
        a.WriteUInt16(Identifier());
        a.WriteUInt16(Revision());
        a.WriteUInt16((ushort)((RecordFactory2[])Elements()).Length);
        foreach (RecordFactory2 item in Elements())
        {
            item.WriteTo(a);
        }
    }

    internal override void ReadElements(BinaryPacketReader a)
    {
        SetRevision(a.ReadUInt16());
        ushort num = a.ReadUInt16();
        elements = new RecordFactory2[num];
        for (int i = 0; i < num; i++)
        {
            // Records are read back to back from the current position, with no offset table.
            RecordFactory2 obj = RecordFactory2.ReadRecordChecked(GetOwner(), a, Identifier());
            elements[i] = obj;
        }
    }
}
