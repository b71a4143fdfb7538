/*
 * Reads a table record whose layout depends on a 16-bit format number at its start. Create reads
 * that number, builds a VisitorBase for 1 or a RangeTable for 2 and passes it the record's start
 * position; Read or ReadAndDecode then has the new record parse the rest.
 */
using System.Linq;

/// <summary>
/// abstract base class for records whose layout is chosen by a format number
/// read from the data
/// </summary>
internal abstract class TaggedRecord : DocumentElement
{
    public abstract int ParseCode(ushort p0);

    private static TaggedRecord Create(FontBase2 a, BinaryPacketReader c)
    {
        // remember where the record starts
        long e = c.GetPosition();

        // choose the implementation based on the format number
        TaggedRecord i;
        // The position is taken before the format number is read, so the record gets the offset of
        // its own first byte.
        ushort p = c.ReadUInt16();
        if (p == 1)
        {
            i = new VisitorBase(a);
        }
        else if (p == 2)
        {
            i = new RangeTable(a);
        }
        else
        {
            // Any other format number yields null after its two bytes are consumed, and both
            // readers then return null without parsing.
            return null;
        }

        i.Offset(e);

        return i;
    }

    internal static TaggedRecord Read(FontBase2 a, BinaryPacketReader c)
    {
        TaggedRecord e = Create(a, c);

        if (e != null)
        {
            e.ReadFrom(c);
        }

        return e;
    }

    internal static TaggedRecord ReadAndDecode(FontBase2 a, BinaryPacketReader c)
    {
        TaggedRecord e = Create(a, c);

        if (e != null)
        {
            e.ReadElements(c);
        }

        return e;
    }

    /// <summary>
    /// By default ReadAndDecode parses exactly as Read does, unless a subclass overrides this
    /// method.
    /// </summary>
    internal override void ReadElements(BinaryPacketReader a)
    {
        TaggedRecord c = this;

        BinaryPacketReader e = a;

        c.ReadFrom(e);
    }
}
