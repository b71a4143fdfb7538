internal interface ITextRenderer {
    IFormFieldList Children();
    ColorPalette2 GetPalette();
    RenderItem CreateItem(PdfPage2 p0, System.Drawing.RectangleF p1);
    IRenderable CreateRenderable(PdfPage2 p0, System.Drawing.RectangleF p1, string[] p2);
    IRenderable CreateRenderable(PdfPage2 p0, System.Drawing.RectangleF p1, string[] p2, Font2 p3);
    IEditable CreateEditable(PdfPage2 p0, System.Drawing.RectangleF p1, string[] p2);
    IEditable CreateEditable(PdfPage2 p0, System.Drawing.RectangleF p1, string[] p2, Font2 p3);
    IArcShape CreateArcShape(PdfPage2 p0, System.Drawing.RectangleF p1, string p2);
    IArcShape CreateArcShape(PdfPage2 p0, System.Drawing.RectangleF p1, string p2, Font2 p3);
    INamedTypedItem CreateNamedItem(PdfPage2 p0, System.Drawing.RectangleF p1, string p2);
    INamedTypedItem CreateNamedItem(PdfPage2 p0, System.Drawing.RectangleF p1, string p2, Font2 p3);
    IContainer CreateContainer(PdfPage2 p0);
    IContainer CreateContainer(PdfPage2 p0, ColorPalette2 p1);
    void Finish();
}
internal interface IFormField2 {
    object DefaultValue();
    void DefaultValue(object p0);
    System.Drawing.RectangleF GetBounds();
    void SetBounds(System.Drawing.RectangleF p0);
    bool IsReadOnly();
    void IsReadOnly(bool p0);
    bool IsRequired();
    void IsRequired(bool p0);
    bool IsExportable();
    void IsExportable(bool p0);
    bool HasOverride();
    void HasOverride(bool p0);
    string Name();
    void Name(string p0);
    ContextHolder2 Options();
    void Options(ContextHolder2 p0);
    ColorPalette2 PaintStyle();
    void PaintStyle(ColorPalette2 p0);
    string Tag();
    void Tag(string p0);
    object Value();
    void Value(object p0);
}
internal interface IGradientBrush : IGradientBrush2 {
    bool AngleScalable();
    void AngleScalable(bool p0);
    bool GammaCorrection();
    void GammaCorrection(bool p0);
    System.Drawing.Color StartColor();
    void StartColor(System.Drawing.Color p0);
    System.Drawing.Color EndColor();
    void EndColor(System.Drawing.Color p0);
    System.Drawing.Drawing2D.LinearGradientMode GradientMode();
    void GradientMode(System.Drawing.Drawing2D.LinearGradientMode p0);
}
internal interface IResourceProvider2 {
    PdfObject AsControl();
}
internal sealed class LookupTables3 {
    public static int[] Lookup0;
    public static int[] Lookup1;
    public static int[] Lookup2;
    public static int[] Lookup3;
    public static int[] Lookup4;
    public static int[] Lookup5;
    public static int[] Lookup6;
    public static int[] Lookup7;
    public static int[] Lookup8;
    public static int[] Lookup9;
}
internal struct PixelColorEntry {
    public PackedPoint2 ptlPixel;
    public int crColor;
}
internal struct BitBltParams {
    public GlyphBounds rclBounds;
    public int xDest;
    public int yDest;
    public int cxDest;
    public int cyDest;
    public RasterOperation2 dwRop;
    public int xSrc;
    public int ySrc;
    public Matrix2 xformSrc;
    public int crBkColorSrc;
    public int iUsageSrc;
    public int offBmiSrc;
    public int cbBmiSrc;
    public int offBitsSrc;
    public uint cbBitsSrc;
    public int cxSrc;
    public int cySrc;
}
internal struct StretchBltParams {
    public GlyphBounds rclBounds;
    public int xDest;
    public int yDest;
    public int xSrc;
    public int ySrc;
    public int cxSrc;
    public int cySrc;
    public int offBmiSrc;
    public int cbBmiSrc;
    public int offBitsSrc;
    public uint cbBitsSrc;
    public int iUsageSrc;
    public uint dwRop;
    public int cxDest;
    public int cyDest;
}
internal struct ColorRefHolder {
    public int crColor;
}
internal struct OriginHolder {
    public PackedPoint2 ptlOrigin;
}
internal struct TransformHolder2 {
    public Matrix2 xform;
}
internal struct SizeHolder2 {
    public IntegerSize szlExtent;
}
internal interface IFontList : System.Collections.ICollection, System.Collections.IEnumerable {
    Font2 AddFont(System.Drawing.Font p0);
    Font2 AddFontWithOptions(System.Drawing.Font p0, bool p1);
    Font2 AddFontWithFormat(System.Drawing.Font p0, FontSettings p1, bool p2);
    Font2 AddByName(string p0);
    Font2 AddWithSharedFont(StandardFontFace p0);
    Font2 AddFromSource(CjkFontInfo p0);
    Font2 AddControl(Font2 p0);
    void AddRange(Font2[] p0);
    bool Contains(Font2 p0);
    int IndexOfControl(Font2 p0);
    void RemoveControl(Font2 p0);
    void InsertControl(int p0, Font2 p1);
    ViewBase CreateView();
}
internal interface IFormFieldList : System.Collections.ICollection, System.Collections.IEnumerable, System.Collections.IList {
    void Remove(IFormField2 p0);
    IFormFieldEnumerator CreateEnumerator();
    void Add(IFormField2 p0);
    void AddRange(IFormField2[] p0);
    IFormField2[] GetAllByName(string p0);
    void SetAllByName(string p0, object p1);
}
internal interface IFormFieldEnumerator : System.Collections.IEnumerator {
    IFormField2 NextItem();
}
internal interface IBrowser : System.IDisposable, System.IAsyncDisposable {
    IBrowserContext DefaultContext { get; }
    BrowserKind BrowserType { get; }
    int DefaultWaitForTimeout { get; set; }
    bool IsClosed { get; }
    bool IsConnected { get; }
    System.Diagnostics.Process Process { get; }
    TargetEntry Target { get; }
    string WebSocketEndpoint { get; }
    BrowserDebugInfo DebugInfo { get; }
    void AddClosedHandler(System.EventHandler p0);
    void RemoveClosedHandler(System.EventHandler p0);
    void AddDisconnectedHandler(System.EventHandler p0);
    void RemoveDisconnectedHandler(System.EventHandler p0);
    void AddTargetChangedHandler(System.EventHandler<TargetWrapper> p0);
    void RemoveTargetChangedHandler(System.EventHandler<TargetWrapper> p0);
    void AddTargetCreatedHandler(System.EventHandler<TargetWrapper> p0);
    void RemoveTargetCreatedHandler(System.EventHandler<TargetWrapper> p0);
    void AddTargetDestroyedHandler(System.EventHandler<TargetWrapper> p0);
    void RemoveTargetDestroyedHandler(System.EventHandler<TargetWrapper> p0);
    void AddTargetDiscoveredHandler(System.EventHandler<TargetWrapper> p0);
    void RemoveTargetDiscoveredHandler(System.EventHandler<TargetWrapper> p0);
    IBrowserContext[] GetContexts();
    System.Threading.Tasks.Task CloseAsync();
    System.Threading.Tasks.Task<IBrowserContext> CreateContextAsync(ProxyConfiguration p0);
    void Disconnect();
    System.Threading.Tasks.Task<string> GetUserAgentAsync();
    System.Threading.Tasks.Task<string> GetVersionAsync();
    System.Threading.Tasks.Task<PageInfo> NewPageAsync(PageOptions p0);
    System.Threading.Tasks.Task<PageInfo[]> GetPagesAsync(bool p0);
    TargetEntry[] GetTargets();
    System.Threading.Tasks.Task<TargetEntry> WaitForTargetAsync(System.Func<TargetEntry, bool> p0, SettingsBase p1);
    void RegisterQueryHandler(string p0, SearchQuery p1);
    void UnregisterQueryHandler(string p0);
    void ClearQueryHandlers();
    System.Threading.Tasks.Task<WindowBounds> GetWindowBoundsAsync(string p0);
    System.Threading.Tasks.Task SetWindowBoundsAsync(string p0, WindowBounds p1);
    System.Threading.Tasks.Task<ScreenInfo[]> GetScreensAsync();
    System.Threading.Tasks.Task<ScreenInfo> AddScreenAsync(DisplayInfo p0);
    System.Threading.Tasks.Task RemoveScreenAsync(string p0);
    System.Threading.Tasks.Task SetPermissionsAsync(string p0, PermissionEntry[] p1);
    System.Threading.Tasks.Task<CookieData[]> GetCookiesAsync();
    System.Threading.Tasks.Task SetCookiesAsync(BrowserCookie[] p0);
    System.Threading.Tasks.Task SetCookiesAsync(CookieData[] p0);
    System.Threading.Tasks.Task DeleteCookiesAsync(CookieFilter[] p0);
    System.Threading.Tasks.Task<string> InstallPluginAsync(string p0);
    System.Threading.Tasks.Task UninstallPluginAsync(string p0);
    System.Threading.Tasks.Task<System.Collections.Generic.IReadOnlyDictionary<string, PluginDescriptor>> GetPluginsAsync();
    System.Threading.Tasks.Task<IConnection> CreateConnectionAsync();
}
internal interface IBrowserContext : System.IDisposable, System.IAsyncDisposable {
    string Id { get; }
    IBrowser Browser { get; }
    bool IsClosed { get; }
    void AddTargetChangedHandler(System.EventHandler<TargetWrapper> p0);
    void RemoveTargetChangedHandler(System.EventHandler<TargetWrapper> p0);
    void AddTargetCreatedHandler(System.EventHandler<TargetWrapper> p0);
    void RemoveTargetCreatedHandler(System.EventHandler<TargetWrapper> p0);
    void AddTargetDestroyedHandler(System.EventHandler<TargetWrapper> p0);
    void RemoveTargetDestroyedHandler(System.EventHandler<TargetWrapper> p0);
    System.Threading.Tasks.Task CloseAsync();
    System.Threading.Tasks.Task<CookieData[]> GetCookiesAsync();
    System.Threading.Tasks.Task SetCookiesAsync(BrowserCookie[] p0);
    System.Threading.Tasks.Task SetCookiesAsync(CookieData[] p0);
    System.Threading.Tasks.Task DeleteCookiesAsync(CookieFilter[] p0);
    System.Threading.Tasks.Task ClearPermissionOverridesAsync();
    System.Threading.Tasks.Task<PageInfo> NewPageAsync(PageOptions p0);
    System.Threading.Tasks.Task OverridePermissionsAsync(string p0, System.Collections.Generic.IEnumerable<PermissionKind> p1);
    System.Threading.Tasks.Task SetPermissionsAsync(string p0, PermissionEntry[] p1);
    System.Threading.Tasks.Task<PageInfo[]> GetPagesAsync(bool p0);
    TargetEntry[] GetTargets();
    System.Threading.Tasks.Task<TargetEntry> WaitForTargetAsync(System.Func<TargetEntry, bool> p0, SettingsBase p1);
}
internal interface IStreamProvider2 {
    System.IO.MemoryStream Filter();
}
internal struct ChannelValues {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public ushort Channel0;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public ushort Channel1;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public ushort Channel2;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public ushort Channel3;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public ushort Channel4;
}
internal struct PrinterSettingsData {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Field0;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public uint Field1;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field2;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field3;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Field4;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Field5;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Field6;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field7;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field8;
    [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 32)]
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int[] Field9;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Field10;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Field11;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Field12;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field13;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public byte Field14;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public byte Field15;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field16;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field17;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field18;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field19;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field20;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field21;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field22;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Field23;
}
public enum PageLayout : int {
    SinglePage = 0,
    OneColumn = 1,
    TwoColumnLeft = 2,
    TwoColumnRight = 3,
    TwoPageLeft = 4,
    TwoPageRight = 5,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum GradientSpreadMethod : int {
    Pad = 0,
    Reflect = 1,
    Repeat = 2,
    None = 3,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum FontStyleSimulation : int {
    None = 0,
    ItalicSimulation = 1,
    BoldSimulation = 2,
    BoldItalicSimulation = 3,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum RotationDirection : int {
    Clockwise = 0,
    Counterclockwise = 1,
}
public enum PdfPageMode : int {
    UseNone = 0,
    UseOutlines = 1,
    UseThumbs = 2,
    FullScreen = 3,
    UseOC = 4,
    UseAttachments = 5,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum TileMode : int {
    None = 0,
    Tile = 1,
    FlipX = 2,
    FlipY = 3,
    FlipXY = 4,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum OriginMode : int {
    Absolute = 0,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum XpsSpreadMethod : int {
    Pad = 0,
    Reflect = 1,
    Repeat = 2,
    None = 3,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum XpsFontStyleSimulation : int {
    None = 0,
    ItalicSimulation = 1,
    BoldSimulation = 2,
    BoldItalicSimulation = 3,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum XpsRotationDirection : int {
    Clockwise = 0,
    Counterclockwise = 1,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum XpsTileMode : int {
    None = 0,
    Tile = 1,
    FlipX = 2,
    FlipY = 3,
    FlipXY = 4,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum XpsOriginMode : int {
    Absolute = 0,
}
internal enum LicenseType : int {
    Permanent = 0,
    Limited = 1,
}
internal enum LicenseEdition : int {
    Demo = 0,
    Customer = 1,
    Company = 2,
}
internal enum FontCmapPlatform : int {
    Unknown = -1,
    Macintosh = 0,
    Microsoft = 4,
    Trimmed = 6,
}
internal enum StandardFontFace : int {
    Custom = 0,
    Helvetica = 1,
    HelveticaBold = 2,
    HelveticaOblique = 3,
    HelvetivaBoldOblique = 4,
    Courier = 5,
    CourierBold = 6,
    CourierOblique = 7,
    CourierBoldOblique = 8,
    TimesRoman = 9,
    TimesBold = 10,
    TimesBoldItalic = 11,
    TimesItalic = 12,
    Symbol = 13,
    ZapfDingbats = 14,
}
internal enum AnnotationType : int {
    Default = 0,
    Text = 1,
    Link = 2,
    Uri = 3,
    Widget = 4,
    FileAttachment = 5,
    Sound = 6,
}
internal enum ProxyType : int {
    None = 2,
    Socks5 = 1,
    Http = 3,
    HttpCaching = 4,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum XpsColorInterpolation : int {
    ScRgbLinearInterpolation = 0,
    SRgbLinearInterpolation = 1,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum LineCap2 : int {
    Flat = 0,
    Round = 1,
    Square = 2,
    Triangle = 3,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum XpsRenderingMode : int {
    Aliased = 0,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum XpsFillRule : int {
    EvenOdd = 0,
    NonZero = 1,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06/documentstructure")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum DocumentPartType : int {
    Content = 0,
    Header = 1,
    Footer = 2,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06/documentstructure", IncludeInSchema=false)]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum StructureType : int {
    FigureStructure = 0,
    ListStructure = 1,
    ParagraphStructure = 2,
    TableStructure = 3,
}
public enum PdfBlendMode : int {
    Normal = 0,
    Multiply = 1,
    Screen = 2,
    Overlay = 3,
    Darken = 4,
    Lighten = 5,
    ColorDodge = 6,
    ColorBurn = 7,
    HardLight = 8,
    SoftLight = 9,
    Difference = 10,
    Exclusion = 11,
    Hue = 12,
    Saturation = 13,
    Color = 14,
    Luminosity = 15,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum XpsLineCap : int {
    Flat = 0,
    Round = 1,
    Square = 2,
    Triangle = 3,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum XpsLineJoin : int {
    Miter = 0,
    Bevel = 1,
    Round = 2,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/xps/2005/06")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum XpsDashOrigin : int {
    Absolute = 0,
}
internal enum Standard14Font : int {
    Helvetica = 0,
    Courier = 1,
    TimesRoman = 2,
    Symbol = 3,
    ZapfDingbats = 4,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum ColorInterpolation : int {
    ScRgbLinearInterpolation = 0,
    SRgbLinearInterpolation = 1,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum LineCapStyle : int {
    Flat = 0,
    Round = 1,
    Square = 2,
    Triangle = 3,
}
public enum LineCapKind : int {
    Flat = 0,
    Round = 1,
    Square = 2,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum AntialiasMode : int {
    Aliased = 0,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum FillRuleKind : int {
    EvenOdd = 0,
    NonZero = 1,
}
public enum LineJoinKind : int {
    Miter = 0,
    Round = 1,
    Bevel = 2,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0/documentstructure")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum DocumentPartKind : int {
    Content = 0,
    Header = 1,
    Footer = 2,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0/documentstructure", IncludeInSchema=false)]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum StructureKind : int {
    FigureStructure = 0,
    ListStructure = 1,
    ParagraphStructure = 2,
    TableStructure = 3,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum CapStyle : int {
    Flat = 0,
    Round = 1,
    Square = 2,
    Triangle = 3,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum JoinStyle : int {
    Miter = 0,
    Bevel = 1,
    Round = 2,
}
public enum TextAlignment : int {
    Left = 0,
    Center = 1,
    Right = 2,
    Justify = 3,
}
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.openxps.org/oxps/v1.0")]
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
internal enum DashOrigin : int {
    Absolute = 0,
}
[System.FlagsAttribute()]
internal enum RasterOperation : uint {
    SRCCOPY = 13369376u,
    SRCPAINT = 15597702u,
    SRCAND = 8913094u,
    SRCINVERT = 6684742u,
    SRCERASE = 4457256u,
    NOTSRCCOPY = 3342344u,
    NOTSRCERASE = 1114278u,
    MERGECOPY = 12583114u,
    MERGEPAINT = 12255782u,
    PATCOPY = 15728673u,
    PATPAINT = 16452105u,
    PATINVERT = 5898313u,
    DSTINVERT = 5570569u,
    BLACKNESS = 66u,
    WHITENESS = 16711778u,
    SRCANDDST = 11141161u,
    PSDPXAX = 12060490u,
}
public enum ProxyDefault : int {
    AppDefault = 0,
    None = 1,
}
namespace SelectPdf
{
    public enum HtmlToPdfCssMediaType : int
    {
        Screen = 0,
        Print = 1,
    }
    public enum HtmlToPdfPageFitMode : int
    {
        NoAdjustment = 0,
        ShrinkOnly = 1,
        AutoFit = 2,
    }
    public enum HtmlToPdfStartupMode : int
    {
        Automatic = 0,
        Manual = 1,
    }
    public enum ManagedContentTrimmingMode : int
    {
        Marker = 0,
        Ink = 1,
    }
    public enum NetworkProxyType : int
    {
        Socks5 = 1,
        None = 2,
        Http = 3,
        HttpCaching = 4,
    }
    public enum PdfAnnotationIcon : int
    {
        Note = 0,
        Comment = 1,
        Help = 2,
        Insert = 3,
        Key = 4,
        NewParagraph = 5,
        Paragraph = 6,
    }
    public enum PdfAttachmentRelationship : int
    {
        Source = 0,
        Data = 1,
        Alternative = 2,
        Supplement = 3,
        Unspecified = 4,
    }
    public enum PdfBlending : int
    {
        Normal = 0,
        Multiply = 1,
        Screen = 2,
        Overlay = 3,
        Darken = 4,
        Lighten = 5,
        ColorDodge = 6,
        ColorBurn = 7,
        HardLight = 8,
        SoftLight = 9,
        Difference = 10,
        Exclusion = 11,
        Hue = 12,
        Saturation = 13,
        Color = 14,
        Luminosity = 15,
    }
    [System.FlagsAttribute()]
    public enum PdfBookmarkStyle : int
    {
        Normal = 0,
        Italic = 1,
        Bold = 2,
    }
    public enum PdfCertificateSystem : int
    {
        PersonalCertificates = 0,
        RootCertificationAuthorities = 1,
        CertificationAuthorities = 2,
        SoftwarePublisherCertificates = 3,
    }
    public enum PdfColorSpace : int
    {
        RGB = 0,
        CMYK = 1,
        GrayScale = 2,
    }
    public enum PdfCompressionLevel : int
    {
        NoCompression = 0,
        Normal = 1,
        Best = 2,
    }
}
