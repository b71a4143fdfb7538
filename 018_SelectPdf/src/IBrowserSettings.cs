/// <summary>
/// Only AcceptInsecureCerts is read-only; the network, issues and default-viewport settings can
/// also be set.
/// </summary>
internal interface IBrowserSettings
{
    bool AcceptInsecureCerts { get; }

    bool NetworkEnabled { get; set; }

    bool IssuesEnabled { get; set; }

    Viewport DefaultViewport { get; set; }

}
