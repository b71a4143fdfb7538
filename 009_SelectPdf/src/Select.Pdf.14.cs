/*
 * Provides internal building blocks for document output. One type encodes an integer with an
 * optional tagged element. Others keep a table's rows and cell spans and hold fill, stroke and
 * shadow settings. Readers turn queued path operands into curves and lines and read big-endian
 * integers and strings from a buffer. A fixed one-byte-per-char encoding and a byte-array
 * random-access stream let raw bytes pass through text and stream APIs unchanged.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Text;


/// <summary>
/// Encodable pair made of a required integer and an optional second element, which is written under
/// context tag 0 only when present.
/// </summary>
internal sealed class FilterChain3 : DerEncodableBase
{
    private DerInteger inner;
    private SequencePair extra;

    /// <summary>
    /// The first sequence element is coerced to the integer. The second is parsed only when the
    /// sequence has exactly two elements, so any other count leaves extra null.
    /// </summary>
    private FilterChain3(EncodableSequence objects) : base()
    {
        ByteArrayValue z;
        z = new ByteArrayValue();
        this.inner = new DerInteger(z.Coerce((object) objects[0]));

        if (objects.GetCount() == 2)
        {
            this.extra = SequencePair.FromTemplate((ResourceKey) (object) objects[1], true);
        }
    }

    /// <summary>
    /// Null and existing instances are returned unchanged, and a raw sequence is parsed. Any other
    /// input type throws ArgumentException.
    /// </summary>
    internal FilterChain3 Wrap(object pageInfo)
    {
        if (pageInfo == null || pageInfo is FilterChain3)
            return (FilterChain3) pageInfo;
        else if (pageInfo is EncodableSequence)
            return new FilterChain3((EncodableSequence) pageInfo);
        throw new System.ArgumentException(StringResolver.Decode(-75586074));
    }

    internal DerInteger GetInner()
    {
        return this.inner;
    }

    internal SequencePair GetExtra()
    {
        return this.extra;
    }


    /// <summary>
    /// Output order is fixed: the integer always comes first, followed by the tag-0 wrapper for
    /// extra only when extra was parsed.
    /// </summary>
    override public EncodedValue GetMetadata()
    {
        ElementList4 v = new ElementList4(new DerEncodableBase[] {this.inner});

        if (this.extra != null)
            v.AddRange(new DerEncodableBase[] {new TaggedEncoder(true, 0, (DerEncodableBase) this.extra)});

        return new ElementCollection2(v);
    }
}


/// <summary>
/// Maps chars and bytes one to one, so every count method simply returns its input count.
/// </summary>
internal sealed class WidenedByteEncoding : System.Text.Encoding
{
    override public Int32 GetByteCount(Char[] chars, Int32 index, Int32 count)
    {
        return count;
    }

    /// <summary>
    /// Keeps only the low byte of each UTF-16 code unit, so characters above U+00FF lose their high
    /// byte. For example, U+0141 is written as 0x41.
    /// </summary>
    override public Int32 GetBytes(Char[] chars, Int32 charIndex, Int32 charCount, Byte[] bytes, Int32 byteIndex)
    {
        for (Int32 i = 0; i < charCount; i++)
            bytes[byteIndex++] = (Byte) chars[charIndex++];
        return charCount;
    }

    override public Int32 GetCharCount(Byte[] bytes, Int32 index, Int32 count)
    {
        return count;
    }

    /// <summary>
    /// Widens each byte into a little-endian UTF-16 pair with a zero high byte and decodes that
    /// with the Unicode encoding. For example, byte 0xE9 becomes bytes E9 00, which is char U+00E9.
    /// </summary>
    override public Int32 GetChars(Byte[] bytes, Int32 byteIndex, Int32 byteCount, Char[] chars, Int32 charIndex)
    {
        Int32 l;
        Byte[] tmpBytes;

        l = byteCount * 2;
        tmpBytes = new Byte[l];

        for (Int32 i = byteIndex, j = 0; i < byteIndex + byteCount; i++, j += 2)
        {
            tmpBytes[j] = bytes[i];
            tmpBytes[j+1] = 0;
        }

        return System.Text.Encoding.Unicode.GetChars(tmpBytes, 0, l, chars, charIndex);
    }

    override public Int32 GetMaxByteCount(Int32 charCount)
    {
        return charCount;
    }

    override public Int32 GetMaxCharCount(Int32 byteCount)
    {
        return byteCount;
    }
}


/// <summary>
/// Row list bound to one table. Every row added through it gets the table's metrics and, when
/// empty, one cell per column.
/// </summary>
internal sealed class CellRowList : System.Collections.Generic.List<LayoutBox>
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DocumentTable table;

    internal CellRowList(DocumentTable table)
    {
        this.table = table;
    }


    public LayoutBox AddNewRow()
    {
        LayoutBox row = new LayoutBox(this.table);

        AddRow(row);
        return row;
    }

    public void AddRow(LayoutBox row)
    {
        // When the table properties are not a Metrics instance, the `as` cast yields null and null
        // is passed to SetMetrics.
        row.SetMetrics((object) this.table.GetTableProperties() as Metrics);
        // Rows that already have children are kept as given; only an empty row is filled to the
        // column count.
        if (row.GetChildren().GetCount() == 0)
        {
            for (Int32 i = 0; i < this.table.GetColumnLayout().GetCount(); i++)
                row.GetChildren().Add(new Cell());
        }

        Add(row);
    }

    /// <summary>
    /// Looks up the cell through the table's body rows, not through this list, and sets both spans
    /// on that single cell. Neighbouring cells are not changed.
    /// </summary>
    public void SetCellStyle(Int32 row, Int32 col, Int32 colSpan, Int32 rowSpan)
    {
        if (row >= this.table.GetBodyRows().Count)
            throw new System.IndexOutOfRangeException(StringResolver.Decode(-75612490));

        if (col > this.table.GetColumnLayout().GetCount())
            throw new System.IndexOutOfRangeException(StringResolver.Decode(-75612607));

        Cell r;

        r = this.table.GetBodyRows()[row].GetChildren()[col];

        r.SetColumnSpan(colSpan);
        r.SetRowSpan(rowSpan);
    }

    /// <summary>
    /// Dispatches on the runtime type of o. Cell styles go to every body cell, metrics to every
    /// body row, and chart options to the table itself. Any other type is ignored.
    /// </summary>
    public void ApplyFormat(DisplayState o)
    {
        if ((object) o is InputState)
        {
            foreach (LayoutBox row in this.table.GetBodyRows())
            {
                foreach (Cell cell in row.GetChildren())
                    cell.SetStyle(o.Clone() as InputState);
            }
        }
        else if ((object) o is Metrics)
        {
            foreach (LayoutBox row in this.table.GetBodyRows())
                row.SetMetrics((object) o as Metrics);
        }
        else if ((object) o is ChartSeriesOptions)
            this.table.SetTableProperties((object) o as ChartSeriesOptions);
    }
}


/// <summary>
/// Named element whose name is stored as the file path of a WaveSource built from the field name.
/// </summary>
internal sealed class TextShape2 : NamedElementBase
{
    private AudioDeviceRole brush;
    private WaveSource font;

    public TextShape2(System.Drawing.RectangleF rect, string fieldName) : base(rect)
    {
        if (fieldName == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75565027));

        this.font = new WaveSource(fieldName);
    }

    public AudioDeviceRole Brush()
    {
        return this.brush;
    }

    public void Brush(AudioDeviceRole type)
    {
        // The property entry is rewritten only when the value changes, so setting the same value
        // twice does nothing.
        if (this.brush != type)
        {
            this.brush = type;
            GetProperties().SetKeyText(StringResolver.Decode(-75528125), this.brush.ToString());
        }
    }

    public WaveSource Font()
    {
        return this.font;
    }

    /// <summary>
    /// Null is rejected. Assigning the same instance is skipped.
    /// </summary>
    public void Font(WaveSource hiddenFields)
    {
        if (hiddenFields == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75576315));
        if (!ReferenceEquals(hiddenFields, this.font))
            this.font = hiddenFields;
    }

    /// <summary>
    /// Created on first call and cached in handleA; GetEndAnchor does the same with false and
    /// handleB.
    /// </summary>
    public NodeCollection GetStartAnchor()
    {
        return handleA ?? (handleA = new NodeCollection(this, true));
    }

    public NodeCollection GetEndAnchor()
    {
        return handleB ?? (handleB = new NodeCollection(this, false));
    }


    [SpecialName]
    override public System.String Name()
    {
        return this.font.FilePath();
    }

    /// <summary>
    /// Rejects null and empty names. The path is updated only when it differs from the current one.
    /// </summary>
    [SpecialName]
    override public void Name(System.String value)
    {
        if (value == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75573786));
        if (value.Length == 0)
            throw new System.ArgumentException(StringResolver.Decode(-75573775));

        if (this.font.FilePath() != value)
            this.font.SetFilePath(value);
    }

    override protected void InitializeProperties()
    {
        base.InitializeProperties();
        GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75576315)));
    }

    /// <summary>
    /// Adds the entry referencing the WaveSource after the base drawing step runs.
    /// </summary>
    override protected void Draw()
    {
        base.Draw();
        GetProperties().SetEntry(StringResolver.Decode(-75576315), new ValueReference((ISource) this.font));
    }
}


/// <summary>
/// Turns the queued operands into chains of Bézier curves whose tangents alternate between
/// horizontal and vertical. Zeros fill the delta that each curve leaves out.
/// </summary>
internal sealed class CurveCommandReader : PathBuilder2
{
    override public void Draw(ContentInterpreter props)
    {
        ObjectDeque stack;
        Int32 value;

        stack = props.Pending();
        // A count that is not 8k or 8k+1 means a leading group of four operands begins the chain.
        // For example, 4 gives one curve and 13 gives one leading curve plus one pair.
        if (stack.GetCount() % 8 != 0 && stack.GetCount() % 8 != 1)
        {
            Int32 dx1;
            Int32 dx2;
            Int32 dy2;
            Int32 dy3;

            dx1 = stack.PopFirstInt();
            dx2 = stack.PopFirstInt();
            dy2 = stack.PopFirstInt();
            dy3 = stack.PopFirstInt();
            // The trailing single operand is taken only when exactly one remains. With 5 operands
            // it becomes the last curve's final delta; otherwise that delta is 0.
            value = stack.GetCount() == 1 ? stack.PopFirstInt() : 0;

            PathBuilder2.AddCurve(props, dx1, 0, dx2, dy2, value, dy3);

            while (stack.GetCount() / 8 > 0)
            {
                Int32 firstDy1;
                Int32 firstDx2;
                Int32 firstDy2;
                Int32 firstDx3;

                Int32 secondDx1;
                Int32 secondDx2;
                Int32 secondDy2;
                Int32 secondDy3;

                firstDy1 = stack.PopFirstInt();
                firstDx2 = stack.PopFirstInt();
                firstDy2 = stack.PopFirstInt();
                firstDx3 = stack.PopFirstInt();

                secondDx1 = stack.PopFirstInt();
                secondDx2 = stack.PopFirstInt();
                secondDy2 = stack.PopFirstInt();
                secondDy3 = stack.PopFirstInt();

                value = stack.GetCount() == 1 ? stack.PopFirstInt() : 0;

                // In this branch each pair starts with a vertical tangent and then a horizontal
                // one, continuing the alternation after the leading curve.
                PathBuilder2.AddCurve(props, 0, firstDy1, firstDx2, firstDy2, firstDx3, 0);
                PathBuilder2.AddCurve(props, secondDx1, 0, secondDx2, secondDy2, value, secondDy3);
            }

            // Clear discards any operands the grouping did not consume.
            stack.Clear();
            return;
        }

        // Counts of 8k or 8k+1 run only as pairs starting horizontal. A lone operand, such as a
        // count of 1, draws nothing and is cleared.
        while (stack.GetCount() / 8 > 0)
        {
            Int32 firstDx1;
            Int32 firstDx2;
            Int32 firstDy2;
            Int32 firstDy3;

            Int32 secondDy1;
            Int32 secondDx2;
            Int32 secondDy2;
            Int32 secondDx3;

            firstDx1 = stack.PopFirstInt();
            firstDx2 = stack.PopFirstInt();
            firstDy2 = stack.PopFirstInt();
            firstDy3 = stack.PopFirstInt();

            secondDy1 = stack.PopFirstInt();
            secondDx2 = stack.PopFirstInt();
            secondDy2 = stack.PopFirstInt();
            secondDx3 = stack.PopFirstInt();

            // Only on the last group does exactly one operand remain; earlier groups leave 8 or
            // more, so their value stays 0.
            value = stack.GetCount() == 1 ? stack.PopFirstInt() : 0;

            PathBuilder2.AddCurve(props, firstDx1, 0, firstDx2, firstDy2, 0, firstDy3);
            PathBuilder2.AddCurve(props, 0, secondDy1, secondDx2, secondDy2, secondDx3, value);
        }

        stack.Clear();
    }
}


/// <summary>
/// Holds a shape's fill, stroke and shadow objects. Each one is sized to the owner and registered
/// in the property bag that Provide returns.
/// </summary>
internal sealed class ShapeFormat : ISource
{
    private PdfPage3 fill;
    private PdfPage3 stroke;
    private PdfPage3 shadow;
    private ContentElement owner;
    private PdfPage3 scaledFill;

    /// <summary>
    /// When true, Fill returns the real fill even if it is flagged, instead of the scaled
    /// substitute.
    /// </summary>
    internal System.Boolean useOriginalFill;
    private PropertyBag3 properties = new PropertyBag3();

    public ShapeFormat(ContentElement renderWidget)
    {
        this.owner = renderWidget;
    }

    /// <summary>
    /// Lazily creates and registers the fill. A flagged fill is hidden behind GetScaledFill unless
    /// useOriginalFill is set.
    /// </summary>
    public PdfPage3 Fill()
    {
        if (this.fill == null)
        {
            this.fill = new PdfPage3(this.owner.Size());
            this.properties.SetEntry(StringResolver.Decode(-75685673), new ValueReference((ISource) this.fill));
        }

        if (this.fill != null && this.fill.IsFlagged() && !this.useOriginalFill)
            return this.GetScaledFill();

        return this.fill;
    }

    /// <summary>
    /// Null is rejected. The property entry is replaced only for a different instance.
    /// </summary>
    public void Fill(PdfPage3 sizeF)
    {
        if (sizeF == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75576618));

        if (!ReferenceEquals(this.fill, sizeF))
        {
            this.fill = sizeF;
            this.properties.SetEntry(StringResolver.Decode(-75685673), new ValueReference((ISource) this.fill));
        }
    }

    /// <summary>
    /// Lazily creates the stroke on first read and registers it under its own key.
    /// </summary>
    public PdfPage3 Stroke()
    {
        if (this.stroke == null)
        {
            this.stroke = new PdfPage3(this.owner.Size());
            this.properties.SetEntry(StringResolver.Decode(-75685821), new ValueReference((ISource) this.stroke));
        }

        return this.stroke;
    }

    public void Stroke(PdfPage3 sizeF)
    {
        if (!ReferenceEquals(this.stroke, sizeF))
        {
            this.stroke = sizeF;
            this.properties.SetEntry(StringResolver.Decode(-75685821), new ValueReference((ISource) this.stroke));
        }
    }

    /// <summary>
    /// Lazily creates the shadow on first read, the same way as the stroke.
    /// </summary>
    public PdfPage3 Shadow()
    {
        if (this.shadow == null)
        {
            this.shadow = new PdfPage3(this.owner.Size());
            this.properties.SetEntry(StringResolver.Decode(-75684883), new ValueReference((ISource) this.shadow));
        }

        return this.shadow;
    }

    public void Shadow(PdfPage3 sizeF)
    {
        if (!ReferenceEquals(sizeF, this.shadow))
        {
            this.shadow = sizeF;
            this.properties.SetEntry(StringResolver.Decode(-75684883), new ValueReference((ISource) this.shadow));
        }
    }

    /// <summary>
    /// Created once and titled. It is not added to the property bag, so only the fill entry is
    /// written.
    /// </summary>
    internal PdfPage3 GetScaledFill()
    {
        if (this.scaledFill == null)
        {
            this.scaledFill = new PdfPage3(this.owner.Size().Width, this.owner.Size().Height);
            this.scaledFill.SetTitle(StringResolver.Decode(-75576605));
        }
        
        return this.scaledFill;
    }

    /// <summary>
    /// Returns the field without creating it, so callers can tell whether a fill was ever made.
    /// </summary>
    internal PdfPage3 GetFillInternal()
    {
        return this.fill;
    }

    internal PdfPage3 GetShadowInternal()
    {
        return this.shadow;
    }

    PdfObject2 ISource.Provide()
    {
        return this.properties;
    }
}


/// <summary>
/// Consumes operands in pairs, drawing one line segment per pair. For example, 5 operands give two
/// lines, and the fifth is discarded by Clear.
/// </summary>
internal sealed class PairCommandReader : PathBuilder2
{
    override public void Draw(ContentInterpreter props)
    {
        while (props.Pending().GetCount() / 2 > 0)
        {
            Int32 contentId;
            Int32 filterId;

            contentId = props.Pending().PopFirstInt();
            filterId = props.Pending().PopFirstInt();

            PathBuilder2.AddLine(props, contentId, filterId);
        }

        props.Pending().Clear();
    }
}


/// <summary>
/// Forwards every color query to the parser held in the Source slot, so Source must be set before
/// any call.
/// </summary>
internal sealed class ColorReference : ColorParser
{
    private ValueSlot source;

    internal ValueSlot Source()
    {
        return this.source;
    }

    internal void Source(ValueSlot value)
    {
        this.source = value;
    }


    [SpecialName]
    override internal Int32 GetCount()
    {
        return this.Source().GetValue().GetCount();
    }

    override internal System.Drawing.Color Parse(System.String[] values)
    {
        return this.Source().GetValue().Parse(values);
    }

    override internal System.Drawing.Color Parse(Byte[] bits, Int32 i)
    {
        return this.Source().GetValue().Parse(bits, i);
    }

    /// <summary>
    /// Builds a Pen from the parsed color and returns its Brush. The property bag argument is not
    /// used.
    /// </summary>
    override internal System.Drawing.Brush Parse(System.String[] values, PropertyBag c)
    {
        using (System.Drawing.Pen pen = new System.Drawing.Pen(this.Parse(values)))
        {
            return pen.Brush;
        }
    }
}


/// <summary>
/// Rectangle with a background tint that defaults to Transparent and a brush object created on
/// demand.
/// </summary>
public sealed class ShapeBounds2
{
    System.Drawing.RectangleF bounds;
    System.Drawing.Color backColor = System.Drawing.Color.Transparent;
    PdfPage3 size;
    internal System.Boolean brushCreated;

    public ShapeBounds2(System.Drawing.RectangleF cropBox)
    {
        this.bounds = cropBox;
    }

    
    public ShapeBounds2(System.Drawing.RectangleF cropBox, System.Drawing.Color backColor)
    {
        this.bounds = cropBox;
        this.backColor = backColor;
    }


    public System.Drawing.Color Tint()
    {
        return this.backColor;
    }

    public void Tint(System.Drawing.Color value)
    {
        this.backColor = value;
    }

    internal System.Drawing.RectangleF GetBounds()
    {
        return this.bounds;
    }

    /// <summary>
    /// The brush is sized to the bounds and made once. brushCreated records that it was requested.
    /// </summary>
    public PdfPage3 GetBrush()
    {
        if (this.size == null)
        {
            this.size = new PdfPage3(this.bounds.Size);
            this.brushCreated = true;
        }

        return this.size;
    }
}


/// <summary>
/// Adapts a definite-length stream, reading its elements and wrapping them as a collection when
/// metadata is asked for.
/// </summary>
internal sealed class ContentWrapper2 : IUpstreamProvider, IMetadataProvider
{
    private DefiniteLengthStream stream;

    internal ContentWrapper2(DefiniteLengthStream span)
    {
        this.stream = span;
    }

    public IMetadataProvider GetUpstream()
    {
        return this.stream.GetUpstream();
    }

    public EncodedValue GetMetadata()
    {
        return new ElementCollection2(this.stream.ReadElements());
    }
}


/// <summary>
/// Reads unsigned big-endian integers of one to four bytes and UTF-8 strings from the underlying
/// buffer.
/// </summary>
internal sealed class BinaryDataReader2 : BufferReaderBase
{
    public Byte ReadByte2()
    {
        return this.ReadByte();
    }

    public UInt16 ReadUInt16()
    {
        Byte[] b;

        b = new Byte[2];
        // Filling the buffer in reverse turns the stream's byte order into the order BitConverter
        // expects.
        this.ReadBytesReversed(b, 2);
        return System.BitConverter.ToUInt16(b, 0);
    }

    public UInt32 ReadUInt32()
    {
        Byte[] b;

        b = new Byte[4];
        // Only three bytes are read into the four-byte buffer, so the fourth buffer byte stays
        // zero.
        this.ReadBytesReversed(b, 3);
        return System.BitConverter.ToUInt32(b, 0);
    }

    public UInt32 ReadUInt32Value()
    {
        Byte[] b;

        b = new Byte[4];
        this.ReadBytesReversed(b, 4);
        return System.BitConverter.ToUInt32(b, 0);
    }

    /// <summary>
    /// Selects the integer width from offSize (1 to 4). Any other value throws
    /// NotSupportedException.
    /// </summary>
    public System.UInt32 ReadByTag(Byte offSize)
    {
        switch (offSize)
        {
            case 1:
                return (UInt32) this.ReadByte2();
            case 2:
                return (UInt32) this.ReadUInt16();
            case 3:
                return this.ReadUInt32();
            case 4:
                return this.ReadUInt32Value();
        }

        throw new System.NotSupportedException();
    }

    public Byte ReadTagged()
    {
        return this.ReadByte2();
    }

    public UInt16 ReadUInt16Value()
    {
        return this.ReadUInt16();
    }

    /// <summary>
    /// Reads exactly length bytes and decodes them as UTF-8. A length of 0 yields an empty string.
    /// </summary>
    public System.String ReadString(Int32 length)
    {
        Byte[] buffer;

        buffer = new Byte[length];
        this.ReadBytes(buffer, length);
        return System.Text.Encoding.UTF8.GetString(buffer, 0, buffer.Length);
    }
}


/// <summary>
/// Read-only random-access view over a byte array that it holds until Flush or Dispose drops it.
/// </summary>
internal sealed class ByteArrayStream : IRandomAccessStream, System.IDisposable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Byte[] data;

    internal ByteArrayStream(Byte[] data)
    {
        if (data == null)
            throw new System.ArgumentNullException();

        this.data = data;
    }
    
    
    [SpecialName]
    public System.Int64 GetPosition()
    {
        // Returns the array length, that is, the total stream size.
        return this.data.Length;
    }

    public void Flush()
    {
        this.data = null;
    }
    
    /// <summary>
    /// Returns the byte at offset as 0 to 255, or -1 at or past the end.
    /// </summary>
    public int SeekTo(Int64 offset)
    {
        if (offset >= this.data.Length)
            return -1;

        return 0xff & this.data[(Int32) offset];
    }

    /// <summary>
    /// Copies up to count bytes starting at streamOffset. Near the end the copy is cut short, for
    /// example 10 requested at offset 95 of 100 returns 5. Reading at or past the end returns -1,
    /// and reading after Flush throws.
    /// </summary>
    public int ReadAt(Int64 streamOffset, Byte[] buffer, Int32 offset, Int32 count)
    {
        if (this.data == null)
            throw new System.InvalidOperationException(StringResolver.Decode(-75924581));
        if (streamOffset >= this.data.Length)
            return -1;
        if (streamOffset + count > this.data.Length)
            count = (Int32) (this.data.Length - streamOffset);

        System.Array.Copy(this.data, (Int32) streamOffset, buffer, offset, count);
        return count;
    }
    
    public void Dispose()
    {
        this.Flush();
    }
}
