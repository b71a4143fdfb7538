/*
 * Holds mutable data records exchanged with the embedded browser engine, a product-key version
 * check, and a row collection for a table layout. Most records are plain property bags; ToolCall
 * instead parses its JSON input once in its constructor, and RequestIdentity takes its id in its
 * constructor. VersionValidator parses key text into a ReceiptRecord, rejects unknown clerks, then
 * compares major version numbers. NodeCollection2 owns a list of LayoutBox rows tied to one
 * DocumentTable; CreateNodes builds rows with one Cell per column, and DispatchEvent forwards
 * states to that table's header rows.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Net;
using System.Runtime.CompilerServices;
using System.Text.Json;
using System.Text.Json.Serialization;
/// <summary>
/// Response data for one request, filled through its setters; every property can be null or default
/// until set.
/// </summary>
internal sealed class ResponseInfo
{
    private string url;
    private Dictionary<string, string> headers;
    /// <summary>
    /// Held as the HttpStatusCode enum, so a status code with no named member still holds its
    /// numeric value.
    /// </summary>
    private HttpStatusCode status;
    private CertificateInfo2 securityDetails;
    private bool fromDiskCache;
    private bool fromServiceWorker;
    private string statusText;
    private string remoteIPAddress;
    private int remotePort;
    private RequestTiming timing;
    public string Url
    {
        get
        {
            return url;
        }
        set
        {
            url = value;
        }
    }
    public Dictionary<string, string> Headers
    {
        get
        {
            return headers;
        }
        set
        {
            headers = value;
        }
    }
    public HttpStatusCode Status
    {
        get
        {
            return status;
        }
        set
        {
            status = value;
        }
    }
    public CertificateInfo2 SecurityDetails
    {
        get
        {
            return securityDetails;
        }
        set
        {
            securityDetails = value;
        }
    }
    public bool FromDiskCache
    {
        get
        {
            return fromDiskCache;
        }
        set
        {
            fromDiskCache = value;
        }
    }
    public bool FromServiceWorker
    {
        get
        {
            return fromServiceWorker;
        }
        set
        {
            fromServiceWorker = value;
        }
    }
    public string StatusText
    {
        get
        {
            return statusText;
        }
        set
        {
            statusText = value;
        }
    }
    /// <summary>
    /// The attribute fixes the JSON name to "remoteIPAddress" whatever naming the serializer
    /// options would otherwise produce for this property.
    /// </summary>
    [JsonPropertyName("remoteIPAddress")]
    public string RemoteIPAddress
    {
        get
        {
            return remoteIPAddress;
        }
        set
        {
            remoteIPAddress = value;
        }
    }
    public int RemotePort
    {
        get
        {
            return remotePort;
        }
        set
        {
            remotePort = value;
        }
    }
    public RequestTiming Timing
    {
        get
        {
            return timing;
        }
        set
        {
            timing = value;
        }
    }
}
/// <summary>
/// Records one call to a tool; the fields are readonly, so a call cannot change after construction.
/// </summary>
internal sealed class ToolCall
{
    private readonly string id;
    private readonly object input;
    private readonly ToolDefinition tool;
    internal ToolCall(string id, ToolDefinition tool, string inputJson)
    {
        this.id = id;
        this.tool = tool;
        // Any parse failure, including a null or malformed inputJson, is swallowed and leaves
        // Input null, so callers must handle a null Input rather than expect an exception.
        try
        {
            // Deserializing to object with System.Text.Json yields a JsonElement for any valid
            // JSON, not a dictionary or typed value.
            input = JsonSerializer.Deserialize<object>(inputJson, JsonDefaults.DefaultJsonSerializerSettings.Value);
        }
        catch
        {
            input = null;
        }
    }
    public string Id
    {
        get
        {
            return id;
        }
    }
    public object Input
    {
        get
        {
            return input;
        }
    }
    public ToolDefinition Tool
    {
        get
        {
            return tool;
        }
    }
}
internal sealed class ResultContainer
{
    private RemoteObjectInfo result;
    public RemoteObjectInfo Result
    {
        get
        {
            return result;
        }
        set
        {
            result = value;
        }
    }
}
internal sealed class ExecutionContextInfo
{
    private int id;
    private FrameContext auxData;
    private string name;
    private string origin;
    public int Id
    {
        get
        {
            return id;
        }
        set
        {
            id = value;
        }
    }
    public FrameContext AuxData
    {
        get
        {
            return auxData;
        }
        set
        {
            auxData = value;
        }
    }
    public string Name
    {
        get
        {
            return name;
        }
        set
        {
            name = value;
        }
    }
    public string Origin
    {
        get
        {
            return origin;
        }
        set
        {
            origin = value;
        }
    }
}
internal sealed class StreamReference
{
    private string stream;
    public string Stream
    {
        get
        {
            return stream;
        }
        set
        {
            stream = value;
        }
    }
}
internal sealed class TimeoutSettings
{
    private int timeout;
    public int Timeout
    {
        get
        {
            return timeout;
        }
        set
        {
            timeout = value;
        }
    }
}
internal sealed class RequestIdentity
{
    private string requestId;
    /// <summary>
    /// The id is required at construction but can still be replaced later through the setter.
    /// </summary>
    public RequestIdentity(string requestId)
    {
        this.requestId = requestId;
    }
    public string RequestId
    {
        get
        {
            return requestId;
        }
        set
        {
            requestId = value;
        }
    }
}
internal sealed class TargetReference
{
    private string targetId;
    public string TargetId
    {
        get
        {
            return targetId;
        }
        set
        {
            targetId = value;
        }
    }
}
internal sealed class PrototypeReference
{
    private string prototypeObjectId;
    public string PrototypeObjectId
    {
        get
        {
            return prototypeObjectId;
        }
        set
        {
            prototypeObjectId = value;
        }
    }
}
internal sealed class CardDetails
{
    private string number;
    private string name;
    private string expiryMonth;
    private string expiryYear;
    private string cvc;
    public string Number
    {
        get
        {
            return number;
        }
        set
        {
            number = value;
        }
    }
    public string Name
    {
        get
        {
            return name;
        }
        set
        {
            name = value;
        }
    }
    public string ExpiryMonth
    {
        get
        {
            return expiryMonth;
        }
        set
        {
            expiryMonth = value;
        }
    }
    public string ExpiryYear
    {
        get
        {
            return expiryYear;
        }
        set
        {
            expiryYear = value;
        }
    }
    public string Cvc
    {
        get
        {
            return cvc;
        }
        set
        {
            cvc = value;
        }
    }
}
/// <summary>
/// Stack traces can chain through Parent, so code walking the chain must stop when Parent is null.
/// </summary>
internal sealed class StackTrace2
{
    private string description;
    private CallFrame[] callFrames;
    private StackTrace2 parent;
    private ItemIdentity parentId;
    public string Description
    {
        get
        {
            return description;
        }
        set
        {
            description = value;
        }
    }
    public CallFrame[] CallFrames
    {
        get
        {
            return callFrames;
        }
        set
        {
            callFrames = value;
        }
    }
    public StackTrace2 Parent
    {
        get
        {
            return parent;
        }
        set
        {
            parent = value;
        }
    }
    public ItemIdentity ParentId
    {
        get
        {
            return parentId;
        }
        set
        {
            parentId = value;
        }
    }
}
internal sealed class VersionValidator
{
    /// <summary>
    /// Returns the parsed record when the clerk is known and the version rule holds; otherwise
    /// throws, so a caller gets a valid record or an exception, never null.
    /// </summary>
    public static ReceiptRecord ValidateVersion(string text)
    {
        DocumentLoader loader = new DocumentLoader();
        ReceiptRecord record = loader.ParseDocument(text);
        bool known = false;
        // Linear scan for an exact, case-sensitive match of the record's clerk against the entries
        // of mhr.
        foreach (string clerk in ArgumentHelper.mhr)
        {
            if (record.GetClerk() == clerk)
            {
                known = true;
                break;
            }
        }
        if (!known)
        {
            throw new Exception(StringResolver.Decode(-75756329));
        }
        // The first entry of mhr is compared against the current version; every other entry uses
        // the fixed threshold 26.
        bool isOther = record.GetClerk() != ArgumentHelper.mhr[0];
        int recordMajor = ParseMajorVersion(record.GetStation());
        int currentMajor = ParseMajorVersion(StringResolver.Decode(-75756405));
        // Because && binds tighter than ||, this reads as (first clerk and older major) or (other
        // clerk and major below 26). For example, a station of "25.3" gives 25, so a non-first
        // clerk fails the threshold here.
        if (!isOther && recordMajor < currentMajor || isOther && recordMajor < 26)
        {
            // An outdated version is rejected only when the record's kind differs from the enum
            // default, so a default-kind record passes regardless of version.
            if (record.GetKind() != default(ReceiptKind))
            {
                throw new Exception(StringResolver.Decode(-75756410));
            }
        }
        return record;
    }
    /// <summary>
    /// Takes the digits before the first dot: "24" gives 24 and "24.1.7" gives 24. A non-numeric
    /// part makes int.Parse throw FormatException, and a null string throws on IndexOf.
    /// </summary>
    private static int ParseMajorVersion(string version)
    {
        int dot = version.IndexOf('.');
        if (dot < 0)
        {
            return int.Parse(version);
        }
        return int.Parse(version.Substring(0, dot));
    }
}

internal sealed partial class NodeCollection2 : IEnumerable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal DocumentTable session;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private List<LayoutBox> boxes = new List<LayoutBox>();
    public NodeCollection2(DocumentTable table)
    {
        session = table;
        boxes = new List<LayoutBox>();
    }

    [IndexerName("Item")]
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public LayoutBox this[int index]
    {
        get
        {
            // Checked explicitly so out-of-range access throws IndexOutOfRangeException instead of
            // the list's own exception type.
            if (index < 0 || index >= GetCount())
            {
                throw new IndexOutOfRangeException();
            }
            return boxes[index];
        }
    }

    public int GetCount()
    {
        return boxes.Count;
    }

    internal void Add(LayoutBox box)
    {
        // Rows are enabled when added, as CreateNodes does for new rows.
        box.SetEnabled(true);
        boxes.Add(box);
    }

    /// <summary>
    /// Appends count new rows, each with one empty Cell per column reported by the table's column
    /// layout; a count of zero or less adds nothing.
    /// </summary>
    public LayoutBox[] CreateNodes(int count)
    {
        for (int c = 0; c < count; c++)
        {
            LayoutBox box = new LayoutBox(session);
            for (int i = 0; i < session.GetColumnLayout().apij(); i++)
            {
                box.GetChildren().ambz(new Cell());
            }
            box.SetEnabled(true);
            boxes.Add(box);
        }
        // The array holds every row in the collection, including rows added before this call, not
        // just the new ones.
        return boxes.ToArray();
    }

    public void Clear()
    {
        boxes.Clear();
    }

    /// <summary>
    /// Acts on the table's header rows, not on the rows in this collection. InputState goes to
    /// every cell of each header row, Metrics goes to each header row, and any other state,
    /// including null, is ignored.
    /// </summary>
    public void DispatchEvent(DisplayState state)
    {
        if (state is InputState)
        {
            foreach (LayoutBox row in session.GetHeaderRows())
            {
                foreach (Cell cell in row.GetChildren())
                {
                    cell.aflo(state as InputState);
                }
            }
        }
        else if (state is Metrics)
        {
            foreach (LayoutBox row in session.GetHeaderRows())
            {
                row.SetMetrics(state as Metrics);
            }
        }
    }
    internal int IndexOf(LayoutBox box)
    {
        return boxes.IndexOf(box);
    }

    public IEnumerator GetEnumerator()
    {
        return new Enumerator2(this);
    }

    private partial struct Enumerator2 : IEnumerator
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private NodeCollection2 collection;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int position;
        internal Enumerator2(NodeCollection2 owner)
        {
            if (owner == null)
            {
                throw new ArgumentNullException(StringResolver.Decode(-75612527));
            }
            collection = owner;
            // Starts before the first row; reading Current before MoveNext reaches the indexer
            // with -1, which throws.
            position = -1;
        }

        public object Current
        {
            get
            {
                rbg();
                return collection[position];
            }
        }

        public bool MoveNext()
        {
            // Advances even past the end, so after the last row every further call keeps returning
            // false until Reset.
            position++;
            return position < collection.GetCount();
        }

        public void Reset()
        {
            position = -1;
        }
    }
}
