/*
 * Locates and loads a PDF stream's cross-reference data when a CrossReferenceReader is
 * constructed, filling ObjectTable and keeping the first trailer dictionary. The constructor does
 * all the work in order: check the stream, get the xref offset from xpy, build a reader and
 * parser, copy the bytes up to %%EOF into memory when a token follows it, find the trailer, then
 * follow each Prev link. ObjectEntry records hold each object's state and offset and refer back to
 * this reader as their owner.
 */
using System;
using System.Collections;
using System.IO;

internal sealed partial class CrossReferenceReader
{
    private Hashtable objectCache = new Hashtable();
    private Hashtable streamCache = new Hashtable();

    internal long FirstOffset = 0;
    internal long LastOffset = 0;
    private bool offsetsAdjusted = false;

    private Stream source = null;
    private StreamTextReader textReader = null;
    private PdfParser pdfParser = null;

    internal Hashtable ObjectTable = null;

    private NamedObjectTable trailer = null;
    private RevisionKey revisionKey = null;
    private long startXref = 0;
    private EncryptedSettings encryptedSettings = null;

    /// <summary>
    /// Takes a long and returns a BufferedPayload; StreamSegment stores one as its lengthResolver.
    /// </summary>
    public delegate BufferedPayload ObjectResolver(long p0);

    // Reflects contents of cross reference table
    public enum EntryState
    {
        Free = 0,
        Normal = 1,
        /// <summary>
        /// Takes the value 2, one past Normal.
        /// </summary>
        Packed // for objects located in object streams
    }

    #region Structs
    /// <summary>
    /// Pairs an object number with its generation; the one-argument constructor sets the generation
    /// to 0.
    /// </summary>
    private struct ObjectRef
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public int Generation;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public int Number;

        public ObjectRef(int generation, int number)
        {
            Generation = generation;
            Number = number;
        }

        public ObjectRef(int number)
        {
            Generation = 0;
            Number = number;
        }
    }
    #endregion

    /// <summary>
    /// Throws a plain Exception when the stream is null, is not both readable and seekable, or when
    /// xpy returns a negative offset; apart from the Prev loop, parse errors also propagate out of
    /// this constructor.
    /// </summary>
    public CrossReferenceReader(Stream stream)
    {
        if (stream == null)
        {
            throw new Exception("stream is null");
        }
        if (!stream.CanSeek || !stream.CanRead)
        {
            throw new Exception("stream capabilities exception ( CanSeek -> true, CanRead -> true )");
        }

        source = stream;
        long position;
        StreamTextReader reader = null;
        PdfParser parser = null;

        int xrefOffset = this.xpy();

        if (xrefOffset < 0)
        {
            throw new Exception("malformed Ici document ( exception at the begining of Ici )");
        }

        ObjectTable = new Hashtable();

        reader = this.xps();
        parser = this.xpt();

        // set the lexer to the xref position
        reader.SetPosition(xrefOffset);

        reader.SkipWhitespace();

        // startOffset is the first non-whitespace position at or after xrefOffset; when it is
        // nonzero it enables the trailer search and the offset shift below.
        long startOffset = reader.GetPosition();

        // Try to correct errors here
        position = reader.Seek(0, SeekOrigin.End);

        long eofPosition = reader.SeekForward("%%EOF");

        // Some pdf generation tools add data after %%EOF tag
        if (eofPosition != -1)
        {
            // The marker is five bytes, so eofPosition + 5 is where the file should end; a
            // 1000-byte stream with %%EOF at 990 leaves 5 extra bytes and enters this branch.
            if (position != eofPosition + 5)
            {
                reader.SetPosition(eofPosition + 5);

                string token = reader.ReadToken();

                // Only a non-empty token that does not start with NUL counts as trailing data;
                // then the first eofPosition + 5 bytes are copied into memory and replace the
                // local reader and parser. Only this path sets the textReader and pdfParser
                // fields, and source still refers to the caller's stream.
                if (token != string.Empty && token[0] != 0)
                {
                    MemoryStream buffer = new MemoryStream();
                    source.Position = 0;
                    byte[] array = new byte[eofPosition + 5];
                    source.Read(array, 0, array.Length);
                    buffer.Write(array, 0, array.Length);
                    reader = new StreamTextReader(buffer);
                    parser = new PdfParser(this, reader);
                    textReader = reader;
                    pdfParser = parser;
                }
            }
        }
        else
        {
            // With no %%EOF found, reading continues from the end of the stream.
            reader.SetPosition(position);
        }

        // get prev
        position = reader.SeekForward("prev");
        // The value gij returns becomes startXref and the base position for locating the trailer.
        parser.gik(position);
        position = parser.gij();

        startXref = position;

        bool hasTrailer = false;

        parser.gik(position);

        if (startOffset != 0)
        {
            long trailerPosition = 0;

            // A found "trailer" replaces position and sets hasTrailer, which also enables the
            // offset shift at the end; if none is found, the underlying stream, not the reader, is
            // moved back to position.
            trailerPosition = reader.FindStringPosition("trailer");
            if (trailerPosition == -1)
            {
                hasTrailer = false;
                source.Position = position;
            }
            else
            {
                position = trailerPosition;
                parser.gik(position);
                hasTrailer = true;
            }
        }
        // ReadLine gives null at the end of the stream; an offset past the end reads as an empty line.
        string line = reader.ReadLine() ?? string.Empty;

        // Sometimes XRef is malformed, so try to read through entire stream to find trailer
        if (!line.Contains("trailer") && !line.Contains("xref") && !hasTrailer)
        {
            if (position > source.Length)
            {
                position = source.Length;
                reader.SetPosition(position);
                position = reader.SeekForward("prev");
            }

            long trailerOffset = reader.SeekForward("trailer");

            if (trailerOffset != -1)
            {
                position = trailerOffset;
            }

            parser.gik(position);
        }

        reader.SetPosition(position);
        // Entries from this trailer and from every earlier revision all go into the same
        // ObjectTable.
        trailer = parser.gih(ObjectTable, this) as NamedObjectTable;
        NamedObjectTable current = trailer;

        // Each Prev value is read as a FixedValue offset; the walk stops when a dictionary has no
        // Prev or parsing throws, and entries already read are kept.
        while (current.ContainsName("Prev"))
        {
            position = (current.GetItem("Prev") as FixedValue).Value();
            parser.gik(position);

            // Process trailer
            try
            {
                current = parser.gih(ObjectTable, this) as NamedObjectTable;
            }
            catch
            {
                break;
            }
        }

        if (startOffset != 0 & hasTrailer)
        {
            // Keys are looked up as longs 1 through Count, and each entry is rebuilt as Normal
            // with no segment, its offset moved by startOffset: 500 with startOffset 12 becomes
            // 512.
            for (long index = 1; index <= ObjectTable.Count; index++)
            {
                ObjectEntry entry = (ObjectEntry)ObjectTable[index];
                // Update the offset to the new value
                ObjectTable[index] = new ObjectEntry(CrossReferenceReader.EntryState.Normal, entry.xqq() + startOffset, null, this);
            }
            offsetsAdjusted = true;
        }
    }

    public sealed class StreamSegment
    {
        private long offset;
        private long length;
        private BufferedPayload payload;
        private ObjectResolver lengthResolver;

        public StreamSegment(long offset, long length, ObjectResolver deleg_objLengthResolve)
        {
            this.offset = offset;
            this.length = length;
            lengthResolver = deleg_objLengthResolve;
        }
    }

    internal sealed partial class ObjectEntry
    {
        private CrossReferenceReader.EntryState state;
        private CrossReferenceReader.StreamSegment segment;
        private PdfParser parser;
        private long objectOffset;
        private CrossReferenceReader owner;

        public PdfObject Payload;

        /// <summary>
        /// The objectNum argument is stored as objectOffset; the rebuild loop passes a byte offset
        /// here.
        /// </summary>
        public ObjectEntry(EntryState state, long objectNum, StreamSegment segment, CrossReferenceReader parent)
        {
            this.state = state;
            objectOffset = objectNum;
            this.segment = segment;
            owner = parent;
        }

        /// <summary>
        /// Yields xqq(), the same value the rebuild loop adds startOffset to.
        /// </summary>
        public static implicit operator long(ObjectEntry entry) => entry.xqq();
    }
}
