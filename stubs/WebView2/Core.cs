// Stand-in for the Edge WebView2 control, Core part: the environment, the browser object and the
// settings the callers set. There is no browser: the WinForms control shows PDF pages as images.
using System;
using System.Threading.Tasks;

namespace Microsoft.Web.WebView2.Core
{
    public sealed class CoreWebView2EnvironmentOptions
    {
    }

    public sealed class CoreWebView2Environment
    {
        private CoreWebView2Environment(string userDataFolder)
        {
            UserDataFolder = userDataFolder;
        }

        public string UserDataFolder { get; }

        public static Task<CoreWebView2Environment> CreateAsync(string browserExecutableFolder, string userDataFolder, CoreWebView2EnvironmentOptions options)
        {
            return Task.FromResult(new CoreWebView2Environment(userDataFolder));
        }
    }

    public sealed class CoreWebView2
    {
        internal CoreWebView2(CoreWebView2Environment environment)
        {
            Environment = environment;
        }

        public CoreWebView2Environment Environment { get; }
        public CoreWebView2Settings Settings { get; } = new CoreWebView2Settings();
    }

    public sealed class CoreWebView2Settings
    {
        public CoreWebView2PdfToolbarItems HiddenPdfToolbarItems { get; set; }
        public bool AreDefaultScriptDialogsEnabled { get; set; } = true;
        public bool IsStatusBarEnabled { get; set; } = true;
        public bool AreHostObjectsAllowed { get; set; } = true;
        public bool IsBuiltInErrorPageEnabled { get; set; } = true;
        public bool AreDevToolsEnabled { get; set; } = true;
    }

    /// <summary>The buttons of the PDF viewer's toolbar; the page images have no toolbar.</summary>
    [Flags]
    public enum CoreWebView2PdfToolbarItems
    {
        None = 0,
        Save = 1,
        SaveAs = 2,
        FullScreen = 4
    }

    public sealed class CoreWebView2InitializationCompletedEventArgs : EventArgs
    {
        internal CoreWebView2InitializationCompletedEventArgs(Exception exception)
        {
            InitializationException = exception;
        }

        public bool IsSuccess => InitializationException == null;
        public Exception InitializationException { get; }
    }
}
