/*
 * Opens a readable, seekable PDF byte stream and builds a map from object numbers to
 * DeferredOffset entries, so that objects are parsed only when asked for. The constructor does all
 * the reading. It finds the header, may cut off bytes after the end marker, follows the start
 * pointer to the last cross-reference section, reads its trailer, and then walks back-linked
 * earlier sections. When markers are missing and the writer allows it, it calls
 * PdfObjectParser.RebuildXref instead. Resolve turns references into objects through each entry's
 * parser and caches the result; compressed entries use LazyRegion with per-stream parsers and
 * decoded object streams cached here. Dispose releases these caches and the underlying stream.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

internal sealed class PdfReader
{
    private readonly Stream stream;
    private SeekableStreamReader lexer;
    private PdfObjectParser parser;
    /// <summary>
    /// Object number to entry. A key is never overwritten, so the section read first wins; the
    /// constructor reads the newest section first and then follows back-links.
    /// </summary>
    internal Dictionary<long, DeferredOffset> entries;
    private PropertyBag3 trailer;
    private ValueReference catalog;
    /// <summary>
    /// One parser per object stream instance, so repeated lookups into the same compressed stream
    /// reuse one in-memory reader.
    /// </summary>
    private readonly Dictionary<PdfStream2, PdfObjectParser> streamParsers = new Dictionary<PdfStream2, PdfObjectParser>();
    /// <summary>
    /// Decoded object streams keyed by their own object number, filled lazily by GetObjectStream.
    /// </summary>
    private readonly Dictionary<long, PdfStream2> objectStreams = new Dictionary<long, PdfStream2>();
    private long xrefOffset;
    private StandardSecurityHandler decryptor;
    private DocumentWriter2 writer;
    /// <summary>
    /// Start number of the table subsection currently read by ReadXrefTable; it is decremented when
    /// leading free rows are skipped.
    /// </summary>
    internal long firstObjectNumber;
    internal long baseObjectNumber;
    internal long subsectionCount;
    /// <summary>
    /// Every entry seen for each object number, in reading order, including entries shadowed in
    /// entries.
    /// </summary>
    private Dictionary<long, List<DeferredOffset>> xrefIndex = new Dictionary<long, List<DeferredOffset>>();
    /// <summary>
    /// Set when offsets or back-links were shifted by headerOffset, or when a positive header
    /// offset was accepted without a rebuild.
    /// </summary>
    private bool repaired;
    internal bool forceRebuild;
    /// <summary>
    /// Position just past the header and the whitespace after it; a nonzero value shifts stored
    /// offsets when they are used.
    /// </summary>
    private long headerOffset;
    /// <summary>
    /// True when the writer has a documentModel; some non-fatal problems are then added to its
    /// Errors list instead of being ignored.
    /// </summary>
    internal bool collectErrors;

    /// <summary>
    /// A run of Count consecutive object numbers starting at First, taken from a cross-reference
    /// stream's index array or from its count entry alone.
    /// </summary>
    private struct XrefSubsection
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public int First;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public int Count;

        public XrefSubsection(int first, int count)
        {
            this.First = first;
            this.Count = count;
        }

        /// <summary>
        /// Used when the stream has no index array; numbering then starts at object zero.
        /// </summary>
        public XrefSubsection(int count)
        {
            this.First = 0;
            this.Count = count;
        }
    }

    /// <summary>
    /// Both readability and seekability are required because the reader repeatedly searches
    /// backwards from the end and jumps between offsets.
    /// </summary>
    public PdfReader(Stream stream, DocumentWriter2 writer)
    {
        if (stream == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75617917));
        }
        if (!stream.CanSeek || !stream.CanRead)
        {
            throw new LayoutException(StringResolver.Decode(-75617890));
        }
        if (writer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75617885));
        }
        if (writer.documentModel != null)
        {
            this.collectErrors = true;
        }
        this.forceRebuild = writer.leaveOpen;
        this.stream = stream;
        // FindHeaderOffset rewinds the stream to zero before returning; a negative result means no
        // header was found in any chunk.
        int headerIndex = this.FindHeaderOffset();
        if (headerIndex < 0)
        {
            throw new FontException(StringResolver.Decode(-75617858));
        }
        this.writer = writer;
        this.entries = new Dictionary<long, DeferredOffset>();
        // The shared lexer and parser are created lazily over the original stream; both may be
        // replaced below by ones over a truncated copy.
        SeekableStreamReader reader = this.GetLexer();
        PdfObjectParser objectParser = this.GetParser();
        reader.SetPosition((long) headerIndex);
        reader.SkipWhitespace();
        // For example, three stray bytes before the header give headerIndex 3, and headerOffset is
        // 3 plus any whitespace skipped after the header.
        this.headerOffset = reader.GetPosition();
        // Seeking to the end leaves position holding the stream length, which is the reference
        // point for checking data after the end marker.
        long position = reader.Seek(0L, SeekOrigin.End);
        // CheckEndOfFile throws when the start keyword is absent from every tail window, unless
        // the writer's leaveOpen flag allows repair.
        this.CheckEndOfFile();
        long eofPosition = reader.FindPrevious(StringResolver.Decode(-75617944));
        if (eofPosition != -1L)
        {
            // Extra bytes follow the marker. If the next token is non-empty and starts with
            // neither a zero byte nor '0', only the bytes up to the marker are copied into a
            // MemoryStream. The lexer and parser are then swapped to that copy so all later
            // parsing ignores the tail. The stream field still refers to the full original stream.
            if (position != (eofPosition + 5L))
            {
                reader.SetPosition(eofPosition + 5L);
                string token = reader.ReadToken();
                if ((token != string.Empty) && ((token[0] != '\0') && (token[0] != '0')))
                {
                    MemoryStream truncated = new MemoryStream();
                    this.stream.Position = 0L;
                    byte[] buffer = new byte[eofPosition + 5L];
                    this.stream.Read(buffer, 0, buffer.Length);
                    truncated.Write(buffer, 0, buffer.Length);
                    reader = new SeekableStreamReader(truncated);
                    objectParser = new PdfObjectParser(this, reader, this.writer);
                    this.lexer = reader;
                    this.parser = objectParser;
                }
            }
        }
        else
        {
            // No end marker: record an error when collecting, then search onward from the end of
            // the stream.
            if (this.collectErrors)
            {
                FontException error = new FontException(StringResolver.Decode(-75617948));
                writer.documentModel.Errors.Add(error);
            }
            reader.SetPosition(position);
        }
        long searchStart = reader.GetPosition();
        position = reader.FindPrevious(StringResolver.Decode(-75618019));
        long startxrefPosition = position;
        bool xrefFound = false;
        // The start keyword was not found. Each variant of it with one character removed is tried,
        // dropping the first character first, resetting the search point between tries. The first
        // hit at a positive position is used, and the line read after it is parsed as a number,
        // which throws if it is not numeric.
        if (position < 0L)
        {
            reader.SetPosition(searchStart);
            string keyword = StringResolver.Decode(-75618019);
            for (int i = 0; i < keyword.Length; i++)
            {
                string partial = keyword.Remove(i, 1);
                position = reader.FindPrevious(partial);
                if (position > 0L)
                {
                    break;
                }
                reader.SetPosition(searchStart);
            }
            reader.SetPosition(reader.GetPosition() + 9L);
            position = Convert.ToInt64(reader.ReadLine());
            // Without the writer's leaveOpen flag a missing start keyword is fatal; with it, the
            // whole table is rebuilt by scanning.
            if (writer.leaveOpen)
            {
                objectParser.RebuildXref(this.entries, this);
            }
            else
            {
                throw new Exception(StringResolver.Decode(-75618003));
            }
            // After a rebuild, the last occurrence of the section keyword is preferred as the
            // trailer position.
            long lastXref = reader.FindPrevious(StringResolver.Decode(-75618608));
            if (lastXref != -1L)
            {
                position = lastXref;
            }
            objectParser.Seek(position);
        }
        else
        {
            // Normal path: parse the number after the start keyword and keep it as xrefOffset
            // before jumping there.
            objectParser.Seek(position);
            position = objectParser.ReadStartXref();
            this.xrefOffset = position;
            objectParser.Seek(position);
            // When bytes precede the header, the section keyword is first looked for forward from
            // the pointed position. If it is absent, the pointer is shifted by the header offset
            // (pointer 1000 with headerOffset 3 gives 1003) and only the raw stream position is
            // set.
            if (this.headerOffset != 0L)
            {
                long nextXref = 0L;
                nextXref = reader.FindNext(StringResolver.Decode(-75618608));
                if (nextXref == -1L)
                {
                    xrefFound = false;
                    position += this.headerOffset;
                    this.stream.Position = position;
                }
                else
                {
                    position = nextXref;
                    objectParser.Seek(position);
                    xrefFound = true;
                }
            }
        }
        // The line at the current position must contain one of the two section markers; otherwise
        // the next line is tried, and failing that the reader is repositioned depending on
        // leaveOpen.
        string line = reader.ReadLine();
        if ((!line.Contains(StringResolver.Decode(-75618608)) && !line.Contains(StringResolver.Decode(-75618577))) && !xrefFound)
        {
            long nextLinePosition = reader.GetPosition();
            string nextLine = reader.ReadLine();
            if (nextLine.Contains(StringResolver.Decode(-75618608)))
            {
                line = nextLine;
                position = nextLinePosition;
            }
            else if (writer.leaveOpen)
            {
                reader.SetPosition(startxrefPosition);
            }
            else
            {
                reader.SetPosition(nextLinePosition);
            }
        }
        // Direct writing cannot continue without a located section, so the writer is switched to
        // repair mode. Because writeDirect is now false, the next block's condition can hold.
        if ((writer.writeDirect && !line.Contains(StringResolver.Decode(-75618608))) && (!line.Contains(StringResolver.Decode(-75618577)) && !xrefFound))
        {
            writer.writeDirect = false;
            writer.leaveOpen = true;
            this.forceRebuild = true;
        }
        // Still no section: clamp a pointer past the end to the last start keyword and prefer the
        // nearest section keyword before or after it. A rebuild is done only when leaveOpen is
        // set.
        if ((!line.Contains(StringResolver.Decode(-75618608)) && !line.Contains(StringResolver.Decode(-75618577))) && (!xrefFound && !writer.writeDirect))
        {
            if (position > this.stream.Length)
            {
                position = this.stream.Length;
                reader.SetPosition(position);
                position = reader.FindPrevious(StringResolver.Decode(-75618019));
            }
            long xrefPosition = reader.FindPrevious(StringResolver.Decode(-75618608));
            if (xrefPosition != -1L)
            {
                position = xrefPosition;
            }
            if (writer.leaveOpen)
            {
                if (xrefPosition == -1L)
                {
                    xrefPosition = reader.FindNext(StringResolver.Decode(-75618608));
                    if (xrefPosition != -1L)
                    {
                        position = xrefPosition;
                    }
                }
                objectParser.RebuildXref(this.entries, this);
            }
            objectParser.Seek(position);
        }
        else if (this.forceRebuild)
        {
            if (line != StringResolver.Decode(-75618608))
            {
                long candidate = reader.FindPrevious(StringResolver.Decode(-75618608));
                if (candidate != -1L)
                {
                    position = candidate;
                }
                if (candidate == -1L)
                {
                    candidate = reader.FindNext(StringResolver.Decode(-75618608));
                    if (candidate != -1L)
                    {
                        position = candidate;
                    }
                }
            }
            objectParser.RebuildXref(this.entries, this);
            objectParser.Seek(position);
            xrefFound = false;
        }
        reader.SetPosition(position);
        try
        {
            // ReadTrailer fills entries from the section at position and returns its trailer
            // dictionary; any failure is replaced by a generic exception.
            this.trailer = objectParser.ReadTrailer(this.entries, this) as PropertyBag3;
        }
        catch (Exception)
        {
            throw new Exception(StringResolver.Decode(-75618587));
        }
        PropertyBag3 current = this.trailer;
        // Offsets of sections already read; a back-link to one of them ends the walk, so cyclic
        // links cannot loop forever.
        HashSet<long> visited = new HashSet<long>();
        visited.Add(position);
        // Follows the trailer entry whose numeric value is an offset to an earlier section.
        while (current.ContainsKey2(StringResolver.Decode(-75618658)))
        {
            long previous;
            // The back-link value is shifted in place inside the trailer dictionary. For example,
            // link 500 with headerOffset 3 becomes 503. Under forceRebuild with a zero offset the
            // value is unchanged, but repaired is still set.
            if ((this.headerOffset != 0L) || this.forceRebuild)
            {
                NumericValue previousValue = current.GetValue(StringResolver.Decode(-75618658)) as NumericValue;
                previousValue.SetIntValue(previousValue.IntValue() + ((int) this.headerOffset));
                this.repaired = true;
            }
            previous = ((NumericValue) current.GetValue(StringResolver.Decode(-75618658))).IntValue();
            if (!visited.Add(previous))
            {
                break;
            }
            // A separate reader over the base stream checks the target without moving the shared
            // lexer.
            SeekableStreamReader probe = new SeekableStreamReader(this.lexer.GetBaseStream());
            probe.SetPosition(previous);
            if (!probe.ReadToken().Equals(StringResolver.Decode(-75618608)))
            {
                string numberToken = probe.ReadToken();
                int number = 0;
                // When the target does not start with the section keyword, it is accepted only if
                // the next token is an integer from 0 to 9 followed by the alternative marker
                // checked earlier; otherwise the table is rebuilt and the walk stops.
                if ((int.TryParse(numberToken, out number) && (number >= 0)) && ((number <= 9) && probe.ReadToken().Equals(StringResolver.Decode(-75618577))))
                {
                    objectParser.Seek(previous);
                    current = objectParser.ReadTrailer(this.entries, this) as PropertyBag3;
                    continue;
                }
                objectParser.RebuildXref(this.entries, this);
                break;
            }
            objectParser.Seek(previous);
            current = objectParser.ReadTrailer(this.entries, this) as PropertyBag3;
            // The main trailer's count entry is raised to the largest value seen in older
            // sections; a trailer with 40 and an earlier one with 55 leaves 55.
            if (((current.ContainsKey2(StringResolver.Decode(-75527534)) && this.trailer.ContainsKey2(StringResolver.Decode(-75527534))) && (((NumericValue) current.GetValue(StringResolver.Decode(-75527534))).IntValue() > ((NumericValue) this.trailer.GetValue(StringResolver.Decode(-75527534))).IntValue())))
            {
                ((NumericValue) this.trailer.GetValue(StringResolver.Decode(-75527534))).SetIntValue(((NumericValue) current.GetValue(StringResolver.Decode(-75527534))).IntValue());
            }
        }
        // Header offset with a section found by forward search: every entry is replaced by a
        // Normal entry with no region at its offset plus headerOffset, so offset 120 with
        // headerOffset 3 becomes 123.
        if ((this.headerOffset != 0L) && xrefFound)
        {
            long[] keys = new long[this.entries.Count];
            this.entries.Keys.CopyTo(keys, 0);
            for (int i = 0; i < keys.Length; i++)
            {
                long key = keys[i];
                DeferredOffset entry = this.entries[key];
                this.entries[key] = new DeferredOffset(EntryKind2.Normal, entry.ResolveOffset() + this.headerOffset, null, this);
            }
            this.repaired = true;
            return;
        }
        // A positive header offset accepted without rebuild or shifting, where the last trailer
        // read has no back-link, still marks the reader as repaired.
        if (((this.headerOffset != 0L) && (this.headerOffset > 0L)) && ((!this.forceRebuild && !this.repaired) && !current.ContainsKey2(StringResolver.Decode(-75618658))))
        {
            this.repaired = true;
        }
    }

    /// <summary>
    /// Builds a reader with no parsing: no trailer, and an empty entry map; lexer and parser are
    /// created on first request. The flag argument only selects this overload.
    /// </summary>
    internal PdfReader(Stream stream, DocumentWriter2 writer, bool empty)
    {
        this.stream = stream;
        this.writer = writer;
        this.entries = new Dictionary<long, DeferredOffset>();
    }

    /// <summary>
    /// Returns null rather than throwing for object numbers absent from entries.
    /// </summary>
    internal DeferredOffset this[long objectNumber]
    {
        get
        {
            object entry = this.entries.ContainsKey(objectNumber) ? this.entries[objectNumber] : null;
            if (entry == null)
            {
                return null;
            }
            return (entry as DeferredOffset);
        }
    }

    /// <summary>
    /// Returns the live dictionary, not a copy; it is null after Dispose.
    /// </summary>
    internal Dictionary<long, List<DeferredOffset>> GetXrefIndex()
    {
        return this.xrefIndex;
    }

    public long GetObjectCount()
    {
        return ((long) this.entries.Count);
    }

    /// <summary>
    /// The root entry of the trailer is looked up once and cached; it must be a reference,
    /// otherwise a LayoutException is thrown.
    /// </summary>
    public ValueReference GetCatalog()
    {
        if (this.catalog == null)
        {
            PdfObject2 root = this.GetTrailer().GetValue(StringResolver.Decode(-75618667));
            if (root is ValueReference)
            {
                this.catalog = root as ValueReference;
            }
            else
            {
                throw new LayoutException(StringResolver.Decode(-75618656));
            }
        }
        return this.catalog;
    }

    internal Stream GetStream()
    {
        return this.stream;
    }

    internal long GetXrefOffset()
    {
        return this.xrefOffset;
    }

    public SeekableStreamReader GetLexer()
    {
        if (this.lexer == null)
        {
            this.lexer = new SeekableStreamReader(this.stream);
        }
        return this.lexer;
    }

    public PdfObjectParser GetParser()
    {
        if (this.parser == null)
        {
            this.parser = new PdfObjectParser(this, this.GetLexer(), this.writer);
        }
        return this.parser;
    }

    internal PropertyBag3 GetTrailer()
    {
        return this.trailer;
    }

    internal bool IsRepaired()
    {
        return this.repaired;
    }

    internal StandardSecurityHandler GetDecryptor()
    {
        return this.decryptor;
    }

    /// <summary>
    /// Null is rejected. Once set, Resolve marks compressed objects and GetObjectStream may pass
    /// the handler to the object stream.
    /// </summary>
    internal void SetDecryptor(StandardSecurityHandler handler)
    {
        if (handler == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75618727));
        }
        this.decryptor = handler;
    }

    /// <summary>
    /// Scans 1024-byte windows backwards from the end for the start keyword. Each step moves back
    /// 1024 minus 9 bytes, so consecutive windows overlap by nine bytes. For a 500-byte stream the
    /// only window starts at offset 1 and the next offset is -1014, so a miss ends with a negative
    /// offset and throws unless leaveOpen is set.
    /// </summary>
    private void CheckEndOfFile()
    {
        long chunkSize = 1024L;
        long offset = this.stream.Length - chunkSize;
        if (offset < 1L)
        {
            offset = 1L;
        }
        byte[] buffer = new byte[chunkSize];
        while (offset > 0L)
        {
            this.stream.Seek(offset, SeekOrigin.Begin);
            this.stream.Read(buffer, 0, (int) chunkSize);
            string text = Encoding.Default.GetString(buffer);
            if (text.LastIndexOf(StringResolver.Decode(-75618019)) >= 0)
            {
                break;
            }
            offset = (offset - chunkSize) + 9L;
        }
        if ((offset < 0L) && !this.writer.leaveOpen)
        {
            throw new Exception(StringResolver.Decode(-75618705));
        }
    }

    /// <summary>
    /// Non-references are returned unchanged, and an object number with no entry yields a new
    /// ParameterSlot. Otherwise the object is parsed once and stored in entry.Value, so later calls
    /// return the same instance.
    /// </summary>
    public PdfObject2 Resolve(PdfObject2 value)
    {
        PdfObject2 result;
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75618778));
        }
        if (!(value is IKey))
        {
            return value;
        }
        IKey key = value as IKey;
        DeferredOffset entry = this[key.ObjectNumber];
        if (entry == null)
        {
            return new ParameterSlot();
        }
        // The writer's resolving state is passed to the entry's own parser before parsing.
        if (this.writer.IsResolving())
        {
            entry.GetStream().SetResolving(true);
        }
        PdfObjectParser objectParser = entry.GetStream();
        long offset = entry.ResolveOffset();
        if (entry.Value != null)
        {
            result = entry.Value;
        }
        else if (entry.GetReference() == null)
        {
            result = objectParser.ParseObjectAt(offset);
        }
        else
        {
            result = this.ReadObjectAt(objectParser, offset);
            if (this.GetDecryptor() != null)
            {
                MarkDecrypted(result, 0);
            }
        }
        entry.Value = result;
        return result;
    }

    /// <summary>
    /// Flags strings as decrypted and exempt from further decryption, makes dictionaries read-only,
    /// and recurses through dictionary values and array items. Nesting deeper than 64 levels is
    /// left untouched.
    /// </summary>
    private static void MarkDecrypted(PdfObject2 value, int depth)
    {
        if ((value != null) && (depth <= 0x40))
        {
            TextValue text = value as TextValue;
            if (text != null)
            {
                text.SetDecrypted(true);
                text.SetSkipDecryption(true);
            }
            else
            {
                PropertyBag3 dictionary = value as PropertyBag3;
                if (dictionary != null)
                {
                    dictionary.SetReadOnly(true);
                    foreach (PdfObject2 item in dictionary.GetEntries().Values)
                    {
                        MarkDecrypted(item, depth + 1);
                    }
                }
                else
                {
                    ObjectArray2 array = value as ObjectArray2;
                    if (array != null)
                    {
                        foreach (PdfObject2 item in array)
                        {
                            MarkDecrypted(item, depth + 1);
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Resolves the value and returns the stream's bytes; a result that is not a stream gives null.
    /// </summary>
    public byte[] GetDecodedBytes(PdfObject2 value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75618755));
        }
        PdfStream2 pdfStream = this.Resolve(value) as PdfStream2;
        if (pdfStream != null)
        {
            return pdfStream.GetBytes();
        }
        return null;
    }

    /// <summary>
    /// Decodes the stream's filters, then reads its subsections in order. The returned byte index
    /// is carried from one to the next because all rows are packed back to back: with widths 1, 2,
    /// 1 a row is 4 bytes, so a first subsection of 3 rows ends at 12, where the second begins.
    /// </summary>
    internal void ReadObjectStream(PdfStream2 xrefStream, Dictionary<long, DeferredOffset> target)
    {
        if (xrefStream == null)
        {
            throw new LayoutException(StringResolver.Decode(-75618656));
        }
        xrefStream.ApplyFilterChain();
        List<PdfReader.XrefSubsection> subsections = this.GetSubsections(xrefStream);
        int offset = 0;
        using (List<PdfReader.XrefSubsection>.Enumerator enumerator = subsections.GetEnumerator())
        {
            while (enumerator.MoveNext())
            {
                PdfReader.XrefSubsection current = enumerator.Current;
                offset = this.ReadSubsection(xrefStream, current, target, offset);
            }
        }
    }

    /// <summary>
    /// Reads a subsection's start number and row count, then for each row an offset, a generation
    /// and a type. Only 'n' rows create entries. A non-'n' row with offset 0 and generation 65535
    /// under a nonzero start lowers the start by one. If it is row 0 the base moves too: header "1
    /// 3" with such a first row numbers row 1 as object 1.
    /// </summary>
    internal void ReadXrefTable(PdfObjectParser parser, Dictionary<long, DeferredOffset> target)
    {
        this.firstObjectNumber = ((NumericValue) parser.ReadObject()).IntValue();
        this.baseObjectNumber = this.firstObjectNumber;
        this.subsectionCount = ((NumericValue) parser.ReadObject()).IntValue();
        for (int i = 0; i < this.subsectionCount; i++)
        {
            long objectNumber;
            long offset = ((NumericValue) parser.ReadObject()).LongValue();
            int generation = ((NumericValue) parser.ReadObject()).IntValue();
            if (parser.ReadEntryType() == 'n')
            {
                DeferredOffset entry = new DeferredOffset(EntryKind2.Normal, offset, null, this);
                objectNumber = 0L;
                // Both branches yield baseObjectNumber + i, since the first branch runs only when
                // the two numbers are equal.
                if (this.baseObjectNumber == this.firstObjectNumber)
                {
                    objectNumber = this.firstObjectNumber + ((long) i);
                }
                else
                {
                    objectNumber = this.baseObjectNumber + ((long) i);
                }
                if (!target.ContainsKey(objectNumber))
                {
                    target[objectNumber] = entry;
                }
                this.AddToIndex(objectNumber, entry);
            }
            else if (((this.firstObjectNumber != 0L) && (offset == 0L)) && (generation == 0xffff))
            {
                this.firstObjectNumber -= 1L;
                if (i == 0)
                {
                    this.baseObjectNumber = this.firstObjectNumber;
                }
            }
        }
    }

    private void AddToIndex(long objectNumber, DeferredOffset entry)
    {
        if (this.xrefIndex.ContainsKey(objectNumber))
        {
            this.xrefIndex[objectNumber].Add(entry);
        }
        else
        {
            List<DeferredOffset> list = new List<DeferredOffset>();
            list.Add(entry);
            this.xrefIndex.Add(objectNumber, list);
        }
    }

    /// <summary>
    /// A null region means the object lives in the file itself, so the main parser is used.
    /// Otherwise a parser over a read-only copy of the container stream's bytes is created once per
    /// stream and cached.
    /// </summary>
    internal PdfObjectParser GetParserFor(LazyRegion region)
    {
        if (region == null)
        {
            return this.parser;
        }
        PdfStream2 key = region.GetValue();
        PdfObjectParser streamParser = null;
        if (this.streamParsers.ContainsKey(key))
        {
            streamParser = this.streamParsers[key];
        }
        if (streamParser == null)
        {
            SeekableStreamReader reader = new SeekableStreamReader(new MemoryStream(key.GetBytes(), false));
            streamParser = new PdfObjectParser(this, reader, this.writer);
            this.streamParsers[key] = streamParser;
        }
        return streamParser;
    }

    /// <summary>
    /// Passed to LazyRegion as a ValueTransform. It loads the container object through its own
    /// entry, applies the decryptor only when one exists and its GetEncryptMetadata is false,
    /// decodes filters, and caches the result by object number.
    /// </summary>
    private PdfStream2 GetObjectStream(long objectNumber)
    {
        PdfStream2 objectStream = null;
        if (this.objectStreams.ContainsKey(objectNumber))
        {
            objectStream = this.objectStreams[objectNumber];
        }
        if (objectStream == null)
        {
            DeferredOffset entry = this[objectNumber];
            objectStream = entry.GetStream().ParseObjectAt(entry.ResolveOffset()) as PdfStream2;
            if ((this.GetDecryptor() != null) && !this.GetDecryptor().GetEncryptMetadata())
            {
                objectStream.Write2(this.GetDecryptor(), objectNumber);
            }
            objectStream.ApplyFilterChain();
            this.objectStreams[objectNumber] = objectStream;
        }
        return objectStream;
    }

    /// <summary>
    /// The stream's count entry must be nonzero. Without an index array a single subsection covers
    /// objects 0 to count-1. Otherwise the array must hold an even number of values, read as pairs:
    /// [10 2 40 3] gives (10,2) and (40,3).
    /// </summary>
    private List<PdfReader.XrefSubsection> GetSubsections(PdfStream2 xrefStream)
    {
        int index;
        List<PdfReader.XrefSubsection> items = new List<PdfReader.XrefSubsection>();
        int size = 0;
        size = ((NumericValue) xrefStream.GetValue(StringResolver.Decode(-75527534))).IntValue();
        if (size == 0)
        {
            throw new LayoutException(StringResolver.Decode(-75618656));
        }
        PdfObject2 indexValue = xrefStream.GetValue(StringResolver.Decode(-75618360));
        if (indexValue == null)
        {
            items.Add(new PdfReader.XrefSubsection(size));
            return items;
        }
        ObjectArray2 array = this.Resolve(indexValue) as ObjectArray2;
        if (array == null)
        {
            throw new LayoutException(StringResolver.Decode(-75618656));
        }
        if ((array.GetCount() & 1) != 0)
        {
            throw new LayoutException(StringResolver.Decode(-75618656));
        }
        for (index = 0; index < array.GetCount(); index++)
        {
            int first = 0;
            int count = 0;
            first = ((NumericValue) array[index]).IntValue();
            index++;
            count = ((NumericValue) array[index]).IntValue();
            items.Add(new PdfReader.XrefSubsection(first, count));
        }
        return items;
    }

    /// <summary>
    /// Reads the field widths; a non-numeric width stays 0. A width larger than the data throws,
    /// and rows of total width zero are rejected when any rows are expected.
    /// </summary>
    private int ReadSubsection(PdfStream2 xrefStream, PdfReader.XrefSubsection subsection, Dictionary<long, DeferredOffset> target, int offset)
    {
        int row;
        ObjectArray2 widthArray = this.Resolve(xrefStream.GetValue(StringResolver.Decode(-75685414))) as ObjectArray2;
        long fieldCount = widthArray.GetCount();
        long[] widths = new long[fieldCount];
        for (int i = 0; i < fieldCount; i++)
        {
            NumericValue width = widthArray[i] as NumericValue;
            if (width != null)
            {
                widths[i] = width.LongValue();
            }
        }
        long[] fields = new long[fieldCount];
        int index = offset;
        byte[] data = xrefStream.GetBytes();
        long rowSize = 0L;
        for (int i = 0; i < fieldCount; i++)
        {
            if (widths[i] > data.Length)
            {
                throw new LayoutException(StringResolver.Decode(-75618656));
            }
            if (widths[i] > 0L)
            {
                rowSize += widths[i];
            }
        }
        if ((subsection.Count > 0) && (rowSize == 0L))
        {
            throw new LayoutException(StringResolver.Decode(-75618656));
        }
        for (row = 0; row < subsection.Count; row++)
        {
            // Each row must fit entirely in the remaining data before any field is read.
            if ((index < 0) || ((index + rowSize) > data.Length))
            {
                throw new LayoutException(StringResolver.Decode(-75618656));
            }
            for (long j = 0L; j < fieldCount; j++)
            {
                long field = 0L;
                // A zero-width first field defaults the type to 1; otherwise it starts at 0 and
                // accumulates bytes.
                if (j == 0L)
                {
                    if (widths[j] > 0L)
                    {
                        field = 0L;
                    }
                    else
                    {
                        field = 1L;
                    }
                }
                int k = 0;
                // Fields are big-endian: bytes 0x01 0x02 give 258.
                while (k < widths[j])
                {
                    field = field << 8;
                    field += data[index++];
                    k++;
                }
                fields[j] = field;
            }
            long startPosition = 0L;
            LazyRegion region = null;
            // Type 1 holds a file offset, shifted by the header offset when one exists or a
            // rebuild was forced. Type 2 holds the container stream number and the index inside
            // it, read lazily through GetObjectStream.
            if (fields[0] == 1L)
            {
                if ((this.headerOffset != 0L) || this.forceRebuild)
                {
                    startPosition = fields[1] + this.headerOffset;
                }
                else
                {
                    startPosition = fields[1];
                }
            }
            else if (fields[0] == 2L)
            {
                region = new LazyRegion(fields[1], fields[2], new ValueTransform(this.GetObjectStream));
            }
            DeferredOffset entry = null;
            // Type 0 rows create no entry; any other nonzero type gets an entry keyed by First
            // plus the row number, first one kept.
            if (fields[0] != 0L)
            {
                entry = new DeferredOffset((EntryKind2) fields[0], startPosition, region, this);
            }
            if (entry != null)
            {
                long key = subsection.First + row;
                if (!target.ContainsKey(key))
                {
                    target[key] = entry;
                }
                this.AddToIndex(key, entry);
            }
        }
        return index;
    }

    /// <summary>
    /// Moves the given parser to the position and reads the single object found there.
    /// </summary>
    private PdfObject2 ReadObjectAt(PdfObjectParser objectParser, long position)
    {
        objectParser.SetPosition(position);
        return objectParser.ReadObject();
    }

    /// <summary>
    /// Reads the stream forward in 1024-byte chunks decoded as ASCII and searches each chunk for
    /// the header text. A hit at index 5 in the second chunk returns 1029. It returns -1 when the
    /// end is reached without a hit, and always rewinds the stream to zero.
    /// </summary>
    private int FindHeaderOffset()
    {
        int index = 0;
        byte[] buffer = null;
        long offset = 0L;
        long chunkSize = 1024L;
        do
        {
            buffer = new byte[chunkSize];
            this.stream.Position = offset;
            int count = (int) chunkSize;
            if ((this.stream.Length - offset) < count)
            {
                count = (int) (this.stream.Length - offset);
            }
            this.stream.Read(buffer, 0, count);
            index = Encoding.ASCII.GetString(buffer).IndexOf(StringResolver.Decode(-75618364));
            if (index >= 0)
            {
                index += (int) offset;
            }
            offset = this.stream.Position;
        }
        while ((index < 0) && (this.GetStream().Position != this.GetStream().Length));
        this.stream.Position = 0L;
        return index;
    }

    /// <summary>
    /// Releases cached object streams, clears the indexes, disposes the underlying stream and
    /// releases or clears the trailer. Lexer and parser are dropped, so the reader cannot be used
    /// afterwards.
    /// </summary>
    internal void Dispose()
    {
        if (this.objectStreams != null)
        {
            foreach (KeyValuePair<long, PdfStream2> pair in this.objectStreams)
            {
                pair.Value.ReleaseStream();
            }
        }
        if (this.xrefIndex != null)
        {
            this.xrefIndex.Clear();
            this.xrefIndex = null;
        }
        this.objectStreams.Clear();
        this.catalog = null;
        this.stream.Dispose();
        this.stream.Close();
        if (this.trailer != null)
        {
            if (this.trailer is PdfStream2)
            {
                (this.trailer as PdfStream2).ReleaseStream();
            }
            else
            {
                this.trailer.Clear5();
            }
        }
        this.parser = null;
        this.lexer = null;
        if (this.entries != null)
        {
            this.entries.Clear();
            this.entries = null;
        }
    }
}
