/// <summary>
/// Controls one browser tab. It has a string Id and a back-reference to its IBrowserConnection, and
/// it can be disposed synchronously or asynchronously. Target created, changed and destroyed
/// handlers are attached through Add/Remove pairs. Cookies can be set as BrowserCookie or
/// CookieRecord arrays and deleted by descriptor. Permissions are granted per origin, as either a
/// PermissionEntry sequence or a Permission array, and ClearPermissionsAsync removes them.
/// Navigation, page listing and target waiting mirror the connection-level calls.
/// </summary>
internal interface IBrowserTab : System.IDisposable, System.IAsyncDisposable {
    void AddTargetCreated(System.EventHandler<TargetWrapper> handler);
    void RemoveTargetCreated(System.EventHandler<TargetWrapper> handler);
    void AddTargetChanged(System.EventHandler<TargetWrapper> handler);
    void RemoveTargetChanged(System.EventHandler<TargetWrapper> handler);
    void AddTargetDestroyed(System.EventHandler<TargetWrapper> handler);
    void RemoveTargetDestroyed(System.EventHandler<TargetWrapper> handler);
    string Id {
        get;
    }
    IBrowserConnection Browser {
        get;
    }
    bool IsClosed {
        get;
    }
    System.Threading.Tasks.Task CloseAsync();
    System.Threading.Tasks.Task<CookieRecord[]> GetCookiesAsync();
    System.Threading.Tasks.Task SetCookiesAsync(BrowserCookie[] cookies);
    System.Threading.Tasks.Task SetCookiesAsync(CookieRecord[] cookies);
    System.Threading.Tasks.Task DeleteCookiesAsync(CookieDescriptor[] cookies);
    System.Threading.Tasks.Task ClearPermissionsAsync();
    System.Threading.Tasks.Task<NavigationResult> NavigateAsync(NavigationOptions options);
    System.Threading.Tasks.Task GrantPermissionsAsync(string origin, System.Collections.Generic.IEnumerable<PermissionEntry> permissions);
    System.Threading.Tasks.Task GrantPermissionsAsync(string origin, Permission[] permissions);
    System.Threading.Tasks.Task<NavigationResult[]> GetPagesAsync(bool includeAll);
    IBrowserTarget[] GetTargets();
    System.Threading.Tasks.Task<IBrowserTarget> WaitForTargetAsync(System.Func<IBrowserTarget, bool> predicate, RemoteObjectId options);
}
