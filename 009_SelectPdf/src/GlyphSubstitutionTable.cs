/// <summary>
/// Applies a ligature-style substitution table to a run of glyphs. ReadFrom keeps only offsets,
/// relative to the table's start, to a coverage record and to one component list per coverage
/// index, and each of these is read by seeking there on first access. Resolve looks up each glyph
/// in the coverage and asks the component at that index for a sequence starting at that glyph.
/// WriteTo and ReadElements write and read an inline layout of coverage, count and components.
/// </summary>
internal sealed class GlyphSubstitutionTable : RecordFactory2
{
    private ushort coverageOffset;

    private ushort[] componentOffsets;

    private LazyChildList[] components;

    private TaggedRecord coverage;

    public TaggedRecord GetCoverage()
    {
        if (coverage == null)
        {
            coverage = ReadBlockAt(GetSource(), coverageOffset);
        }
        return coverage;
    }

    public LazyChildList[] GetComponents()
    {
        if (components == null)
        {
            components = new LazyChildList[componentOffsets.Length];
            for (int i = 0; i < components.Length; i++)
            {
                components[i] = ReadComponent(GetSource(), componentOffsets[i]);
            }
        }
        return components;
    }

    /// <summary>
    /// The reader position is saved and restored around the read, so loading a component leaves the
    /// reader where the caller had it.
    /// </summary>
    private LazyChildList ReadComponent(BinaryPacketReader reader, ushort relativeOffset)
    {
        reader.PushPosition();
        long position = Offset() + relativeOffset;
        reader.Seek(position, System.IO.SeekOrigin.Begin);
        LazyChildList component = new LazyChildList(GetOwner());
        component.ReadFrom(reader);
        component.zdy(position);
        reader.PopPosition();
        return component;
    }

    public override ObjectArray Resolve(ObjectArray glyphs)
    {
        ObjectArray result = new ObjectArray(glyphs.GetCount());
        for (int i = 0; i < glyphs.GetCount(); i++)
        {
            // A negative coverage index means the glyph is not covered, so it is copied unchanged.
            int index = GetCoverage().ParseCode(glyphs[i].apjb());
            if (index < 0)
            {
                result.Add(glyphs[i]);
            }
            else
            {
                SequencePattern match = GetComponents()[index].FindChild(glyphs, i);
                if (match != null)
                {
                    result.AddIndex(match.Code());
                    // The loop's own increment adds one more, so a match consumes the first glyph
                    // plus PatternLength further glyphs. For example, f, f, i with a PatternLength
                    // of 2 emits one glyph and ends the loop.
                    i += match.PatternLength();
                }
                else
                {
                    result.Add(glyphs[i]);
                }
            }
        }
        return result;
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        // The first field is read only to move past it.
        reader.ReadUInt16();
        coverageOffset = reader.ReadUInt16();
        ushort count = reader.ReadUInt16();
        componentOffsets = new ushort[count];
        for (int i = 0; i < count; i++)
        {
            componentOffsets[i] = reader.ReadUInt16();
        }
    }

    internal override void WriteTo(BinarySerializer writer)
    {
        GetCoverage().WriteTo(writer);
        writer.WriteUInt16((ushort)GetComponents().Length);
        LazyChildList[] array = GetComponents();
        foreach (LazyChildList component in array)
        {
            component.WriteTo(writer);
        }
    }

    internal override void ReadElements(BinaryPacketReader reader)
    {
        coverage = TaggedRecord.ReadAndDecode(GetOwner(), reader);
        ushort count = reader.ReadUInt16();
        components = new LazyChildList[count];
        for (int i = 0; i < count; i++)
        {
            LazyChildList component = new LazyChildList(GetOwner());
            component.ReadElements(reader);
            components[i] = component;
        }
    }
}
