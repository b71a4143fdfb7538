/*
 * Describes one browser build held in a BrowserCache by browser type, platform and build id. It
 * joins the cache's install directory with a relative executable path chosen per browser type to
 * find the program.
 */
using System;

internal sealed class InstallationInfo {
    private BrowserType browser;
    private string buildId;
    private BrowserPlatform platform;
    /// <summary>
    /// Nullable: null means no value has been recorded yet, which is distinct from false; only this
    /// assembly can set it.
    /// </summary>
    private bool? permissionsFixed;
    private BrowserCache cache;

    /// <summary>
    /// The constructor only stores values; nothing here checks that the build is actually present
    /// in the cache.
    /// </summary>
    internal InstallationInfo(BrowserCache browserCache, BrowserType browserType, string build, BrowserPlatform browserPlatform) {
        Cache = browserCache;
        Browser = browserType;
        BuildId = build;
        Platform = browserPlatform;
    }

    public BrowserType Browser {
        get {
            var self = this;
            var value = self.browser;
            return value;
        }
        set => browser = value;
    }

    public string BuildId {
        get {
            var self = this;
            var value = self.buildId;
            return value;
        }
        set => buildId = value;
    }

    public BrowserPlatform Platform {
        get {
            var self = this;
            var value = self.platform;
            return value;
        }
        set => platform = value;
    }

    public bool? PermissionsFixed {
        get {
            var self = this;
            var value = self.permissionsFixed;
            return value;
        }
        internal set => permissionsFixed = value;
    }

    internal BrowserCache Cache {
        get {
            var self = this;
            var value = self.cache;
            return value;
        }
        set => cache = value;
    }

    public string GetInstallPath() {
        // The properties are read at call time, so changing Browser, Platform, BuildId or Cache
        // after construction changes the path returned.
        var installDir = Cache.GetInstallationDir(Browser, Platform, BuildId);
        // Path.Combine returns the second part unchanged if that part is itself rooted.
        return System.IO.Path.Combine(installDir, GetRelativeExecutablePath(Browser, Platform, BuildId));
    }

    private static string GetRelativeExecutablePath(BrowserType browserType, BrowserPlatform browserPlatform, string build) {
        string path;
        switch (browserType) {
            case BrowserType.Chrome: path = ChromeDistribution.GetRelativeExecutablePath(browserPlatform, build); break;
            case BrowserType.ChromeHeadlessShell: path = ChromeHeadlessShellDistribution.GetRelativeExecutablePath(browserPlatform, build); break;
            case BrowserType.Chromium: path = ChromiumDistribution.GetRelativeExecutablePath(browserPlatform, build); break;
            case BrowserType.Firefox: path = FirefoxDistribution.GetRelativeExecutablePath(browserPlatform, build); break;
            // Any other BrowserType, including an undefined value cast to the enum, throws
            // NotSupportedException, so GetInstallPath fails for it too.
            default: throw new NotSupportedException();
        }

        return path;
    }
}
