/// <summary>
/// Groups a proxy server address, the list of hosts that bypass it and a download behavior choice
/// into one settable object. None of the values is checked or combined here, so callers read each
/// property exactly as it was set.
/// </summary>
internal sealed class ProxySettings {
    private string proxyServer;
    private string[] proxyBypassList;
    private DownloadBehaviorKind downloadBehavior;

    public string ProxyServer {
        get {
            var self = this;
            var value = self.proxyServer;
            return value;
        }
        set => proxyServer = value;
    }

    public string[] ProxyBypassList {
        get {
            var self = this;
            var value = self.proxyBypassList;
            return value;
        }
        set => proxyBypassList = value;
    }

    public DownloadBehaviorKind DownloadBehavior {
        get {
            var self = this;
            var value = self.downloadBehavior;
            return value;
        }
        set => downloadBehavior = value;
    }
}
