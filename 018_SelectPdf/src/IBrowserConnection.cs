/// <summary>
/// Controls one headless-browser connection. Handlers are attached and detached through paired
/// Add/Remove methods rather than C# events, covering close, disconnect and the target created,
/// changed, destroyed and discovered notifications. DefaultWaitForTimeout is the only writable
/// property; the rest expose state such as IsClosed, IsConnected, the browser Process and the
/// WebSocket endpoint. Shutdown has two forms: CloseAsync returns a task, while Disconnect is
/// synchronous, and the connection can also be disposed synchronously or asynchronously. Work on
/// tabs and pages goes through CreateTabAsync, NewPageAsync, ActivatePageAsync and ClosePageAsync,
/// which are keyed by string ids. SetCookiesAsync accepts either BrowserCookie or CookieRecord
/// arrays. WaitForTargetAsync completes with a target chosen by the caller's predicate. Functions
/// are exposed to pages by name and removed one at a time or all at once through RemoveBinding and
/// ClearBindings.
/// </summary>
internal interface IBrowserConnection : System.IDisposable, System.IAsyncDisposable {
    void AddClosed(System.EventHandler handler);
    void RemoveClosed(System.EventHandler handler);
    void AddDisconnected(System.EventHandler handler);
    void RemoveDisconnected(System.EventHandler handler);
    void AddTargetChanged(System.EventHandler<TargetWrapper> handler);
    void RemoveTargetChanged(System.EventHandler<TargetWrapper> handler);
    void AddTargetCreated(System.EventHandler<TargetWrapper> handler);
    void RemoveTargetCreated(System.EventHandler<TargetWrapper> handler);
    void AddTargetDestroyed(System.EventHandler<TargetWrapper> handler);
    void RemoveTargetDestroyed(System.EventHandler<TargetWrapper> handler);
    void AddTargetDiscovered(System.EventHandler<TargetWrapper> handler);
    void RemoveTargetDiscovered(System.EventHandler<TargetWrapper> handler);
    IBrowserTab DefaultContext {
        get;
    }
    BrowserType BrowserType {
        get;
    }
    int DefaultWaitForTimeout {
        get;
        set;
    }
    bool IsClosed {
        get;
    }
    bool IsConnected {
        get;
    }
    System.Diagnostics.Process Process {
        get;
    }
    IBrowserTarget Target {
        get;
    }
    string WebSocketEndpoint {
        get;
    }
    BrowserDebugInfo DebugInfo {
        get;
    }
    IBrowserTab[] GetTabs();
    System.Threading.Tasks.Task CloseAsync();
    System.Threading.Tasks.Task<IBrowserTab> CreateTabAsync(ProxySettings options);
    void Disconnect();
    System.Threading.Tasks.Task<string> GetVersionAsync();
    System.Threading.Tasks.Task<string> GetUserAgentAsync();
    System.Threading.Tasks.Task<NavigationResult> NavigateAsync(NavigationOptions options);
    System.Threading.Tasks.Task<NavigationResult[]> GetPagesAsync(bool includeAll);
    IBrowserTarget[] GetTargets();
    System.Threading.Tasks.Task<IBrowserTarget> WaitForTargetAsync(System.Func<IBrowserTarget, bool> predicate, RemoteObjectId options);
    void ExposeFunction(string name, BindingCallback callback);
    void RemoveBinding(string name);
    void ClearBindings();
    System.Threading.Tasks.Task<SessionState> GetSessionStateAsync(string id);
    System.Threading.Tasks.Task SetSessionStateAsync(string id, SessionState state);
    System.Threading.Tasks.Task<PageInfo[]> GetPageInfosAsync();
    System.Threading.Tasks.Task<PageInfo> NewPageAsync(PageOptions options);
    System.Threading.Tasks.Task ClosePageAsync(string id);
    System.Threading.Tasks.Task GrantPermissionsAsync(string origin, Permission[] permissions);
    System.Threading.Tasks.Task<CookieRecord[]> GetCookiesAsync();
    System.Threading.Tasks.Task SetCookiesAsync(BrowserCookie[] cookies);
    System.Threading.Tasks.Task SetCookiesAsync(CookieRecord[] cookies);
    System.Threading.Tasks.Task DeleteCookiesAsync(CookieDescriptor[] cookies);
    System.Threading.Tasks.Task<string> EvaluateAsync(string expression);
    System.Threading.Tasks.Task ActivatePageAsync(string id);
    System.Threading.Tasks.Task<System.Collections.Generic.IReadOnlyDictionary<string, ExtensionInfo>> GetExtensionsAsync();
    System.Threading.Tasks.Task<CdpClient> CreateClientAsync();
}
