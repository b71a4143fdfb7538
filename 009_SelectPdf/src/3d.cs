/*
 * Keeps string attributes in a local dictionary and mirrors each change into a PropertyBag3 and,
 * when one is attached, into the document info writer of a PdfaMetadataWriter; a fixed set of
 * reserved keys cannot be written. The other types are independent helpers. ParameterSet2 builds a
 * group of grids that share one row and column count, and can be copied with some grids cloned.
 * StreamDataReader reads bytes from a Stream and fails on a short read. TimestampedRecord writes
 * its creation time, modification time and version into a PropertyBag3 that it returns from
 * Provide.
 */
using System;
using System.IO;
using System.Collections.Generic;

// A collection of string attributes that is kept in sync with the underlying property bag.
public sealed class KeyValueStore : System.Collections.IEnumerable
{
    /// <summary>
    /// Second store for every value set through the indexer, which writes each one as a TextValue;
    /// it is dereferenced without a null check, so SetLog must run before the indexer setter or
    /// Remove.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PropertyBag3 log;

    /// <summary>
    /// Optional target; when it is null, or its document info writer is null, changes stay in the
    /// dictionary and the log only.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfaMetadataWriter sink;

    /// <summary>
    /// Local copy that the getter, ContainsKey4, GetCount and enumeration read; they never consult
    /// the log or the sink.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Generic.Dictionary<string, string> entries = new System.Collections.Generic.Dictionary<string, string>();

    /// <summary>
    /// Reading a missing key throws KeyNotFoundException from the dictionary, because the getter
    /// does no existence check.
    /// </summary>
    [System.Runtime.CompilerServices.IndexerName("Item")]
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public string this[string key]
    {
        get
        {
            if (key == null)
            {
                throw new System.ArgumentNullException("key");
            }

            // Every "@" is replaced by "atCharacter" before lookup, so "a@b" reads the entry
            // stored under "aatCharacterb".
            if (key.Contains("@"))
            {
                key = key.Replace("@", "atCharacter");
            }
            return this.entries[key];
        }
        set
        {
            // A key passes only if it differs from all nine reserved names, three of them produced
            // by StringResolver.Decode; a reserved key falls through to the FontException below,
            // and no store is touched.
            if (key != StringResolver.Decode(-75526426) && key != StringResolver.Decode(-75526413) && key != StringResolver.Decode(-75526513) && key != "name" && key != "namespaceCss" && key != "parentNamespace" && key != "parentNamespaceCss" && key != "relativeSrc" && key != "fileAbsoluteUri")
            {
                // add to object, under the getter's "@" mapping, so the key reads back by the name
                // it was set with
                this.entries[key.Replace("@", "atCharacter")] = value;

                // The value is wrapped in a new TextValue, so the log holds a PDF string object
                // and not the raw .NET string.
                this.GetLog()[key] = (PdfObject2)(new TextValue(value));

                if (this.GetSink() != null && this.GetSink().GetDocumentInfoWriter() != null)
                {
                    // An existing key is rewritten only when its value differs; for example,
                    // setting "Title" to the value the writer already holds leaves the writer
                    // untouched, while a new key is always written.
                    if (this.GetSink().GetDocumentInfoWriter().abql().ContainsKey(key))
                    {
                        if (value != this.GetSink().GetDocumentInfoWriter()[key])
                        {
                            this.sink.GetDocumentInfoWriter()[key] = value;
                        }
                    }
                    else
                    {
                        this.sink.GetDocumentInfoWriter()[key] = value;
                    }
                }

                return;
            }
            // Reached only for reserved keys, because the allowed path returns just above.
            throw new FontException("cannot modify the attribute!");
        }
    }

    public KeyValueStore()
    {
    }

    // Removes an entry.
    public void Remove(string key)
    {
        if (key == null)
        {
            throw new System.ArgumentNullException("key");
        }

        // The same "@" mapping as the getter, so a key is removed under the name it is read by.
        if (key.Contains("@"))
        {
            key = key.Replace("@", "atCharacter");
        }

        // remove from object
        this.entries.Remove(key);

        // The key is removed from all three places in order: dictionary, log, then the info writer
        // through abqn.
        this.GetLog().Remove(key);

        if (this.GetSink() != null && this.sink.GetDocumentInfoWriter() != null)
        {
            this.sink.GetDocumentInfoWriter().abqn(key);
        }
    }

    // Determines whether an entry exists.
    public bool ContainsKey4(string key)
    {
        if (key == null)
        {
            throw new System.ArgumentNullException("key");
        }

        if (key.Contains("@"))
        {
            key = key.Replace("@", "atCharacter");
        }

        // Only the local dictionary is checked, so a key that exists only in the log reports
        // false.
        if (this.entries.ContainsKey(key))
        {
            return true;
        }
        return false;
    }

    // Gets the number of entries.
    public int GetCount()
    {
        return this.entries.Count;
    }

    // Sets an entry.
    public void Add(string key, string value)
    {
        if (key == null)
        {
            throw new System.ArgumentNullException("key");
        }

        if (value == null)
        {
            throw new System.ArgumentNullException("value");
        }

        // Writes only the local dictionary and overwrites a duplicate key; it skips the
        // reserved-key check, the "@" mapping and the log and sink updates that the indexer
        // performs.
        this.entries[key] = value;
    }

    // Gets the enumerator of this collection.
    public System.Collections.IEnumerator GetEnumerator()
    {
        // Items come out as boxed KeyValuePair<string, string> values from the dictionary's
        // enumerator.
        return (System.Collections.IEnumerator)this.entries.GetEnumerator();
    }

    internal PropertyBag3 GetLog()
    {
        return this.log;
    }

    internal void SetLog(PropertyBag3 value)
    {
        this.log = value;
    }

    internal PdfaMetadataWriter GetSink()
    {
        return this.sink;
    }

    internal void SetSink(PdfaMetadataWriter value)
    {
        this.sink = value;
    }
}

/// <summary>
/// Holds grids that all share one row and column count; Transform is never created here and stays
/// null until it is assigned from outside.
/// </summary>
internal sealed class ParameterSet2
{
    public CellGrid Weights;

    public ezb Transform;

    public KeyMatcher Matcher;

    public ScaleModel Offset;

    internal GridConstraintSolver Mode;

    public CellGrid2 Grid;

    public TableDataLoader Table;

    public TableDataLoader FilterLeft;

    public TableDataLoader FilterRight;

    public CellGrid Delay;

    public SignalState Oscillator;

    public CellGrid Envelope;

    public CellGrid Feedback;

    public RangeExpressionParser Range;

    public CellGrid Pan;

    public CellGrid Tone;

    public DimensionListParser Chorus;

    public CellGrid Gate;

    public ParameterSet2(int rows, int columns)
    {
        // The last constructor argument is 2 for the first ten grids and 1 for the rest, and each
        // grid receives it unchanged.
        this.Matcher = new KeyMatcher(rows, columns, 2);
        this.Offset = new ScaleModel(rows, columns, 2);
        this.Mode = new GridConstraintSolver(rows, columns, (byte)2);
        this.Grid = new CellGrid2(rows, columns, 2);
        this.Table = new TableDataLoader(rows, columns, (byte)2);
        this.Oscillator = new SignalState(rows, columns, 2);
        this.Delay = new CellGrid(rows, columns, 2);
        this.Feedback = new CellGrid(rows, columns, 2);
        this.Chorus = new DimensionListParser(rows, columns, (byte)2);
        // Range is given a reference to the Table created on the line before, so Table must be
        // built first.
        this.Range = new RangeExpressionParser(rows, columns, (byte)2, this.Table);
        this.FilterLeft = new TableDataLoader(rows, columns, (byte)1);
        this.FilterRight = new TableDataLoader(rows, columns, (byte)1);
        this.Envelope = new CellGrid(rows, columns, 1);
        this.Pan = new CellGrid(rows, columns, 1);
        this.Tone = new CellGrid(rows, columns, 1);
        this.Gate = new CellGrid(rows, columns, 1);
        this.Weights = new CellGrid(rows, columns, 1);
        // Only Gate gets SetTag(false); every other grid keeps whatever its constructor sets.
        this.Gate.SetTag(false);
    }

    /// <summary>
    /// Starts from a memberwise copy, then replaces six grids, and Transform when it is set, with
    /// CloneGrid results; Weights, Delay, Envelope, Feedback, Range, Pan, Tone, Chorus, Gate,
    /// FilterLeft and FilterRight remain the same objects in both sets.
    /// </summary>
    public ParameterSet2 DeepCopy()
    {
        ParameterSet2 copy = null;
        try
        {
            copy = (ParameterSet2)ShallowCopy();
        }
        catch (Exception)
        {
        }
        copy.Matcher = (KeyMatcher)this.Matcher.CloneGrid();
        copy.Offset = (ScaleModel)this.Offset.CloneGrid();
        copy.Mode = (GridConstraintSolver)this.Mode.CloneGrid();
        copy.Grid = (CellGrid2)this.Grid.CloneGrid();
        copy.Table = (TableDataLoader)this.Table.CloneGrid();
        copy.Oscillator = (SignalState)this.Oscillator.CloneGrid();
        if (this.Transform != null)
        {
            copy.Transform = (ezb)this.Transform.CloneGrid();
        }
        return copy;
    }

    /// <summary>
    /// MemberwiseClone copies only references, so both objects point to the same grids until
    /// DeepCopy replaces some of them.
    /// </summary>
    public object ShallowCopy()
    {
        return this.MemberwiseClone();
    }
}

// A mutable position in a sequence of bytes.
internal sealed class StreamDataReader : BinaryDataReader
{
    // The underlying stream to read bytes from.
    private readonly System.IO.Stream stream;

    internal StreamDataReader(System.IO.Stream input)
    {
        if (input == null)
        {
            throw new System.ArgumentNullException("in");
        }
        this.stream = input;
    }

    /// <summary>
    /// Passes the byte order to the base reader; the one-argument constructor leaves the base
    /// default.
    /// </summary>
    internal StreamDataReader(System.IO.Stream input, bool bigEndian) : base(bigEndian)
    {
        if (input == null)
        {
            throw new System.ArgumentNullException("in");
        }

        this.stream = input;
    }

    // This object's current position in the input stream's set of bytes.
    [System.Runtime.CompilerServices.SpecialName]
    internal override long Position()
    {
        return this.stream.Position;
    }

    // Reads the next byte from the input stream, throwing if the stream is already at the end.
    internal override byte ReadByte()
    {
        int value;
        // Stream.ReadByte returns -1 at the end of the stream, which is turned into an exception
        // so callers never receive a sentinel byte.
        if ((value = this.stream.ReadByte()) == -1)
        {
            throw new System.Exception("Unexpected end of file");
        }
        return (byte)value;
    }

    // Reads the specified number of bytes from the input stream and returns them as a new array of bytes.
    internal override byte[] ReadBytes(int len)
    {
        byte[] bytes = new byte[len];
        ReadInto(bytes, 0, len);
        return bytes;
    }

    internal override void ReadInto(byte[] b, int off, int len)
    {
        // Stream.Read may return fewer bytes than asked, so the loop continues from the running
        // offset; for len 8, a read of 5 and then 3 fills the array, while a read of 0 before that
        // point throws.
        for (int bytesRead = 0; bytesRead != len;)
        {
            int read = this.stream.Read(b, off + bytesRead, len - bytesRead);
            if (read == 0)
            {
                throw new System.Exception("Unexpected end of file");
            }
            bytesRead += read;
        }
    }

    /// <summary>
    /// Moves forward by cb bytes from the current position; negative distances and moves past
    /// Length are rejected before the stream is touched.
    /// </summary>
    internal override void Seek(long cb)
    {
        if (cb < 0)
        {
            throw new System.Exception("Distance is negative");
        }
        // At position 10 with Length 12, cb 2 reaches the end exactly and is allowed, while cb 3
        // gives 13 > 12 and throws.
        if (this.stream.Position + cb > this.stream.Length)
        {
            throw new System.Exception("Seeking beyond the end of the stream");
        }
        this.stream.Seek(cb, System.IO.SeekOrigin.Current);
    }

    /// <summary>
    /// Any exception from Seek, including one from a stream without Length or Seek support, becomes
    /// false, and the position is then unchanged.
    /// </summary>
    internal override bool TrySeek(long distance)
    {
        try
        {
            Seek(distance);
            return true;
        }
        catch (System.Exception)
        {
            return false;
        }
    }

    /// <summary>
    /// A new reader shares the same stream and therefore the same position; it is created only when
    /// the byte order differs, and otherwise this reader is returned.
    /// </summary>
    internal BinaryDataReader WithLeaveOpen(bool bigEndian)
    {
        if (bigEndian != this.IsBigEndian())
        {
            return new StreamDataReader(this.stream, bigEndian);
        }
        return this;
    }
}

/// <summary>
/// Keeps a rectangle that can be changed and a parent page that is fixed at construction and may
/// not be null.
/// </summary>
public class BoundedElement2 : FlagEventArgs
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.RectangleF bounds;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfPage4 parent;

    // Create a new object.
    public BoundedElement2(System.Drawing.RectangleF bounds, PdfPage4 parent)
    {
        if (parent == null)
        {
            throw new System.ArgumentNullException("margin");
        }

        this.bounds = bounds;
        this.parent = parent;
    }

    public System.Drawing.RectangleF GetBounds()
    {
        return this.bounds;
    }

    public void SetBounds(System.Drawing.RectangleF value)
    {
        this.bounds = value;
    }

    public PdfPage4 GetParent()
    {
        return this.parent;
    }
}

internal sealed class SampleBuffer
{
    private int start;
    private int length;
    private int marker;

    private System.Collections.Generic.List<float> samples;
    private System.Collections.Generic.List<float> weights;

    /// <summary>
    /// The marker is not set here and so starts at 0; the two lists start empty.
    /// </summary>
    internal SampleBuffer(int length)
    {
        SetLength(length);
        SetStart(0);
        SetSamples(new System.Collections.Generic.List<float>());
        SetWeights(new System.Collections.Generic.List<float>());
    }

    internal int GetStart()
    {
        return this.start;
    }

    internal void SetStart(int value)
    {
        this.start = value;
    }

    internal int GetLength()
    {
        return this.length;
    }

    internal void SetLength(int value)
    {
        this.length = value;
    }

    internal int GetMarker()
    {
        return this.marker;
    }

    internal void SetMarker(int value)
    {
        this.marker = value;
    }

    /// <summary>
    /// Returns the list itself, so a caller who adds to it changes this buffer.
    /// </summary>
    internal System.Collections.Generic.List<float> GetSamples()
    {
        return this.samples;
    }

    internal void SetSamples(System.Collections.Generic.List<float> value)
    {
        this.samples = value;
    }

    internal System.Collections.Generic.List<float> GetWeights()
    {
        return this.weights;
    }

    internal void SetWeights(System.Collections.Generic.List<float> value)
    {
        this.weights = value;
    }
}

/// <summary>
/// Every setter writes through to the property bag, so the bag Provide returns always matches the
/// fields.
/// </summary>
internal sealed class TimestampedRecord : ISource
{
    private int version;

    private System.DateTime created = DateTime.Now;

    private System.DateTime updated = DateTime.Now;

    private PropertyBag3 properties = new PropertyBag3();

    /// <summary>
    /// The field initializers do not touch the bag, so the setters are called here to write both
    /// date keys into it.
    /// </summary>
    public TimestampedRecord()
    {
        this.SetCreated(DateTime.Now);
        this.SetUpdated(DateTime.Now);
    }

    public System.DateTime GetCreated()
    {
        return this.created;
    }

    public void SetCreated(System.DateTime value)
    {
        this.created = value;
        this.properties.SetDate("creationTime", value);
    }

    public System.DateTime GetUpdated()
    {
        return this.updated;
    }

    public void SetUpdated(System.DateTime value)
    {
        this.updated = value;
        this.properties.SetDate("modificationTime", value);
    }

    internal int GetVersion()
    {
        return this.version;
    }

    internal void SetVersion(int value)
    {
        // Writes to the bag only on a change; because version starts at 0, calling SetVersion(0)
        // never adds the key.
        if (this.version != value)
        {
            this.version = value;
            this.properties.SetInt("singleUseAttachmentCopy", this.version);
        }
    }

    [System.Runtime.CompilerServices.SpecialName]
    public PdfObject2 Provide()
    {
        return this.properties;
    }
}
