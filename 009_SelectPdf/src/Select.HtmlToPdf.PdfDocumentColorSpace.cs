/*
 * Joins elements into a collection that writes itself as one tagged block, exposes a font
 * program's names and glyph lookups, and presents several random-access streams as one.
 * ItemCollection2 encodes its elements into a memory buffer first and then emits that buffer in a
 * single tagged write. ItemProperty passes every request straight to the font file or font program
 * it wraps. ConcatenatedStream keeps each source's start and inclusive end offsets, so a global
 * position can be mapped to one source, and it caches the last segment it used.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;

internal sealed partial class ItemCollection2 : ElementSet
{
    /// <summary>
    /// Elements are added in the order given and then sorted, so callers always get a sorted
    /// collection from this constructor.
    /// </summary>
    internal ItemCollection2(params DerEncodableBase[] elements) : base(elements.Length)
    {
        foreach (DerEncodableBase element in elements)
        {
            this.AddElement(element);
        }
        this.SortElements();
    }

    internal ItemCollection2(ElementList4 elements, bool sort) : base(elements.GetCount())
    {
        foreach (DerEncodableBase element in elements)
        {
            this.AddElement(element);
        }
        // When sort is false the elements keep the order in which the list enumerates them.
        if (sort)
        {
            this.SortElements();
        }
    }

    /// <summary>
    /// A single shared instance built from zero elements, which both Create overloads hand back for
    /// empty input.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal static readonly ItemCollection2 Empty = new ItemCollection2();

    /// <summary>
    /// Each element is written into a separate in-memory writer, and the collected bytes are then
    /// written to the outer writer under tag value 49 as one block.
    /// </summary>
    internal override void WriteTo(TlvWriter writer)
    {
        var rc2MemoryStream = new MemoryStream();
        var rc2PdfStream = new TlvWriter(rc2MemoryStream);
        foreach (DerEncodableBase current in this)
        {
            rc2PdfStream.WriteValue(current);
        }
        // The buffered writer is closed before ToArray so its bytes are complete when they are
        // copied.
        rc2PdfStream.akrs.Close();
        byte[] b = rc2MemoryStream.ToArray();
        writer.WriteBytes(49, b);
    }

    internal static ItemCollection2 Create(ElementList4 elements)
    {
        ItemCollection2 result;
        // For empty input no new object is allocated; every caller gets the same Empty instance.
        if (elements.GetCount() >= 1)
        {
            result = new ItemCollection2(elements);
        }
        else
        {
            result = ItemCollection2.Empty;
        }
        return result;
    }

    internal static ItemCollection2 Create(ElementList4 elements, bool sort)
    {
        ItemCollection2 result;
        if (elements.GetCount() >= 1)
        {
            result = new ItemCollection2(elements, sort);
        }
        else
        {
            result = ItemCollection2.Empty;
        }
        return result;
    }
}

internal sealed class ItemProperty : FontFileBase
{
    private readonly FontFile2 fontFile;
    private readonly FontProgram fontProgram;

    public ItemProperty(FontFile2 fontFile, FontProgram fontProgram)
    {
        this.fontFile = fontFile;
        this.fontProgram = fontProgram;
    }

    internal FontFile2 GetSchema()
    {
        return this.fontFile;
    }

    internal BinaryDataReader2 GetSchemaField()
    {
        return this.fontFile.GetReader();
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override string GetFamilyName()
    {
        return this.fontProgram.GetPostScriptName();
    }

    public bool IsAvailable()
    {
        return this.fontProgram.HasFlag();
    }

    public ushort GetCodeByName(string name)
    {
        return this.fontProgram.FindGlyphIndex(name);
    }

    public ushort GetCode(ushort code)
    {
        return this.fontProgram.MapCodeToGlyph(code);
    }

    public string GetName(ushort code)
    {
        return this.fontProgram.GetGlyphName(code);
    }

    public override void ReadTable(RenderSettings2 settings)
    {
        // The scaled value is divided by 1000.0 in floating point, so a scaled value of 750 sets
        // an opacity of 0.75.
        settings.SetOpacity(this.fontProgram.ScaleGlyphValue(settings.GetPriority()) / 1000.0);
    }

    public override void ReadTableScaled(RenderSettings2 settings, double value)
    {
        this.fontProgram.SetGlyphValue(settings, value);
    }
}

internal sealed partial class ConcatenatedStream : IRandomAccessStream, IDisposable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private readonly ConcatenatedStream.Segment[] segments;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ConcatenatedStream.Segment currentSegment;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private readonly long totalLength;

    /// <summary>
    /// At least one stream is required, because the last segment is chosen as the current one.
    /// Offsets add up in order, so lengths 10 and 5 give segments 0–9 and 10–14 and a total length
    /// of 15.
    /// </summary>
    internal ConcatenatedStream(ICollection<IRandomAccessStream> streams)
    {
        this.segments = new ConcatenatedStream.Segment[streams.Count];
        long num = 0L;
        int num2 = 0;
        foreach (IRandomAccessStream current in streams)
        {
            this.segments[num2] = new ConcatenatedStream.Segment(num2, current, num);
            num2++;
            num += current.GetPosition();
        }
        this.totalLength = num;
        this.currentSegment = this.segments[streams.Count - 1];
        this.AcquireStream(this.currentSegment.SourceStream);
    }

    /// <summary>
    /// Segments are ordered by offset, so a search for a position at or after the current segment's
    /// start can begin at that segment. Otherwise the search begins at segment 0.
    /// </summary>
    protected internal int FindSegmentIndex(long position)
    {
        if (position >= this.currentSegment.StartOffset)
        {
            return this.currentSegment.Index;
        }
        return 0;
    }

    /// <summary>
    /// Positions at or past the total length give null. A source of length zero has an EndOffset
    /// below its StartOffset, so it never matches.
    /// </summary>
    private ConcatenatedStream.Segment FindSegment(long position)
    {
        if (position >= this.totalLength)
        {
            return null;
        }
        if (position >= this.currentSegment.StartOffset && position <= this.currentSegment.EndOffset)
        {
            return this.currentSegment;
        }
        this.ReleaseStream(this.currentSegment.SourceStream);
        for (int i = this.FindSegmentIndex(position); i < this.segments.Length; i++)
        {
            if (position >= this.segments[i].StartOffset && position <= this.segments[i].EndOffset)
            {
                this.currentSegment = this.segments[i];
                this.AcquireStream(this.currentSegment.SourceStream);
                return this.currentSegment;
            }
        }
        return null;
    }

    protected internal void ReleaseStream(IRandomAccessStream stream)
    {
    }

    protected internal void AcquireStream(IRandomAccessStream stream)
    {
    }

    public int SeekTo(long position)
    {
        ConcatenatedStream.Segment segment = this.FindSegment(position);
        if (segment == null)
        {
            return -1;
        }
        // The segment's source is moved to the value nmm gives for the global position. An
        // out-of-range position returns -1.
        return segment.SourceStream.SeekTo(segment.nmm(position));
    }

    /// <summary>
    /// Reads can cross segments. With lengths 10 and 5, reading 8 bytes at position 7 takes 3 bytes
    /// from segment 0 and 5 from segment 1, and returns 8 if each source supplies what is asked.
    /// </summary>
    public int ReadAt(long position, byte[] buffer, int offset, int count)
    {
        ConcatenatedStream.Segment segment = this.FindSegment(position);
        if (segment == null)
        {
            return -1;
        }
        long num = segment.nmm(position);
        int num2 = count;
        while (num2 > 0)
        {
            if (segment == null || num > segment.SourceStream.GetPosition())
            {
                break;
            }
            int num3 = segment.SourceStream.ReadAt(num, buffer, offset, num2);
            if (num3 <= 0)
            {
                break;
            }
            offset += num3;
            position += (long)num3;
            num2 -= num3;
            // Every later read starts at the local offset of the new global position, which is
            // zero when the previous segment was read to its end.
            segment = this.FindSegment(position);
            num = segment == null ? 0L : segment.nmm(position);
        }
        // The method returns -1 only when no byte at all was read; a partial read returns its byte
        // count.
        if (num2 != count)
        {
            return count - num2;
        }
        return -1;
    }

    /// <summary>
    /// Returns the combined length of all sources, not a read cursor.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public long GetPosition()
    {
        return this.totalLength;
    }

    public void Flush()
    {
        ConcatenatedStream.Segment[] array = this.segments;
        for (int i = 0; i < array.Length; i++)
        {
            ConcatenatedStream.Segment segment = array[i];
            segment.SourceStream.Flush();
        }
    }

    /// <summary>
    /// Disposal only flushes the sources; it does not close or dispose them.
    /// </summary>
    public void Dispose()
    {
        this.Flush();
    }

    private sealed partial class Segment
    {
        internal readonly IRandomAccessStream SourceStream;

        internal readonly long StartOffset;

        internal readonly long EndOffset;

        internal readonly int Index;

        internal Segment(int idx, IRandomAccessStream stream, long baseOffset)
        {
            this.Index = idx;
            this.SourceStream = stream;
            this.StartOffset = baseOffset;
            // EndOffset is inclusive: a stream of length 10 starting at 0 ends at 9.
            this.EndOffset = baseOffset + stream.GetPosition() - 1L;
        }
    }
}
