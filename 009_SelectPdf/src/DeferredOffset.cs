/// <summary>
/// Holds the byte offset of a parsed object and works it out lazily when the stored offset is zero
/// and the object sits in a packed region. Resolving opens a parser for the region the first time
/// one is needed, reads number pairs from the region's start, and adds a base value taken from the
/// region's dictionary. Converting to long runs the same resolution.
/// </summary>
internal sealed class DeferredOffset
{
    private EntryKind2 kind;

    private LazyRegion region;

    private PdfObjectParser parser;

    private long offset;

    private PdfReader reader;

    public PdfObject2 Value;

    public DeferredOffset(EntryKind2 kind, long offset, LazyRegion region, PdfReader reader)
    {
        this.kind = kind;
        this.offset = offset;
        this.region = region;
        this.reader = reader;
    }

    public EntryKind2 GetSource()
    {
        return kind;
    }

    public PdfObjectParser GetStream()
    {
        if (parser == null)
        {
            parser = reader.GetParserFor(region);
        }
        return parser;
    }

    /// <summary>
    /// Zero marks an unresolved offset. A nonzero result is cached in the field, so parsing repeats
    /// only while the result is zero. Without a region, zero is returned.
    /// </summary>
    public long ResolveOffset()
    {
        if (offset == 0L)
        {
            PdfObjectParser objectParser = GetStream();
            objectParser.qju(0L);
            long count = 0L;
            if (GetReference() != null)
            {
                NumericValue countValue = GetReference().GetValue().GetValue(StringResolver.Decode(-75685673)) as NumericValue;
                if (countValue != null)
                {
                    count = countValue.LongValue();
                }
                long index = GetReference().GetLength();
                // If the count entry is missing or not numeric, count stays 0 and every index is
                // rejected.
                if (index < 0L || index >= count)
                {
                    throw new LayoutException(StringResolver.Decode(-75618492) + GetReference().GetOffset().ToString());
                }
                long entryOffset = 0L;
                // Each pass reads two numbers and keeps the second one at the target index. For
                // example, index 1 over "5 0 7 40" with a base of 100 yields 40 + 100 = 140.
                for (long i = 0L; i <= index; i++)
                {
                    NumericValue entry = objectParser.qjz() as NumericValue;
                    entry = objectParser.qjz() as NumericValue;
                    if (i == index && entry != null)
                    {
                        entryOffset = entry.LongValue();
                    }
                }
                offset = entryOffset;
                long first = ((NumericValue)GetReference().GetValue().GetValue(StringResolver.Decode(-75618437))).IntValue();
                offset += first;
            }
        }
        return offset;
    }

    public LazyRegion GetReference()
    {
        return region;
    }

    public static implicit operator long(DeferredOffset value)
    {
        return value.ResolveOffset();
    }
}
