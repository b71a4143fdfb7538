/*
 * Declares the shared records and contracts that internal code is written against, and holds no
 * logic itself. The value structs lay fields out in declaration order and mix fixed-size ints with
 * pointer-sized nint members. The interfaces cover script values, page elements, browser builds, a
 * command connection, coverage recording, and geometry and numeric helpers. Element work goes
 * through IScriptFrame, whose queries return further IScriptFrame instances, and script evaluation
 * goes through IScriptObject. IConnection sends named commands with SendAsync and raises events to
 * handlers added through Subscribe.
 */
using System;
using System.Text.Json;
using System.Threading.Tasks;

/// <summary>
/// Mixes 4-byte uint fields with pointer-sized nint fields, so its size and field offsets differ
/// between 32-bit and 64-bit processes: on 64-bit each nint takes 8 bytes and is aligned to 8.
/// </summary>
internal struct BufferDescriptor
{
    public uint Length;
    public uint Flags;
    public nint Handle;
    public NamedValue2 Kind;
    public nint Offset;
    public uint Stride;
    public nint Pointer;
    public uint Capacity;
    public nint Cursor;
    public uint Mode;
    public nint Context;
    public uint Count;
    public nint Token;
    public uint Index;
    public uint Version;
    public NamedValue2 Format;
    public nint Owner;
}
internal struct ResourcePair
{
    public BoundsRect Primary;
    public PackedPoint Secondary;
    public PackedPoint Tertiary;
}
/// <summary>
/// Nested struct fields such as BoundsRect, RasterOperation and AffineMatrix are stored inline by
/// value, so this record's size grows with those types.
/// </summary>
internal struct ImageInfo
{
    public BoundsRect Source;
    public int Width;
    public int Height;
    public int Depth;
    public int Layers;
    public RasterOperation Palette;
    public int Stride;
    public int Pitch;
    public AffineMatrix Encoding;
    public int Quality;
    public int Hue;
    public int Saturation;
    public int Brightness;
    public int Contrast;
    public uint Checksum;
}
/// <summary>
/// On a 64-bit process this takes 16 bytes: 4 for Id, 4 of alignment padding, then 8 for Address.
/// On a 32-bit process it takes 8.
/// </summary>
internal struct HandlePair
{
    public int Id;
    public nint Address;
}
internal struct GlyphMetrics
{
    public BoundsRect Glyph;
    public int Advance;
    public int BearingX;
    public int BearingY;
    public int Ascent;
    public int Descent;
    public int LineGap;
    public int Baseline;
    public AffineMatrix Kerning;
    public int Left;
    public int Top;
    public int Right;
    public int Bottom;
    public int Weight;
    public uint Flags;
    public int Style;
    public int Size;
}
internal struct PointInfo
{
    public PackedPoint Location;
    public int Index;
    public float X;
    public float Y;
}
/// <summary>
/// Uses the same int-then-nint shape as HandlePair and gets the same padding on 64-bit.
/// </summary>
internal struct SizeInfo2
{
    public int Kind;
    public nint Extent;
}
/// <summary>
/// Exposes two ObjectArray2 contexts as get and set methods overloaded by name rather than as
/// properties, and implementers supply the storage.
/// </summary>
internal abstract class ContextHolder : ColorParser
{
    internal abstract ObjectArray2 PrimaryContext();
    internal abstract void PrimaryContext(ObjectArray2 value);
    internal abstract ObjectArray2 SecondaryContext();
    internal abstract void SecondaryContext(ObjectArray2 value);
}
internal delegate void FrameHandler(object sender, ContextEventArgs2 e);
internal interface IDescribable
{
    string GetDescription();
}
internal delegate void EventCallback(object sender, SignatureBlob e);
internal interface IRequestHandler
{
    Task Execute(dwy request, bool wait);
    Task Execute();
    Task Execute(AdvertisementInfo info);
}
/// <summary>
/// Handles a script-side value. Because it is IAsyncDisposable, holders dispose it asynchronously
/// when they are done, and Disposed reports whether that has happened.
/// </summary>
internal interface IScriptObject : IAsyncDisposable
{
    bool Disposed { get; }
    /// <summary>
    /// Runs a function declaration with args. This form returns JSON that may be null, the generic
    /// overload converts the result to T, and Query returns another handle.
    /// </summary>
    Task<System.Text.Json.JsonElement?> Call(string functionDeclaration, params object?[] args);
    Task<T> Call<T>(string functionDeclaration, params object?[] args);
    Task<IScriptObject> Query(string functionDeclaration, params object?[] args);
    Task<System.Collections.Generic.Dictionary<string, IScriptObject>> LoadAllAsync();
    Task<IScriptObject> RunAsync(string propertyName);
    Task<object?> AwaitValueAsync();
    Task<T> AwaitValueAsync<T>();
    /// <summary>
    /// The returned handle is itself IAsyncDisposable and is disposed on its own.
    /// </summary>
    IScriptObject Clone();
}
internal interface IRemoteObject : IScriptObject, IAsyncDisposable
{
    RemoteObjectInfo RemoteObject { get; }
}
/// <summary>
/// Adds element operations to a script handle, covering geometry, input, capture and queries, and
/// every query result is again an IScriptFrame.
/// </summary>
internal interface IScriptFrame : IScriptObject, IAsyncDisposable
{
    FrameInfo Frame { get; }
    Task<CropRegion> GetBoundsAsync();
    Task<BoxModel> GetBoxModelAsync();
    Task<Point2D> GetClickablePointAsync(Point2D2? offset);
    Task ClickAsync(FunctionOptions options);
    Task<FrameInfo> GetContentFrameAsync();
    Task DropOntoAsync(IScriptFrame target, int delay);
    /// <summary>
    /// DragAsync returns a cxi value, which is what DragEnterAsync, DragOverAsync and DropAsync
    /// take. A step-by-step drag therefore calls DragAsync first and passes its result on, while
    /// DragDropAsync and DropOntoAsync take the target frame instead.
    /// </summary>
    Task<cxi> DragAsync(decimal x, decimal y);
    Task<cxi> DragToAsync(IScriptFrame target);
    Task DragEnterAsync(cxi data);
    Task DragOverAsync(cxi data);
    Task DropAsync(cxi data);
    Task DragDropAsync(IScriptFrame target);
    Task Navigate();
    Task HoverAsync();
    Task<bool> IsInViewportAsync([global::System.Runtime.CompilerServices.DecimalConstant((byte)0, (byte)0, 0u, 0u, 0u)] decimal threshold);
    Task PressAsync(string key, ewk options);
    Task<IScriptFrame[]> QueryAllAsync(string selector);
    Task<IScriptFrame[]> QueryAllAsync(string selector, IsolationSettings settings);
    Task<IScriptObject> Resolve(string selector);
    Task<IScriptFrame> QuerySelectorAsync(string selector);
    Task TypeAsync(string text);
    Task Evaluate(string file, ayd options);
    /// <summary>
    /// Capture comes in three result forms, a base64 string, a byte array and a stream, and each
    /// has an overload that takes ayd options.
    /// </summary>
    Task<string> CaptureBase64Async();
    Task<string> CaptureBase64Async(ayd options);
    Task<byte[]> CaptureBytesAsync();
    Task<byte[]> CaptureBytesAsync(ayd options);
    Task<System.IO.Stream> CaptureStreamAsync();
    Task<System.IO.Stream> CaptureStreamAsync(ayd options);
    Task<string[]> SelectOptionsAsync(string[] values);
    Task FocusAsync();
    Task TypeAsync(string text, dze options);
    Task UploadFilesAsync(bool resolvePaths, string[] files);
    Task Fetch(string[] files);
    Task<IScriptFrame> WaitForSelectorAsync(string selector, TreeNodeState options);
    Task<IScriptFrame[]> XPathAsync(string expression);
    Task<bool> IsVisibleAsync();
    Task<bool> IsHiddenAsync();
    Task<Touch> Select();
    Task ApplyTouchAsync(Touch touch);
    Task TapAsync();
    Task ScrollIntoViewAsync();
    Task<int> Count();
    Task SubmitPaymentAsync(PaymentDetails details);
    Locator2 GetLocator();
}
internal interface IIndexedBuffer : IGridCell, IBounds
{
    DisplaySettings Read(int index, DisplaySettings settings);
    DisplaySettings Write(int index, DisplaySettings settings);
}
internal interface ISurface : IDimensional, IVector
{
    /// <summary>
    /// Blit and Copy share one signature: x, y and z coordinates, a QuadNode, and a PixelFormat2
    /// that is passed in and also returned.
    /// </summary>
    PixelFormat2 Blit(int x, int y, int z, QuadNode node, PixelFormat2 format);
    PixelFormat2 Copy(int x, int y, int z, QuadNode node, PixelFormat2 format);
}
internal interface IGridCell : IBounds
{
    int Row();
    int Column();
    bool AreLinked(int first, int second);
    QuadNode2 ReadEntry(int row, int column);
}
internal interface ILink
{
    bool Connect(ILink other);
    PdfObject2 Target();
    void SetTarget(PdfObject2 target);
}
public interface ISource
{
    PdfObject2 Provide();
}
internal interface IMatrix : IGridCell, IBounds
{
    int Get(int index);
    int InsertAt(int index, int value);
    DisplaySettings SetItem(int index, DisplaySettings settings);
    DisplaySettings ReplaceItem(int index, DisplaySettings settings);
}
internal interface IMeasure : IDimensional, IVector
{
    int Measure2(int value);
    int Scale(int value);
    PixelFormat2 CreateNode(int x, int y, int z, QuadNode node, PixelFormat2 format);
    PixelFormat2 CreateReversed(int x, int y, int z, QuadNode node, PixelFormat2 format);
}
/// <summary>
/// Many members share a name across overloads with zero to three int arguments or an IntPoint, so
/// an implementer has to supply each arity separately.
/// </summary>
internal interface IVector
{
    int Length();
    int Transform();
    int Offset();
    int Normalize();
    int Apply();
    int Locate();
    int Compute(int value);
    int Transform(int value);
    int Offset(int value);
    int Normalize(int value);
    int Apply(int value);
    int Locate(int value);
    int Compute(int first, int second, int third);
    int Transform(int first, int second, int third);
    int Compute(int first, int second);
    int Transform(int first, int second);
    void Apply(int first, int second);
    void Reset();
    IntPoint Compute(IntPoint point);
    int Offset(int first, int second);
    int Normalize(int first, int second);
    int Measure(int value);
    int Flush(int value);
    IntPoint Transform(IntPoint point);
    int Measure();
    QuadNode Locate(int first, int second);
}
/// <summary>
/// Redeclares Locate(int, int) from IVector, and one public method with that signature satisfies
/// both declarations.
/// </summary>
internal interface IDimensional : IVector
{
    int Width();
    int Height();
    QuadNode Locate(int first, int second);
}
internal interface INumeric
{
    int Value();
    byte ByteValue();
    byte RawByteValue();
    short ShortValue();
    int IntValue();
    int RawIntValue();
    long LongValue();
    long RawLongValue();
    float FloatValue();
    double DoubleValue();
    int Value(int index);
}
internal interface IAccumulator
{
    int Total();
    void Add(int value);
    void Clear(int count);
    void Skip(int count);
    void Add(long value);
    void Add(float value);
    void Add(double value);
    void Clear();
}
/// <summary>
/// Encode and Decode both accept a string, a byte array or a stream, but they return only byte
/// arrays or streams.
/// </summary>
internal interface IBlobStore
{
    Alphabet Open();
    string Name();
    byte[] Encode(byte[] data);
    byte[] Encode(string text);
    System.IO.Stream Encode(System.IO.Stream stream);
    byte[] Decode(string text);
    byte[] Decode(byte[] data);
    System.IO.Stream Decode(System.IO.Stream stream);
}
internal interface IPaint : IDimensional, IVector
{
    TableInfo Paint(int x, int y, int z, QuadNode node, int width, int height, TableInfo table);
}
internal interface ITransform : IBounds
{
    int Rotate(int angle);
    PixelFormat2 CombineState(PixelFormat2 format, int value);
    PixelFormat2 MergeState(PixelFormat2 format, int value);
}
internal interface IBounds
{
    int MinX();
    int MinY();
    int Left();
    int Top();
    int Right();
    int Bottom();
    int Front();
    int Capacity();
    int Scale();
    int Stride();
    int Index();
    int Position();
    int GetFirstValueFor(int index);
    int GetSecondValueFor(int index);
    int GetFirstValueAt(int row, int column);
    int GetSecondValueAt(int row, int column);
    int GetPrimaryOffsetFor(int index);
    int GetSecondaryOffsetFor(int index);
    int ComputeLimit(int index);
    void SetPrimaryOffsetAt(int index, int value);
    void Normalize();
    IntPoint ResetPoint(IntPoint point);
    int GetSecondaryLimitFor(int index);
    int GetFrontFor(int index);
    IntPoint SetPoint(IntPoint point);
    int Area();
}
/// <summary>
/// Follows the non-generic enumerator pattern: MoveNext has to return true before Current is read,
/// and Current may be null.
/// </summary>
internal interface IEnumeratorState
{
    bool MoveNext();
    object? Current();
    void Reset();
}
internal interface IDisposalHook
{
    void Dispose();
}
internal interface IEnumerableSource
{
    IEnumeratorState GetEnumerator2();
}
/// <summary>
/// Provides both the typed fo&lt;T&gt; enumerator and, through IEnumerableSource, the untyped
/// IEnumeratorState.
/// </summary>
internal interface IEnumerableOf<T> : IEnumerableSource
{
    fo<T> GetEnumerator();
}
/// <summary>
/// The coverage getters return a nullable Task, so callers check for null before awaiting, because
/// awaiting a null task throws NullReferenceException.
/// </summary>
internal interface IRecordStore
{
    Task Save(ekt options);
    Task Delete(ekt options);
    Task<RangeRequest[]>? GetCssCoverageAsync();
    Task<ScriptCoverageEntry[]>? GetJsCoverageAsync();
}
internal delegate Task<object> AsyncHandler(abl args);
internal interface IProcessor
{
    Task<cjk> ProcessAsync(CrawlOptions options);
}
/// <summary>
/// Builds are addressed by a revision string, and Resolve may return null, as may BaseUrl and
/// WebProxy, so callers check these before using them.
/// </summary>
internal interface IBrowserSession
{
    string? BaseUrl { get; set; }
    string CacheDir { get; set; }
    Platform2 Platform { get; set; }
    BrowserKind Browser { get; set; }
    System.Net.IWebProxy? WebProxy { get; set; }
    Task<bool> Exists(string revision);
    Task<ProfileEntry> Open();
    Task<ProfileEntry> Open(aa options);
    Task<ProfileEntry> GetAsync(string revision);
    System.Collections.Generic.IEnumerable<ProfileEntry> GetInstalled();
    void Remove(string revision);
    string? Resolve(string revision);
}
internal interface IEventSource
{
    /// <summary>
    /// Unsubscribe has to be given the same delegate instance that was passed to Subscribe for the
    /// removal to match.
    /// </summary>
    void Subscribe(EventHandler<MessageEventArgs4> handler);
    void Unsubscribe(EventHandler<MessageEventArgs4> handler);
    Task<T> SendAsync<T>(string method, object args, TimeoutSettings timeout);
    /// <summary>
    /// The untyped overload returns JsonElement?, so an absent result comes back as null, whereas
    /// SendAsync&lt;T&gt; converts the result to T.
    /// </summary>
    Task<System.Text.Json.JsonElement?> SendAsync(string method, object args, bool waitForCallback, TimeoutSettings timeout);
}
/// <summary>
/// Session attach and detach handlers come in add and remove pairs, but disconnect and close
/// handlers have only an add-style method, so those handlers cannot be removed through this
/// interface.
/// </summary>
internal interface IConnection : IEventSource
{
    void AddDisconnectedHandler(EventHandler? handler);
    void Closed(EventHandler? handler);
    void AddSessionAttachedHandler(EventHandler<SessionHolder> handler);
    void RemoveSessionAttachedHandler(EventHandler<SessionHolder> handler);
    void AddSessionDetachedHandler(EventHandler<SessionHolder> handler);
    void RemoveSessionDetachedHandler(EventHandler<SessionHolder> handler);
    Microsoft.Extensions.Logging.ILoggerFactory LoggerFactory { get; }
    string Id { get; }
    string CloseReason { get; }
    bool Detached { get; }
    Task Connect();
    void Close(string reason);
}
internal abstract class ABaseNode
{
    public abstract int GetValue();
}
public delegate void NodeHandler(object sender, ConnectionContext e);
internal interface IOrdered : IBounds
{
    bool AreLinked(int first, int second);
    int Position(int index);
}
/// <summary>
/// IOrdered and IGridCell both declare AreLinked(int, int) with the same signature, so one public
/// method satisfies both.
/// </summary>
internal interface IGrid : IOrdered, IBounds, IGridCell
{
    ConvolutionFilter[] Rows(int first, int second);
    ConvolutionFilter[] Columns(int first, int second);
    int Distance(int first, int second);
    int Compare(int first, int second);
}
