/// <summary>
/// Gives fixed numbers and wire names to the values a browser automation layer exchanges: key,
/// pointer, drag and dialog events, permission and window states, remote script values and page
/// lifecycle points. It does the same for PDF drawing settings such as color spaces, text modes,
/// annotation flags and compression. Members with EnumMember attributes serialize to the exact
/// strings written there, and the rest are left to the serializer's handling of a bare name or
/// number. NativeMethods declares the Win32 calls that create anonymous pipes, start a child
/// process with those pipes as its standard handles (optionally under a duplicated user token), and
/// move bytes over them. Three interfaces describe installing and locating browser builds, pointer
/// input by coordinates, and subscribing to page events.
/// </summary>
internal enum KeyEventType : int {
    [System.Runtime.Serialization.EnumMember(Value = "keyDown")]
    KeyDown = 0,
    [System.Runtime.Serialization.EnumMember(Value = "rawKeyDown")]
    RawKeyDown = 1,
    [System.Runtime.Serialization.EnumMember(Value = "keyUp")]
    KeyUp = 2,
}
internal enum TextBreakMode : int {
    None = 0,
    Cropping = 1,
    FullBreak = 2,
    MultiLineTextBreak = 3,
}
/// <summary>
/// The attribute argument 0 equals the value of Other here, the same pairing RemoteValueType and
/// IsolationMode carry.
/// </summary>
[EnumValue(0)]
internal enum RemoteObjectSubtype : int {
    Other = 0,
    Array = 1,
    Null = 2,
    Node = 3,
    Regexp = 4,
    Date = 5,
    Map = 6,
    Set = 7,
    Weakmap = 8,
    Weakset = 9,
    Iterator = 10,
    Generator = 11,
    Error = 12,
    Proxy = 13,
    Promise = 14,
    Typedarray = 15,
    Arraybuffer = 16,
    Dataview = 17,
}
internal enum DockSide : int {
    None = 0,
    Bottom = 1,
    Top = 2,
    Left = 3,
    Right = 4,
    Fill = 5,
}
internal enum LifecycleEvent : int {
    Load = 0,
    DOMContentLoaded = 1,
    Networkidle0 = 2,
    Networkidle2 = 3,
}
internal enum ColorSpace : int {
    DeviceGray = 0,
    DeviceRGB = 1,
    DeviceCMYK = 2,
}
/// <summary>
/// InboundAndOutbound is 3, exactly Inbound (1) OR Outbound (2), so a bitwise test against either
/// single value succeeds on it; no member is 0, so a default field holds an unnamed value.
/// </summary>
internal enum TransferDirection : int {
    Inbound = 1,
    Outbound = 2,
    InboundAndOutbound = 3,
}
[EnumValue(0)]
internal enum IsolationMode : int {
    Other = 0,
    [System.Runtime.Serialization.EnumMember(Value = "isolated")]
    Isolated = 1,
    [System.Runtime.Serialization.EnumMember(Value = "default")]
    Default = 2,
}
/// <summary>
/// Levels follow zlib's 0 to 9 deflate scale with gaps: only 0, 1, 3, 5, 7 and 9 are named, so
/// casting another integer such as 6 gives a valid but unnamed value.
/// </summary>
internal enum CompressionLevel : int {
    NoCompression = 0,
    BestSpeed = 1,
    BelowNormal = 3,
    Normal = 5,
    AboveNormal = 7,
    Best = 9,
}
/// <summary>
/// Values are explicit, so Other stays 5 even though it is not last, and the attribute argument 5
/// equals Other. FedCm needs its wire name because the member spelling differs in case.
/// </summary>
[EnumValue(5)]
internal enum RequestInitiator : int {
    Parser = 0,
    Script = 1,
    Preload = 2,
    [System.Runtime.Serialization.EnumMember(Value = "SignedExchange")]
    SignedExchange = 3,
    Preflight = 4,
    Other = 5,
    [System.Runtime.Serialization.EnumMember(Value = "FedCM")]
    FedCm = 6,
}
internal enum TriState : int {
    False = 0,
    True = 1,
    Mixed = 2,
}
internal enum PromptResponse : int {
    [System.Runtime.Serialization.EnumMember(Value = "accept")]
    Accept = 0,
    [System.Runtime.Serialization.EnumMember(Value = "fallback")]
    Fallback = 1,
    [System.Runtime.Serialization.EnumMember(Value = "cancel")]
    Cancel = 2,
}
internal enum FontType : int {
    CIDFontType2 = 0,
}
internal enum DownloadState : int {
    Completed = 0,
    Canceled = 1,
    Error = 2,
}
internal enum AudioChannels : int {
    Mono = 1,
    Stereo = 2,
}
internal enum MediaType : int {
    Screen = 0,
    Print = 1,
}
/// <summary>
/// Each flag after Default is a distinct power of two, so flags combine with bitwise OR: Print plus
/// ReadOnly is 4 + 64 = 68, and Default at 0 means no bit set. Without a Flags attribute, ToString
/// on such a combination prints the number instead of names.
/// </summary>
internal enum AnnotationFlags : int {
    Default = 0,
    Invisible = 1,
    Hidden = 2,
    Print = 4,
    NoZoom = 8,
    NoRotate = 16,
    NoView = 32,
    ReadOnly = 64,
    Locked = 128,
    ToggleNoView = 256,
}
internal enum ImageFormat : int {
    Jpeg = 0,
    Png = 1,
    Webp = 2,
}
internal enum PermissionPolicy : int {
    [System.Runtime.Serialization.EnumMember(Value = "deny")]
    Deny = 0,
    [System.Runtime.Serialization.EnumMember(Value = "allow")]
    Allow = 1,
    [System.Runtime.Serialization.EnumMember(Value = "allowAndName")]
    AllowAndName = 2,
    [System.Runtime.Serialization.EnumMember(Value = "default")]
    Default = 3,
}
internal enum StreamCompression : int {
    None = 0,
    Zlib = 1,
    LZW = 2,
}
internal enum PointerType : int {
    [System.Runtime.Serialization.EnumMember(Value = "mouse")]
    Mouse = 0,
    [System.Runtime.Serialization.EnumMember(Value = "pen")]
    Pen = 1,
}
internal enum PermissionState : int {
    [System.Runtime.Serialization.EnumMember(Value = "granted")]
    Granted = 0,
    [System.Runtime.Serialization.EnumMember(Value = "denied")]
    Denied = 1,
    [System.Runtime.Serialization.EnumMember(Value = "prompt")]
    Prompt = 2,
}
/// <summary>
/// Unknown is -1, below the zero member, so a default-initialized field reads as Remove, not
/// Unknown.
/// </summary>
internal enum ChangeKind : int {
    Unknown = -1,
    Remove = 0,
    Swap = 1,
}
/// <summary>
/// Numbers are fixed explicitly and do not follow declaration order: HeiseiKakuGothicW5 is 0 though
/// listed third. Reordering or inserting members never shifts stored values, but sorting by value
/// differs from source order.
/// </summary>
internal enum CjkFontName : int {
    HanyangSystemsGothicMedium = 2,
    HanyangSystemsShinMyeongJoMedium = 3,
    HeiseiKakuGothicW5 = 0,
    HeiseiMinchoW3 = 1,
    MonotypeHeiMedium = 4,
    MonotypeSungLight = 5,
    SinoTypeSongLight = 6,
}
/// <summary>
/// Values 0 to 19 follow declaration order. Only Timestamp has an explicit wire name, timeStamp,
/// because its member name differs in case.
/// </summary>
internal enum ConsoleMessageType : int {
    Log = 0,
    Debug = 1,
    Info = 2,
    Error = 3,
    Warning = 4,
    Dir = 5,
    Dirxml = 6,
    Table = 7,
    Trace = 8,
    Clear = 9,
    StartGroup = 10,
    StartGroupCollapsed = 11,
    EndGroup = 12,
    Assert = 13,
    Profile = 14,
    ProfileEnd = 15,
    Count = 16,
    TimeEnd = 17,
    Verbose = 18,
    [System.Runtime.Serialization.EnumMember(Value = "timeStamp")]
    Timestamp = 19,
}
internal enum AudioEncoding : int {
    Raw = 0,
    Signed = 1,
    muLaw = 2,
    ALaw = 3,
}
/// <summary>
/// Each import returning int carries a Win32 BOOL, where 0 means failure. SetLastError = true keeps
/// the error code so Marshal.GetLastWin32Error can return it after the call.
/// </summary>
internal sealed class NativeMethods {
    /// <summary>
    /// Every process, thread, pipe and token handle returned by the calls below stays open until it
    /// is passed here.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint = "CloseHandle", SetLastError = true)]
    public static extern int CloseHandle(nint handle);
    /// <summary>
    /// Fills readPipe and writePipe with the two ends of one anonymous pipe. pipeAttributes.Length
    /// must hold the struct size, a nonzero InheritHandle makes both ends inheritable, and size 0
    /// asks for the system default buffer.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint = "CreatePipe", SetLastError = true)]
    public static extern int CreatePipe(out nint readPipe, out nint writePipe, ref NativeMethods.SecurityAttributes pipeAttributes, uint size);
    /// <summary>
    /// No CharSet is given, so strings marshal as ANSI and the runtime resolves the A-suffixed
    /// export. inheritHandles must be nonzero for pipe handles placed in startupInfo to reach the
    /// child. On success, both handles in processInformation are the caller's to close.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint = "CreateProcess", SetLastError = true)]
    public static extern int CreateProcess(string applicationName, string commandLine, nint processAttributes, nint threadAttributes, int inheritHandles, uint creationFlags, nint environment, string currentDirectory, ref NativeMethods.StartupInfo startupInfo, out NativeMethods.ProcessInformation processInformation);
    [System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint = "GetLastError")]
    public static extern uint GetLastError();
    /// <summary>
    /// buffer is a raw pointer, so the caller must keep at least numberOfBytesToRead bytes of
    /// unmanaged or pinned memory valid for the whole call; numberOfBytesRead reports how many
    /// actually arrived.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint = "ReadFile", SetLastError = true)]
    public static extern int ReadFile(nint file, nint buffer, uint numberOfBytesToRead, out uint numberOfBytesRead, [System.Runtime.InteropServices.In] ref System.Threading.NativeOverlapped overlapped);
    /// <summary>
    /// mask selects which handle flag bits may change and flags gives their new values; for
    /// example, HANDLE_FLAG_INHERIT in mask with 0 in flags stops a handle from being inherited by
    /// child processes.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint = "SetHandleInformation", SetLastError = true)]
    public static extern int SetHandleInformation(nint handle, uint mask, uint flags);
    [System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint = "WriteFile", SetLastError = true)]
    public static extern int WriteFile(nint file, nint buffer, uint numberOfBytesToWrite, out uint numberOfBytesWritten, [System.Runtime.InteropServices.In] ref System.Threading.NativeOverlapped overlapped);
    /// <summary>
    /// Starts the child in the security context of token, which must be a primary token. The same
    /// inheritance rule and handle ownership as CreateProcess apply.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("advapi32.dll", EntryPoint = "CreateProcessAsUser", CharSet = System.Runtime.InteropServices.CharSet.Ansi, SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
    public static extern int CreateProcessAsUser(nint token, string applicationName, string commandLine, nint processAttributes, nint threadAttributes, int inheritHandles, uint creationFlags, nint environment, string currentDirectory, ref NativeMethods.StartupInfo startupInfo, out NativeMethods.ProcessInformation processInformation);
    /// <summary>
    /// Copies existingToken into newToken, which must later be closed. impersonationLevel and
    /// tokenType take the numbers of SecurityImpersonationLevel and TokenType as plain ints, and
    /// TokenPrimary (1) gives the kind of token CreateProcessAsUser accepts.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("advapi32.dll", EntryPoint = "DuplicateTokenEx", SetLastError = true)]
    public static extern int DuplicateTokenEx(nint existingToken, uint desiredAccess, ref NativeMethods.SecurityAttributes tokenAttributes, int impersonationLevel, int tokenType, ref nint newToken);
    public struct ProcessInformation {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public nint ProcessHandle;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public nint ThreadHandle;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint ProcessId;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint ThreadId;
    }
    /// <summary>
    /// Fields follow the native SECURITY_ATTRIBUTES order and widths, so Length is set to this
    /// struct's marshaled size before use; a zero SecurityDescriptor takes the default descriptor.
    /// </summary>
    public struct SecurityAttributes {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint Length;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public nint SecurityDescriptor;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public int InheritHandle;
    }
    /// <summary>
    /// Fields follow the native STARTUPINFO order, so reordering or retyping any member corrupts
    /// the call. Size must hold the marshaled struct size, and Windows uses StdInput, StdOutput and
    /// StdError only when Flags includes STARTF_USESTDHANDLES.
    /// </summary>
    public struct StartupInfo {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint Size;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public string Reserved;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public string Desktop;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public string Title;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint X;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint Y;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint XSize;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint YSize;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint XCountChars;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint YCountChars;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint FillAttribute;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public uint Flags;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public ushort ShowWindow;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public ushort CbReserved2;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public nint ReservedData;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public nint StdInput;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public nint StdOutput;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public nint StdError;
    }
    public enum TokenType : int {
        TokenPrimary = 1,
        TokenImpersonation = 2,
    }
    public enum SecurityImpersonationLevel : int {
        SecurityAnonymous = 0,
        SecurityIdentification = 1,
        SecurityImpersonation = 2,
        SecurityDelegation = 3,
    }
}
internal enum MarkerIcon : int {
    PushPin = 0,
    Tag = 1,
    Graph = 2,
    Paperclip = 3,
}
internal enum PowerState : int {
    [System.Runtime.Serialization.EnumMember(Value = "absent")]
    Absent = 0,
    [System.Runtime.Serialization.EnumMember(Value = "powered-off")]
    PoweredOff = 1,
    [System.Runtime.Serialization.EnumMember(Value = "powered-on")]
    PoweredOn = 2,
}
internal enum BrowserType : int {
    Chrome = 0,
    Firefox = 1,
    Chromium = 2,
    ChromeHeadlessShell = 3,
}
/// <summary>
/// Unknown is -1 while the named operations are 1, 2 and 16, distinct bits, so Copy plus Move gives
/// 17. Zero, the default of a field, has no name.
/// </summary>
[aux]
internal enum DragOperation : int {
    Unknown = -1,
    Copy = 1,
    Link = 2,
    Move = 16,
}
internal enum CoordinateSystem : int {
    Standard = 0,
    Cartesian = 1,
}
internal enum InterceptAction : int {
    Abort = 0,
    Respond = 1,
    Continue = 2,
    Disabled = 3,
    None = 4,
    AlreadyHandled = 5,
}
internal enum DragEventType : int {
    [System.Runtime.Serialization.EnumMember(Value = "dragEnter")]
    DragEnter = 0,
    [System.Runtime.Serialization.EnumMember(Value = "dragOver")]
    DragOver = 1,
    [System.Runtime.Serialization.EnumMember(Value = "drop")]
    Drop = 2,
}
internal enum BorderStyle : int {
    Fixed3D = 0,
    FixedSingle = 1,
    None = 2,
}
[EnumValue(0)]
internal enum RemoteValueType : int {
    Other = 0,
    Object = 1,
    Function = 2,
    Undefined = 3,
    String = 4,
    Number = 5,
    Boolean = 6,
    Symbol = 7,
    Bigint = 8,
}
/// <summary>
/// The Add variants are the first three modes plus 4: FillAdd 4 is Fill 0 + 4, StrokeAdd 5 is
/// Stroke 1 + 4, FillStrokeAdd 6 is FillStroke 2 + 4, while Add 7 stands alone.
/// </summary>
internal enum TextRenderMode : int {
    Fill = 0,
    Stroke = 1,
    FillStroke = 2,
    Invisible = 3,
    FillAdd = 4,
    StrokeAdd = 5,
    FillStrokeAdd = 6,
    Add = 7,
}
internal enum WindowState : int {
    [System.Runtime.Serialization.EnumMember(Value = "normal")]
    Normal = 0,
    [System.Runtime.Serialization.EnumMember(Value = "minimized")]
    Minimized = 1,
    [System.Runtime.Serialization.EnumMember(Value = "maximized")]
    Maximized = 2,
    [System.Runtime.Serialization.EnumMember(Value = "fullscreen")]
    Fullscreen = 3,
}
internal enum AnchorPosition : int {
    None = 0,
    Center = 1,
    TopLeft = 2,
    TopRight = 3,
    BottomLeft = 4,
    BottomRight = 5,
    CenterTop = 6,
    CenterBottom = 7,
    MiddleLeft = 8,
    MiddleRight = 9,
}
/// <summary>
/// Values run without gaps from Empty at 0 to DtlsMtu at 24, each set explicitly so the numbers
/// never depend on member order.
/// </summary>
internal enum TlsMessageType : int {
    Empty = 0,
    Data = 1,
    Token = 2,
    PackageParameters = 3,
    MissingBuffer = 4,
    ExtraData = 5,
    StreamTrailer = 6,
    StreamHeader = 7,
    NegotiationInfo = 8,
    Padding = 9,
    Stream = 10,
    ObjectIdList = 11,
    OidListSignature = 12,
    Target = 13,
    ChannelBindings = 14,
    ChangePassResp = 15,
    TargetHost = 16,
    Alert = 17,
    AppProtocolIds = 18,
    StrpProtProfiles = 19,
    StrpMasterKeyId = 20,
    TokenBinding = 21,
    PresharedKey = 22,
    PresharedKeyId = 23,
    DtlsMtu = 24,
}
/// <summary>
/// The attribute argument 0 equals None, which is also what a default-initialized field holds.
/// </summary>
[EnumValue(0)]
internal enum CookieSameSite : int {
    None = 0,
    Strict = 1,
    Lax = 2,
    Extended = 3,
    Default = 4,
}
/// <summary>
/// Only BeforeUnload needs an explicit wire name, because its member name differs in case from
/// beforeunload.
/// </summary>
internal enum DialogType : int {
    Alert = 0,
    Prompt = 1,
    Confirm = 2,
    [System.Runtime.Serialization.EnumMember(Value = "beforeunload")]
    BeforeUnload = 3,
}
/// <summary>
/// Buttons after None are distinct powers of two, so held buttons combine as bits, for example Left
/// with Right as 1 | 2 = 3; None at 0 means no button is held.
/// </summary>
internal enum MouseButton : int {
    [System.Runtime.Serialization.EnumMember(Value = "none")]
    None = 0,
    [System.Runtime.Serialization.EnumMember(Value = "left")]
    Left = 1,
    [System.Runtime.Serialization.EnumMember(Value = "right")]
    Right = 2,
    [System.Runtime.Serialization.EnumMember(Value = "middle")]
    Middle = 4,
    [System.Runtime.Serialization.EnumMember(Value = "back")]
    Back = 8,
    [System.Runtime.Serialization.EnumMember(Value = "forward")]
    Forward = 16,
}
/// <summary>
/// BaseUrl, CacheDir, Platform, Browser and WebProxy are all settable, so they can change between
/// calls. Most operations take a revision string, and CanDownloadAsync answers with a bool.
/// Uninstall, GetExecutablePath and GetInstalledBrowsers run synchronously, while the install and
/// locate calls are asynchronous.
/// </summary>
internal interface IBrowserFetcher {
    string BaseUrl {
        get;
        set;
    }
    string CacheDir {
        get;
        set;
    }
    BrowserPlatform Platform {
        get;
        set;
    }
    BrowserType Browser {
        get;
        set;
    }
    System.Net.IWebProxy WebProxy {
        get;
        set;
    }
    System.Threading.Tasks.Task<bool> CanDownloadAsync(string revision);
    System.Threading.Tasks.Task<InstallationInfo> InstallAsync();
    System.Threading.Tasks.Task<InstallationInfo> InstallWithOptionsAsync(InstallOptions options);
    System.Threading.Tasks.Task<InstallationInfo> LocateAsync(string revision);
    System.Collections.Generic.IEnumerable<InstallationInfo> GetInstalledBrowsers();
    void Uninstall(string revision);
    string GetExecutablePath(string revision);
}
/// <summary>
/// Coordinates are decimals. PressAsync comes with and without a position, and HoverAsync returns
/// an IMouseTarget through which an offset can be applied and reset.
/// </summary>
internal interface IPointerInput {
    System.Threading.Tasks.Task PressAsync(decimal x, decimal y);
    System.Threading.Tasks.Task<IMouseTarget> HoverAsync(decimal x, decimal y);
    System.Threading.Tasks.Task DragToAsync(decimal x, decimal y);
    System.Threading.Tasks.Task PressAsync();
}
internal interface IMouseTarget {
    System.Threading.Tasks.Task OffsetAsync(decimal x, decimal y);
    System.Threading.Tasks.Task ResetOffsetAsync();
}
/// <summary>
/// Console, dialog, load and close events each have an Add and Remove pair taking
/// EventHandler&lt;TargetWrapper&gt;, so a subscriber detaches by passing its delegate to the
/// matching Remove. Properties come back as a PropertyBag keyed by string, and HasProperty checks a
/// single name.
/// </summary>
internal interface IPageEventSource {
    void AddConsoleHandler(System.EventHandler<TargetWrapper> handler);
    void RemoveConsoleHandler(System.EventHandler<TargetWrapper> handler);
    void AddDialogHandler(System.EventHandler<TargetWrapper> handler);
    void RemoveDialogHandler(System.EventHandler<TargetWrapper> handler);
    void AddLoadHandler(System.EventHandler<TargetWrapper> handler);
    void RemoveLoadHandler(System.EventHandler<TargetWrapper> handler);
    void AddCloseHandler(System.EventHandler<TargetWrapper> handler);
    void RemoveCloseHandler(System.EventHandler<TargetWrapper> handler);
    PropertyBag<string, PropertyValue> GetProperties();
    System.Threading.Tasks.Task ReloadAsync();
    System.Collections.Generic.IEnumerable<IBrowserTarget> ResolveHandles(IBrowserTarget target);
    bool HasProperty(string name);
}
