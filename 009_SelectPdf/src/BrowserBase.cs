/// <summary>
/// Browser settings; certificate acceptance is read-only, the other settings are settable.
/// </summary>
internal interface BrowserBase
{
    bool AcceptInsecureCerts { get; }
    bool NetworkEnabled { get; set; }
    bool IssuesEnabled { get; set; }
    DeviceMetrics DefaultViewport { get; set; }
}
