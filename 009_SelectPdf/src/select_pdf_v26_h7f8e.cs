/// <summary>
/// Holds several independent internal helpers for a document library. ItemList7 is an indexed list
/// of CloneableBase items that can copy itself item by item. KeyRegistry holds shared object
/// identifiers. ArrayBlockCopier sends untyped block operations to typed int-array copy methods.
/// ChangeTracker ties a document object to an optional key and reports whether either side has
/// changed. ListNumberFormat keeps numbering style, format text and start value in a property bag,
/// which it hands out through ISource. RecordFactory2 turns a record type code read from a binary
/// stream into a typed record, and then has that record read its own contents.
/// </summary>
internal sealed class ItemList7 : ObjectCollection2
{
    [System.Runtime.CompilerServices.IndexerName("Item")]
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public CloneableBase this[int a]
    {
        get
        {
            // Bounds are checked in two steps, against zero and then against the current count, so
            // an index of -1 or one equal to the count throws before the list is touched. Both
            // cases use the same message.
            if (a < 0)
            {
                throw new System.IndexOutOfRangeException(StringResolver.Decode(-75564224));
            }
            int num = GetCount();
            if (a >= num)
            {
                throw new System.IndexOutOfRangeException(StringResolver.Decode(-75564224));
            }
            // The "as" cast means an item stored through the base list that is not a CloneableBase
            // comes back as null rather than causing an exception.
            return GetItems()[a] as CloneableBase;
        }
    }


    internal void AddItem(CloneableBase a)
    {
        CloneableBase item = a;
        // A null item is refused with a NullReferenceException rather than ArgumentNullException,
        // so callers that catch by type must expect that exception.
        if (item == null)
        {
            throw new System.NullReferenceException(StringResolver.Decode(-75567751));
        }
        GetItems().Add(item);
    }

    /// <summary>
    /// Builds a new list in which each item is replaced by its own ShallowCopy result. The new list
    /// is independent of this one, but the copies can still share whatever ShallowCopy leaves
    /// shared.
    /// </summary>
    internal ItemList7 CopyAll()
    {
        ItemList7 copy = new ItemList7();
        for (int i = 0; i < GetItems().Count; i++)
        {
            // Items that are not CloneableBase are skipped. If there are any, the copy is shorter
            // than the source and later items shift to lower indexes.
            if (GetItems()[i] is CloneableBase)
            {
                // AddItem throws if ShallowCopy returns null, so one item that cannot be copied
                // stops the whole copy.
                copy.AddItem((GetItems()[i] as CloneableBase).ShallowCopy());
            }
        }
        return copy;
    }
}
/// <summary>
/// Exists only as a holder for static identifiers and is never instantiated, since it is abstract
/// and has no members beyond these fields. All the identifiers are created once, at type
/// initialization.
/// </summary>
internal abstract class KeyRegistry
{
    internal static readonly ObjectIdentifier Key02 = new ObjectIdentifier(StringResolver.Decode(-75933081));
    internal static readonly ObjectIdentifier Key03 = new ObjectIdentifier(StringResolver.Decode(-75933143));
    internal static readonly ObjectIdentifier Key04 = new ObjectIdentifier(StringResolver.Decode(-75935053));
    internal static readonly ObjectIdentifier Key05 = new ObjectIdentifier(StringResolver.Decode(-75932720));
    internal static readonly ObjectIdentifier Key06 = new ObjectIdentifier(StringResolver.Decode(-75932676));
    internal static readonly ObjectIdentifier Key07 = new ObjectIdentifier(StringResolver.Decode(-75932776));
    internal static readonly ObjectIdentifier Key08 = new ObjectIdentifier(StringResolver.Decode(-75935137));
    internal static readonly ObjectIdentifier Key09 = new ObjectIdentifier(StringResolver.Decode(-75935132));
    internal static readonly ObjectIdentifier Key10 = new ObjectIdentifier(StringResolver.Decode(-75935219));
    internal static readonly ObjectIdentifier Key11 = new ObjectIdentifier(StringResolver.Decode(-75935192));
    internal static readonly ObjectIdentifier Key12 = new ObjectIdentifier(StringResolver.Decode(-75935177));
    internal static readonly ObjectIdentifier Key13 = new ObjectIdentifier(StringResolver.Decode(-75934766));
    internal static readonly ObjectIdentifier Key14 = new ObjectIdentifier(StringResolver.Decode(-75934727));
    internal static readonly ObjectIdentifier Key15 = new ObjectIdentifier(StringResolver.Decode(-75934844));
    internal static readonly ObjectIdentifier Key16 = new ObjectIdentifier(StringResolver.Decode(-75934813));
    internal static readonly ObjectIdentifier Key17 = new ObjectIdentifier(StringResolver.Decode(-75934898));
    internal static readonly ObjectIdentifier Key18 = new ObjectIdentifier(StringResolver.Decode(-75934891));
    internal static readonly ObjectIdentifier Key19 = new ObjectIdentifier(StringResolver.Decode(-75934864));
    internal static readonly ObjectIdentifier Key20 = new ObjectIdentifier(StringResolver.Decode(-75934945));
    internal static readonly ObjectIdentifier Key21 = new ObjectIdentifier(StringResolver.Decode(-75934917));
    internal static readonly ObjectIdentifier Key22 = new ObjectIdentifier(StringResolver.Decode(-75935545));
    internal static readonly ObjectIdentifier Key23 = new ObjectIdentifier(StringResolver.Decode(-75935516));
    internal static readonly ObjectIdentifier Key24 = new ObjectIdentifier(StringResolver.Decode(-75935611));
    internal static readonly ObjectIdentifier Key25 = new ObjectIdentifier(StringResolver.Decode(-75935558));
    internal static readonly ObjectIdentifier Key26 = new ObjectIdentifier(StringResolver.Decode(-75935653));
    internal static readonly ObjectIdentifier Key27 = new ObjectIdentifier(StringResolver.Decode(-75935624));
    internal static readonly ObjectIdentifier Key28 = new ObjectIdentifier(StringResolver.Decode(-75935719));
    internal static readonly ObjectIdentifier Key29 = new ObjectIdentifier(StringResolver.Decode(-75935682));
    internal static readonly ObjectIdentifier Key30 = new ObjectIdentifier(StringResolver.Decode(-75935265));
    internal static readonly ObjectIdentifier Key31 = new ObjectIdentifier(StringResolver.Decode(-75935236));
    internal static readonly ObjectIdentifier Key32 = new ObjectIdentifier(StringResolver.Decode(-75935330));
    internal static readonly ObjectIdentifier Key33 = new ObjectIdentifier(StringResolver.Decode(-75935304));
    internal static readonly ObjectIdentifier Key34 = new ObjectIdentifier(StringResolver.Decode(-75935398));
    internal static readonly ObjectIdentifier Key35 = new ObjectIdentifier(StringResolver.Decode(-75935388));
    internal static readonly ObjectIdentifier Key36 = new ObjectIdentifier(StringResolver.Decode(-75935482));
    internal static readonly ObjectIdentifier Key37 = new ObjectIdentifier(StringResolver.Decode(-75935456));
    internal static readonly ObjectIdentifier Key38 = new ObjectIdentifier(StringResolver.Decode(-75936064));
    internal static readonly ObjectIdentifier Key39 = new ObjectIdentifier(StringResolver.Decode(-75936032));
    internal static readonly ObjectIdentifier Key40 = new ObjectIdentifier(StringResolver.Decode(-75936120));
    internal static readonly ObjectIdentifier Key41 = new ObjectIdentifier(StringResolver.Decode(-75936112));
    internal static readonly ObjectIdentifier Key42 = new ObjectIdentifier(StringResolver.Decode(-75936071));
    internal static readonly ObjectIdentifier Key43 = new ObjectIdentifier(StringResolver.Decode(-75936186));
    internal static readonly ObjectIdentifier Key44 = new ObjectIdentifier(StringResolver.Decode(-75936147));

    /// <summary>
    /// Static initializers run in the order they are written, so Key01 is built after Key44 even
    /// though its number is lower. That matters only if one initializer ever comes to read another.
    /// </summary>
    internal static readonly ObjectIdentifier Key01 = new ObjectIdentifier(StringResolver.Decode(-75933012));
}
/// <summary>
/// Turns the untyped, object-based block operations of the base class into typed int-array copies.
/// Subclasses supply the actual copy loops in a forward and a reverse direction.
/// </summary>
internal abstract class ArrayBlockCopier : ConvolutionFilter
{
    public abstract void CopyIntRangeForward(int[] p0, int p1, int p2, int p3, int[] p4, int p5, int p6, int[] p7, int p8, int p9);
    public abstract void CopyIntRangeReverse(int[] p0, int p1, int p2, int p3, int[] p4, int p5, int p6, int[] p7, int p8, int p9);
    [System.Runtime.CompilerServices.SpecialName]
    public override int GetBottomMargin()
    {
        return 3;
    }

    public override void __nd0b24add73eafc358adbf8ea(object a, int c, int e, int i, object p, int s, int x, object y, int @as, int by)
    {
        // All three object arguments are cast to int[], so passing any other array type throws
        // InvalidCastException here before the subclass runs. A null passes the cast unchanged.
        CopyIntRangeForward((int[])a, c, e, i, (int[])p, s, x, (int[])y, @as, by);
    }

    public override void TransformBlock(object a, int c, int e, int i, object p, int s, int x, object y, int @as, int by)
    {
        // This override sends the same ten arguments to the reverse copy rather than the forward
        // one, so subclasses must keep the same parameter meaning in both methods.
        CopyIntRangeReverse((int[])a, c, e, i, (int[])p, s, x, (int[])y, @as, by);
    }
}
internal sealed class ChangeTracker
{
    /// <summary>
    /// Set only by the one-argument constructor and by MarkDirty. Nothing shown clears it, so once
    /// true it stays true.
    /// </summary>
    private bool isDirty;
    private PdfObject2 source;
    /// <summary>
    /// The key may stay null after the one-argument constructor. SetTarget allows it to be filled
    /// in exactly once.
    /// </summary>
    private IKey target;
    internal ChangeTracker(PdfObject2 a)
    {
        if (a == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75618352));
        }
        source = a;
        // A tracker made without a key starts out modified. The two-argument constructor leaves
        // the flag false, so that tracker reports a change only after MarkDirty or when its source
        // reports itself dirty.
        isDirty = true;
    }

    internal ChangeTracker(PdfObject2 a, IKey c)
    {
        if (a == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75618321));
        }
        if (c == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75618310));
        }
        source = a;
        target = c;
    }

    /// <summary>
    /// Combines two signals: its own flag, and the source's own Dirty() result when the source is a
    /// clj. For example, a tracker with isDirty false over a clj source whose Dirty() is true still
    /// reports modified.
    /// </summary>
    internal bool IsModified()
    {
        clj dirtySource = GetSource() as clj;
        bool result = isDirty;
        // Sources of any other type add nothing, so for them only the local flag counts.
        bool flag = ((dirtySource != null) ? dirtySource.Dirty() : false);
        return result | flag;
    }

    internal IKey GetTarget()
    {
        return target;
    }

    internal PdfObject2 GetSource()
    {
        return source;
    }

    internal void SetSource(PdfObject2 a)
    {
        if (a == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75618319));
        }
        // Replacing the source does not reset the dirty flag, and it does not change the target.
        source = a;
    }

    public void MarkDirty()
    {
        isDirty = true;
    }

    internal void SetTarget(IKey a)
    {
        if (a == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75618430));
        }
        // The key is write-once. A second call throws ArgumentException even when it passes the
        // same key, so code that may run twice must check GetTarget first.
        if (target != null)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75618407), StringResolver.Decode(-75618487));
        }
        target = a;
    }

    public override string ToString()
    {
        string text;
        // A tracker without a key prints an empty key part, so the text starts with the separator
        // followed by the source's type name.
        if (target == null)
        {
            text = string.Empty;
        }
        else
        {
            text = target.ToString();
        }
        string text2 = StringResolver.Decode(-75516812);
        return text + text2 + GetSource().GetType().Name;
    }

    /// <summary>
    /// Equality goes through Equals, so comparing a tracker with a document object or with another
    /// tracker checks whether they share the same source instance.
    /// </summary>
    public static bool operator ==(ChangeTracker a, object c)
    {
        bool result = (object)c == null;
        if ((object)a != null)
        {
            result = a.Equals(c);
        }
        return result;
    }

    public static bool operator !=(ChangeTracker a, object c)
    {
        return !(a == c);
    }

    /// <summary>
    /// Accepts two kinds of argument. Given a PdfObject2, it compares that object with this source.
    /// Given another ChangeTracker, it compares the two sources. Both are reference comparisons,
    /// and keys are ignored, so two trackers with different keys over the same object are equal.
    /// </summary>
    public override bool Equals(object a)
    {
        bool result = false;
        if (a != null)
        {
            PdfObject2 otherSource = a as PdfObject2;
            ChangeTracker other = a as ChangeTracker;
            if (otherSource != null)
            {
                result = (object)GetSource() == (object)otherSource;
            }
            else if (other != null)
            {
                result = (object)other.GetSource() == (object)GetSource();
            }
        }
        return result;
    }
}
/// <summary>
/// Sequential layout keeps the fields in the order they are declared. Both pointers start at zero
/// until the caller assigns them.
/// </summary>
[System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)]
internal sealed class NativeBuffers
{
    public nint InputPointer = System.IntPtr.Zero;
    public nint OutputPointer = System.IntPtr.Zero;
    public BoundsRect InputBuffer;
    public BoundsRect OutputBuffer;
    public GridCell Cell;
}
public sealed class ListNumberFormat : ISource
{
    /// <summary>
    /// Only the numbering style, format text and start value live in this bag, and it is the object
    /// that ISource.Provide hands out. The level is kept apart and is never written into the bag.
    /// </summary>
    private PropertyBag3 properties = new PropertyBag3();
    /// <summary>
    /// -1 marks "not set". SetLevel rejects negatives, so once a level has been set it can never go
    /// back to -1.
    /// </summary>
    private int level = -1;
    public ListNumberFormat()
    {
        // Fills two defaults. The style entry gets the same name that StyleToName produces for
        // Numeric, so a new instance reports FontData.Numeric until changed.
        properties.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75595677)));
        properties.SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75684883)));
    }

    public FontData GetNumberingStyle()
    {
        // If the entry is missing or is not a PdfName, the result is FontData.None. If it is a
        // name the mapping does not know, NameToStyle throws.
        PdfName name = properties.GetValue(StringResolver.Decode(-75685778)) as PdfName;
        FontData result = FontData.None;
        if (name != null)
        {
            result = NameToStyle(name.GetName());
        }
        return result;
    }

    public void SetNumberingStyle(FontData a)
    {
        string text = StyleToName(a);
        // FontData.None maps to null, so setting None removes the entry rather than storing an
        // empty name. GetNumberingStyle then returns None again, which keeps the round trip
        // consistent.
        if (text == null || text == string.Empty)
        {
            properties.Remove(StringResolver.Decode(-75685778));
            return;
        }
        properties.SetKeyText(StringResolver.Decode(-75685778), text);
    }

    public string GetFormatString()
    {
        // An absent entry, or one that is not a TextValue, gives null. Callers cannot tell a
        // missing format from one that was never set.
        TextValue textValue = properties.GetValue(StringResolver.Decode(-75685735)) as TextValue;
        string result = null;
        if (textValue != null)
        {
            result = textValue.acky();
        }
        return result;
    }

    public void SetFormatString(string a)
    {
        // Null and empty text both remove the entry, so an empty format string is never stored.
        if (a == null || a == string.Empty)
        {
            properties.Remove(StringResolver.Decode(-75685735));
            return;
        }
        properties.SetText(StringResolver.Decode(-75685735), a);
    }

    public int GetStartValue()
    {
        NumericValue numericValue = properties.GetValue(StringResolver.Decode(-75593274)) as NumericValue;
        // -1 means "no start value". Any negative passed to SetStartValue removes the entry, so
        // reading after SetStartValue(-5) gives -1, not -5.
        int result = -1;
        if (numericValue != null)
        {
            result = numericValue.IntValue();
        }
        return result;
    }

    public void SetStartValue(int a)
    {
        // Zero counts as a real value and is stored, since only values below zero remove the
        // entry.
        if (a < 0)
        {
            properties.Remove(StringResolver.Decode(-75593274));
            return;
        }
        properties.SetInt(StringResolver.Decode(-75593274), a);
    }

    public int GetLevel()
    {
        return level;
    }

    public void SetLevel(int a)
    {
        if (a < 0)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75595661));
        }
        level = a;
    }

    /// <summary>
    /// Maps each supported style to its stored name and None to null. Any other enum value throws,
    /// so adding a FontData member needs a matching case here and in NameToStyle.
    /// </summary>
    private static string StyleToName(FontData a)
    {
        string result = null;
        switch (a)
        {
            case FontData.Numeric:
                result = StringResolver.Decode(-75684883);
                break;
            case FontData.UpperLatin:
                result = StringResolver.Decode(-75685348);
                break;
            case FontData.LowerLatin:
                result = StringResolver.Decode(-75685372);
                break;
            case FontData.UpperRoman:
                result = StringResolver.Decode(-75685821);
                break;
            case FontData.LowerRoman:
                result = StringResolver.Decode(-75685813);
                break;
            case FontData.None:
                break;
            default:
                throw new System.ArgumentException(StringResolver.Decode(-75595755), StringResolver.Decode(-75595726));
        }
        return result;
    }

    private static FontData NameToStyle(string a)
    {
        FontData result = FontData.None;
        string text = a;
        string text2 = text;
        if (text2 != null)
        {
            // A null or empty name maps to None without an exception. Only a non-empty name
            // outside the five known ones reaches the throw.
            if (!(text2 == string.Empty))
            {
                if (text2 == StringResolver.Decode(-75684883))
                {
                    result = FontData.Numeric;
                }
                else if (text2 == StringResolver.Decode(-75685348))
                {
                    result = FontData.UpperLatin;
                }
                else if (text2 == StringResolver.Decode(-75685372))
                {
                    result = FontData.LowerLatin;
                }
                else if (text2 == StringResolver.Decode(-75685821))
                {
                    result = FontData.UpperRoman;
                }
                else
                {
                    if (!(text2 == StringResolver.Decode(-75685813)))
                    {
                        throw new System.ArgumentException(StringResolver.Decode(-75595319), StringResolver.Decode(-75595285));
                    }
                    result = FontData.LowerRoman;
                }
            }
        }
        return result;
    }

    PdfObject2 ISource.Provide()
    {
        return properties;
    }
}
/// <summary>
/// Base for records read from binary data. The static helpers choose a concrete type from a ushort
/// code, note where the record began, and then let the record read itself from the same reader.
/// </summary>
internal abstract class RecordFactory2 : DocumentElement
{
    public abstract ObjectArray Resolve(ObjectArray p0);

    /// <summary>
    /// The position is taken before any byte is read for the record, so every record's Offset is
    /// where its data begins in the stream. It is also the base that ReadBlockAt adds to.
    /// </summary>
    private static RecordFactory2 CreateRecord(FontBase2 a, ushort c, BinaryPacketReader e)
    {
        long num = e.GetPosition();
        switch (c)
        {
            case 1:
                {
                    // Type 1 reads one more ushort to choose the element subtype. That subtype is
                    // consumed, but the stored offset still points at it, not past it.
                    ushort val = e.ReadUInt16();
                    ElementBase element = ElementBase.Create(a, val);
                    element.Offset(num);
                    return element;
                }
            case 2:
                {
                    IndexedShapeData shapeData = new IndexedShapeData(a);
                    shapeData.Offset(num);
                    return shapeData;
                }
            case 4:
                {
                    GlyphSubstitutionTable table = new GlyphSubstitutionTable(a);
                    table.Offset(num);
                    return table;
                }
            default:
                // Unknown type codes give null and read nothing, so the reader stays where it was
                // and callers must check for null.
                return null;
        }
    }

    /// <summary>
    /// The two entry points differ only in the read step that follows creation: ReadFrom here and
    /// ReadElements in the checked variant. Creation and offset handling are shared.
    /// </summary>
    internal static RecordFactory2 ReadRecord(FontBase2 a, BinaryPacketReader c, ushort e)
    {
        RecordFactory2 record = CreateRecord(a, e, c);
        if (record != null)
        {
            record.ReadFrom(c);
        }
        return record;
    }

    internal static RecordFactory2 ReadRecordChecked(FontBase2 a, BinaryPacketReader c, ushort e)
    {
        RecordFactory2 record = CreateRecord(a, e, c);
        if (record != null)
        {
            record.ReadElements(c);
        }
        return record;
    }

    /// <summary>
    /// Reads a tagged record at a position relative to this record's start. For example, a record
    /// whose Offset is 100 with c = 20 reads from byte 120. Push and pop return the reader to where
    /// the caller left it.
    /// </summary>
    protected TaggedRecord ReadBlockAt(BinaryPacketReader a, ushort c)
    {
        BinaryPacketReader obj = a;
        long num = Offset() + c;
        obj.PushPosition();
        // Seeking from the beginning makes the target absolute, whatever the reader's current
        // position. The ushort offset limits the target to 65,535 bytes past the record start.
        a.Seek(num, System.IO.SeekOrigin.Begin);
        TaggedRecord result = TaggedRecord.Read(GetOwner(), a);
        a.PopPosition();
        return result;
    }
}
