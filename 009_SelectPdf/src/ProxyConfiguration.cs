/// <summary>
/// Proxy settings.
/// </summary>
internal sealed class ProxyConfiguration
{
    /// <summary>
    /// Plain backing fields with no validation; all start null or default.
    /// </summary>
    private string proxyServer;
    /// <summary>
    /// The array reference is stored as given, so later edits by the caller show up here.
    /// </summary>
    private string[] proxyBypassList;
    private ewg downloadBehavior;

    /// <summary>
    /// Proxy server name.
    /// </summary>
    public string ProxyServer
    {
        get => proxyServer;
        set => proxyServer = value;
    }

    /// <summary>
    /// Hostnames to bypass.
    /// </summary>
    public string[] ProxyBypassList
    {
        get => proxyBypassList;
        set => proxyBypassList = value;
    }

    public ewg DownloadBehavior
    {
        get => downloadBehavior;
        set => downloadBehavior = value;
    }
}
