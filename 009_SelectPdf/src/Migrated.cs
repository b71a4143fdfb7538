/*
 * Supplies small internal helpers with no state shared between them: a value-equal range, holders
 * for a pending request, a response event, a client identifier and download settings, a writer
 * that builds a big-endian table directory and table bodies in one memory stream, a pixel layout
 * base, a string-to-int store, a font registry, a grid source whose factory validates two 0/1
 * arguments, and an int triple. Only BinaryTableWriter depends on call order: WriteEntries writes
 * the header first, then every directory record, then every record's bytes in the same order.
 */
using System;
using System.Collections.Generic;
using System.Text;

/// <summary>
/// Equality is by value. Two ranges are equal only when their EqualityContract types match and
/// their start and end match, and GetHashCode combines the same three parts, so equal ranges always
/// hash alike. Start and End have internal setters, so changing either after a range is stored as a
/// dictionary key changes its hash, and the dictionary will no longer find it.
/// </summary>
internal sealed class TextRange : IEquatable<TextRange> {
    private int start;
    private int end;

    /// <summary>
    /// Clone uses this copy constructor to copy both bounds field by field, so the copy is equal to
    /// the original but is a different object.
    /// </summary>
    protected TextRange(TextRange original) {
        this.start = original.start;
        this.end = original.end;
    }

    protected Type EqualityContract {
        get { return typeof(TextRange); }
    }

    public int Start {
        get { return this.start; }
        internal set { this.start = value; }
    }

    public int End {
        get { return this.end; }
        internal set { this.end = value; }
    }

    /// <summary>
    /// The text is a leading part, then the members written by PrintMembers, then a space and a
    /// closing brace; PrintMembers always returns true, so the space is always added.
    /// </summary>
    public override string ToString() {
        StringBuilder a = new StringBuilder(StringResolver.Decode(-75635062));
        a.Append(StringResolver.Decode(-75670723));
        if (this.PrintMembers(a)) {
            a.Append(' ');
        }

        a.Append('}');
        return a.ToString();
    }

    protected bool PrintMembers(StringBuilder builder) {
        // Throws InsufficientExecutionStackException when the stack is nearly exhausted, instead
        // of overflowing during recursive printing.
        System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResolver.Decode(-75635053));
        builder.Append(this.Start.ToString());
        builder.Append(StringResolver.Decode(-75635038));
        builder.Append(this.End.ToString());
        return true;
    }

    public static bool operator !=(TextRange left, TextRange right) {
        return !(left == right);
    }

    /// <summary>
    /// The reference check makes two nulls equal. A null left operand with a non-null right one
    /// gives false, and a non-null left operand defers to Equals(TextRange), which returns false
    /// for a null right operand.
    /// </summary>
    public static bool operator ==(TextRange left, TextRange right) {
        if ((object) left == (object) right) {
            return true;
        }

        if ((object) left == null) {
            return false;
        }

        return left.Equals(right);
    }

    public override int GetHashCode() {
        // Each step multiplies the running value by -1521134295 and adds the next part's hash; in
        // the default unchecked context the int arithmetic wraps instead of throwing.
        int hash = EqualityComparer<Type>.Default.GetHashCode(this.EqualityContract) * -1521134295;
        hash = (hash + EqualityComparer<int>.Default.GetHashCode(this.start)) * -1521134295;
        return hash + EqualityComparer<int>.Default.GetHashCode(this.end);
    }

    public override bool Equals(object obj) {
        // An object that is not a TextRange becomes null through `as`, and the typed overload
        // returns false for null.
        return this.Equals(obj as TextRange);
    }

    public bool Equals(TextRange other) {
        if ((object) this == (object) other) {
            return true;
        }

        if ((object) other == null) {
            return false;
        }

        if (this.EqualityContract == other.EqualityContract && EqualityComparer<int>.Default.Equals(this.start, other.start)) {
            return EqualityComparer<int>.Default.Equals(this.end, other.end);
        }

        return false;
    }

    public TextRange Clone() {
        return new TextRange(this);
    }
}

/// <summary>
/// Pairs one request's outgoing bytes and method name with the TaskCompletionSource whose task
/// represents its result; that result is a nullable JsonElement, so a completion can carry no
/// element at all.
/// </summary>
internal sealed class PendingRequest {
    private byte[] message;
    private System.Threading.Tasks.TaskCompletionSource<System.Nullable<System.Text.Json.JsonElement>> taskWrapper;
    private string method;

    internal byte[] Message {
        get { return this.message; }
        set { this.message = value; }
    }

    internal System.Threading.Tasks.TaskCompletionSource<System.Nullable<System.Text.Json.JsonElement>> TaskWrapper {
        get { return this.taskWrapper; }
        set { this.taskWrapper = value; }
    }

    internal string Method {
        get { return this.method; }
        set { this.method = value; }
    }
}

/// <summary>
/// Immutable: the response is set once in the constructor and exposed read-only.
/// </summary>
internal sealed class ResponseEventArgs : EventArgs {
    private readonly EncodedImage response;

    public ResponseEventArgs(EncodedImage response) {
        this.response = response;
    }

    public EncodedImage Response {
        get { return this.response; }
    }
}

/// <summary>
/// The identifier stays mutable after construction, and null is stored as given.
/// </summary>
internal sealed class ClientIdentity2 {
    private string identifier;

    public ClientIdentity2(string identifier) {
        this.identifier = identifier;
    }

    public string Identifier {
        get { return this.identifier; }
        set { this.identifier = value; }
    }
}

/// <summary>
/// Platform is nullable, so null can be told apart from every Platform2 value.
/// </summary>
internal sealed class DownloadOptions {
    private BrowserKind browser;
    private Platform2? platform;
    private string path;
    private string host;
    private FileDownloadHandler customFileDownload;

    public BrowserKind Browser {
        get { return this.browser; }
        set { this.browser = value; }
    }

    public Platform2? Platform {
        get { return this.platform; }
        set { this.platform = value; }
    }

    public string Path {
        get { return this.path; }
        set { this.path = value; }
    }

    public string Host {
        get { return this.host; }
        set { this.host = value; }
    }

    public FileDownloadHandler CustomFileDownload {
        get { return this.customFileDownload; }
        set { this.customFileDownload = value; }
    }

    /// <summary>
    /// Receives the url and the target path and returns a Task that the caller can await.
    /// </summary>
    public delegate System.Threading.Tasks.Task FileDownloadHandler(string url, string path);
}

internal sealed class BinaryTableWriter {
    internal TableHeader2 header;
    internal int entryCount;
    private int currentOffset;
    private int headerLength;
    private int previousLength;
    internal System.IO.MemoryStream output = new System.IO.MemoryStream();

    public BinaryTableWriter() {
    }

    /// <summary>
    /// Writes a 12-byte header and one 16-byte record per entry, then appends each record's abkt
    /// bytes in list order, so the offset stored in each abkr matches where its bytes land. The
    /// list order sets both the directory order and the body order.
    /// </summary>
    internal System.IO.MemoryStream WriteEntries(System.Collections.Generic.List<TableRecord> records) {
        this.entryCount = records.Count;
        TableHeader2 c;
        c = default(TableHeader2);
        // Written big-endian as the four bytes 00 01 00 00 at the start of the stream.
        c.aatv = 65536;
        // The count is stored as Int16, so only counts up to 32767 keep their value.
        c.aatw = (System.Int16)this.entryCount;
        // For 5 records, GetSearchRange gives 64, GetEntrySelector gives 2 and GetRangeShift gives
        // 5*16-64 = 16.
        c.aatx = (System.Int16)this.GetSearchRange(c.aatw);
        c.aaty = (System.Int16)this.GetEntrySelector(c.aatw);
        c.aatz = (System.Int16)this.GetRangeShift(c.aatw, c.aatx);
        this.WriteHeader(c);
        // The first body starts right after the 12-byte header and the 16-byte records; for 2
        // records that is offset 44.
        this.currentOffset = 12 + records.Count * 16;
        foreach (TableRecord record in records) {
            // Each offset is the previous offset plus the previous record's abks, so bodies are
            // packed back to back with no padding. previousLength starts at 0, so the first record
            // gets the base offset; lengths 100 and 40 give offsets 44 and 144.
            this.currentOffset += this.previousLength;
            record.abkr = this.currentOffset;
            this.previousLength = record.abks;
            this.WriteRecord(record);
        }

        foreach (TableRecord record in records) {
            this.WriteBytes(record.abkt);
        }

        // Trims the buffer to one byte past the written length; MemoryStream throws if Capacity is
        // set below Length.
        output.Capacity = (int) output.Length + 1;
        return this.output;
    }

    private void WriteHeader(TableHeader2 value) {
        // Rewinding to 0 makes the header start the stream; headerLength then becomes 12 (one
        // 4-byte and four 2-byte fields).
        this.output.Position = 0L;
        this.Write(value.aatv);
        this.Write(value.aatw);
        this.Write(value.aatx);
        this.Write(value.aaty);
        this.Write(value.aatz);
        this.headerLength = (System.Int32)this.output.Position;
    }

    /// <summary>
    /// The field order here is the on-stream order of one directory record.
    /// </summary>
    private void WriteRecord(TableRecord record) {
        this.Write(record.abkp);
        this.Write(record.abkq);
        this.Write(record.abkr);
        this.Write(record.abks);
    }

    /// <summary>
    /// Big-endian, high byte first: 0x0102 is written as 01 02.
    /// </summary>
    private void Write(System.Int16 value) {
        byte[] c = new byte[2];
        c[1] = (byte) value;
        c[0] = (byte) (value >> 8);
        this.output.Write(c, 0, 2);
    }

    /// <summary>
    /// Same big-endian order over four bytes: 0x01020304 is written as 01 02 03 04.
    /// </summary>
    private void Write(int value) {
        byte[] c = new byte[4];
        c[3] = (byte) value;
        c[2] = (byte) (value >> 8);
        c[1] = (byte) (value >> 16);
        c[0] = (byte) (value >> 24);
        this.output.Write(c, 0, 4);
    }

    /// <summary>
    /// Each char keeps only its low byte.
    /// </summary>
    private void Write(string value) {
        byte[] c = new byte[value.Length];
        int index = 0;
        string text = value;
        for (int p = 0; p < text.Length; p++) {
            char ch = text[p];
            c[index] = (byte) ch;
            index++;
        }

        this.output.Write(c, 0, 4);
    }

    public void WriteBytes(byte[] data) {
        this.output.Write(data, 0, data.Length);
    }

    /// <summary>
    /// Finds the largest power of two not above count, but never less than 2, and multiplies it by
    /// 16: a count of 5 gives 4 and then 64, and a count of 8 gives 128.
    /// </summary>
    private int GetSearchRange(int count) {
        int c = 2;
        for (; c * 2 <= count; c *= 2) {
        }

        c *= 16;
        return c;
    }

    /// <summary>
    /// Uses the same power of two as GetSearchRange and returns its base-2 log: a count of 5 gives
    /// 4 and then 2.
    /// </summary>
    private int GetEntrySelector(int count) {
        int c = 2;
        for (; c * 2 <= count; c *= 2) {
        }

        c = (int) System.Math.Log((double) c, 2.0);
        return c;
    }

    /// <summary>
    /// Gives the directory bytes beyond the search range: 5 records give 80 - 64 = 16.
    /// </summary>
    private int GetRangeShift(int count, int searchRange) {
        return count * 16 - searchRange;
    }
}

/// <summary>
/// Subclasses supply a kind code through GetKind and a boxed value through GetValue and SetValue;
/// the public layout fields are only read here, by ToString.
/// </summary>
internal abstract class PixelFormat2 {
    public int width;
    public int height;
    public int stride;
    public int bitsPerSample;
    public bool hasAlpha;
    public int channels;
    public int bytesPerPixel;

    public abstract int GetKind();
    public abstract object GetValue();
    public abstract void SetValue(object value);

    /// <summary>
    /// Kinds 0, 1, 3 and 4 map to 8, 16, 32 and 32 bits; kind 2 and any other code throw
    /// ArgumentException.
    /// </summary>
    public static int GetBitSize(int kind) {
        switch (kind) {
            case 0:
                return 8;
            case 1:
                return 16;
            case 3:
            case 4:
                return 32;
            case 2:
            default:
                throw new ArgumentException();
        }
    }

    /// <summary>
    /// Adds a kind label after the layout fields. Kind 2 and unknown kinds leave the label empty
    /// instead of throwing, unlike GetBitSize.
    /// </summary>
    public override string ToString() {
        string a = string.Empty;
        switch (GetKind()) {
            case 0:
                a = StringResolver.Decode(-75500077);
                break;
            case 1:
                a = StringResolver.Decode(-75500057);
                break;
            case 3:
                a = StringResolver.Decode(-75500045);
                break;
            case 4:
                a = StringResolver.Decode(-75500147);
                break;
            case 2: break;
        }

        return StringResolver.Decode(-75526299) + this.width.ToString() + StringResolver.Decode(-75670775) + this.height.ToString() + StringResolver.Decode(-75526400) + this.stride.ToString() + StringResolver.Decode(-75526384) + this.bitsPerSample.ToString() + StringResolver.Decode(-75526368) + this.hasAlpha.ToString() + StringResolver.Decode(-75526347) + this.channels.ToString() + StringResolver.Decode(-75500201) + this.bytesPerPixel.ToString() + StringResolver.Decode(-75500256) + a;
    }
}

internal abstract class ConfigStore {
    protected internal int flags;
    /// <summary>
    /// Typed as the non-generic IDictionary, whose indexer on a Dictionary returns null for a
    /// missing key instead of throwing.
    /// </summary>
    protected internal System.Collections.IDictionary values = new System.Collections.Generic.Dictionary<string, int>();

    protected ConfigStore() {
    }

    internal abstract void SetFlags(int value);

    /// <summary>
    /// A missing key gives null, and reading .Value of the null int? throws
    /// InvalidOperationException; a null key throws ArgumentNullException.
    /// </summary>
    public int GetValue(string key) {
        return ((int?) this.values[key]).Value;
    }
}

internal sealed class ProbeResult {
    private int value;
    private bool enabled;

    /// <summary>
    /// Both values are fixed at construction; no setters exist.
    /// </summary>
    internal ProbeResult(int value, bool enabled) {
        this.value = value;
        this.enabled = enabled;
    }

    internal int GetValue() {
        return this.value;
    }

    internal bool IsEnabled() {
        return this.enabled;
    }
}

internal sealed class FontRegistry2 {
    private System.Drawing.Text.PrivateFontCollection privateFonts;
    /// <summary>
    /// Stream names match case-insensitively under the invariant culture, until SetFontStreams
    /// supplies a dictionary that brings its own comparer.
    /// </summary>
    private System.Collections.Generic.Dictionary<string, System.IO.Stream> fontStreams = new System.Collections.Generic.Dictionary<string, System.IO.Stream>((System.Collections.Generic.IEqualityComparer<string>) System.StringComparer.InvariantCultureIgnoreCase);

    internal FontRegistry2() {
    }

    internal System.Drawing.Text.PrivateFontCollection GetPrivateFonts() {
        return this.privateFonts;
    }

    /// <summary>
    /// A null argument is ignored and the current collection is kept; privateFonts stays null until
    /// a non-null collection is set.
    /// </summary>
    internal void SetPrivateFonts(System.Drawing.Text.PrivateFontCollection fonts) {
        if (fonts != null) {
            this.privateFonts = fonts;
        }
    }

    /// <summary>
    /// Returns the live dictionary, so a caller's additions and removals change the registry
    /// itself.
    /// </summary>
    internal System.Collections.Generic.Dictionary<string, System.IO.Stream> GetFontStreams() {
        return this.fontStreams;
    }

    internal void SetFontStreams(System.Collections.Generic.Dictionary<string, System.IO.Stream> streams) {
        if (streams != null) {
            this.fontStreams = streams;
        }
    }
}

internal abstract class RecordSource : PlaneSourceBase, IGrid, IOrdered, IBounds, IGridCell, IMatrix {
    [System.Runtime.CompilerServices.SpecialName]
    public abstract int Column();

    [System.Runtime.CompilerServices.SpecialName]
    public abstract int Row();

    public abstract bool AreLinked(int first, int second);
    public abstract DisplaySettings ReplaceItem(int index, DisplaySettings settings);
    public abstract int Get(int index);
    public abstract ConvolutionFilter[] Rows(int first, int second);
    public abstract ConvolutionFilter[] Columns(int first, int second);
    public abstract QuadNode2 ReadEntry(int first, int second);
    public abstract int CellIndex(int first, int second);
    public abstract DisplaySettings SetItem(int index, DisplaySettings settings);
    public abstract int Position(int index);
    public abstract int InsertAt(int first, int second);
    public abstract int Compare(int first, int second);
    /// <summary>
    /// Three groups of four strings; Create passes the whole table to the writer and uses the first
    /// entry of the third group.
    /// </summary>
    private static readonly string[][] names = new string[][] {new string[] {StringResolver.Decode(-75607254), StringResolver.Decode(-75607263), StringResolver.Decode(-75607848), StringResolver.Decode(-75684816)}, new string[] {StringResolver.Decode(-75608035), StringResolver.Decode(-75608021), StringResolver.Decode(-75608028), StringResolver.Decode(-75607643)}, new string[] {StringResolver.Decode(-75607632), StringResolver.Decode(-75607731), StringResolver.Decode(-75607719), StringResolver.Decode(-75608419)}};

    /// <summary>
    /// Returns the shared array itself, so changing an element changes it for every later Create
    /// call.
    /// </summary>
    public static string[][] GetNames() {
        return RecordSource.names;
    }

    /// <summary>
    /// Takes the writer's result for the third group's first name and requires the cursor's vhm()
    /// to be 2. It then reads two tokens with vhk, and each must parse to 0 or 1: "1" and "0" give
    /// a ParsedArguments with first 1 and second 0, returned as a RecordSource. A wrong vhm result,
    /// a non-numeric token or an out-of-range number throws ArgumentException; a token beyond the
    /// int range raises OverflowException from int.Parse, which is not caught.
    /// </summary>
    internal static RecordSource Create(ITransform transform, ByteWriter writer, ClientSettings settings) {
        writer.__nd886fa87c462adf3b0405369('W', ByteWriter.ndp(RecordSource.names));
        int mode = (int) settings.arlk.__ncff51c598434c9a9cc5c816d();
        string text = string.Empty;
        writer.__nd886fa87c462adf3b0405369(StringResolver.Decode(-75607632));
        ByteHelpers.CharCursor cursor = new ByteHelpers.CharCursor(writer.__nd886fa87c462adf3b0405369(StringResolver.Decode(-75607632)));
        if (cursor.vhm() != 2) {
            throw new ArgumentException(StringResolver.Decode(-75608405));
        } else {
            int first = 0;
            text = cursor.vhk();
            try {
                // A FormatException becomes an ArgumentException whose message ends with the token
                // that failed to parse.
                first = int.Parse(text);
            } catch (FormatException) {
                throw new ArgumentException(StringResolver.Decode(-75608473) + text);
            }

            if (first < 0 || first > 1) {
                throw new ArgumentException(StringResolver.Decode(-75608536));
            } else {
                int second = 0;
                text = cursor.vhk();
                try {
                    second = int.Parse(text);
                } catch (FormatException) {
                    throw new ArgumentException(StringResolver.Decode(-75608110) + text);
                }

                if (second < 0 || second > 1) {
                    throw new ArgumentException(StringResolver.Decode(-75608188));
                } else {
                    return new ParsedArguments(transform, settings, first, second);
                }
            }
        }
    }
}

/// <summary>
/// A mutable holder of three ints, each 0 until set.
/// </summary>
internal sealed class Triplet2 {
    private int first;
    private int second;
    private int third;

    internal int GetFirst() {
        return this.first;
    }

    internal void SetFirst(int value) {
        this.first = value;
    }

    internal int GetSecond() {
        return this.second;
    }

    internal void SetSecond(int value) {
        this.second = value;
    }

    internal int GetThird() {
        return this.third;
    }

    internal void SetThird(int value) {
        this.third = value;
    }
}
