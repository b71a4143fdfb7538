/*
 * Turns a web address or an HTML string into a System.Drawing.Image by passing the settings
 * gathered on this object to one of three paths: a WebPageRenderer built by CreateBlinkRenderer,
 * an HtmlRenderer built by CreateCefRenderer, or a PackageLoader fed a ConversionOptions.
 * ConvertUrl and ConvertHtmlString choose the path from RenderingEngine while holding the slot
 * from HtmlToPdf.AcquireConversionSlot. They then read GlobalProperties.LicenseKey and may stamp
 * text on the result. The internal attc overloads expose the PackageLoader path to other code and
 * return every ImageHolder produced, with optional layout, record entries and document name.
 * Settings live partly in fields here and partly in the ConversionSettings object, and each
 * conversion reads them only when it builds its options.
 */
namespace SelectPdf {
    /// <summary>
    /// Holds no per-call state: each conversion builds its option objects from the current property
    /// values, so changing a property affects only later calls. The shared ConversionSettings is
    /// handed out by attf, and it is also read directly by several properties.
    /// </summary>
    public class HtmlToImage {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string mediaType;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string visibleElementId;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string visibleElementSelector;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] HtmlToPdfStartupMode startupMode;
        /// <summary>
        /// Starts empty rather than null. The PackageLoader overloads pass it straight into
        /// ConversionOptions, and CreateEngineOptions copies it into the engine options.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string startupScript = string.Empty;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] int webPageWidth;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] int webPageHeight;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] bool webPageFixedSize;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] HtmlToPdfProxyOptions proxyOptions;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] ConversionSettings settings;
        /// <summary>
        /// atrt and atru default to 595 and 842. SetPageCount falls back to these same numbers
        /// whenever a field holds zero or less, and CreateEngineOptions passes the pair as a SizeF
        /// scale factor to both browser engines.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] internal int atrt = 595;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] internal int atru = 842;
        /// <summary>
        /// atrv through atsa start at zero. Only atrz and atsa are written in this class, by
        /// SetPageCount, and all eight reach ConversionOptions only in the attc overloads that use
        /// output format 2.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] internal int atrv;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] internal int atrw;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] internal int atrx;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] internal int atry;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] internal int atrz;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] internal int atsa;
        /// <summary>
        /// Read and written only through attd() and attd(int). A value above zero turns on
        /// ApplyPageLimit and makes the record-returning attc overloads keep only the first
        /// ImageHolder.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private int pageLimit;
        /// <summary>
        /// Starts true and is passed to both engines as KeepAlive by CreateEngineOptions. The
        /// PackageLoader path never reads it.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] bool drawBackground = true;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string logFileName;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] Microsoft.Extensions.Logging.ILoggerFactory loggerFactory;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] Microsoft.Extensions.Logging.ILogger logger;
        /// <summary>
        /// Only CreateCefRenderer reads this value, as Limit. The Blink and PackageLoader paths
        /// ignore it.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] int maxConversionTime = 60;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] RenderingEngine renderingEngine;
        /// <summary>
        /// Starts enabled with a delay of 50. Both values are forwarded unchanged to the engine
        /// options as Normalize and BatchSize.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] bool lazyImagesLoadingEnabled = true;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] int lazyImagesLoadingDelay = 50;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string windowStatus = string.Empty;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] bool enableOfflineMode;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] bool webGlEnabled;
        /// <summary>
        /// The launch timeout of 5000 and the tries count of 5 are copied only by
        /// CreateBlinkRenderer. blinkMaxThreadPoolWorkers is copied there too, as RetryDelayMs.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] int blinkEngineLaunchTimeout = 5000;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] int blinkEngineLaunchMaxTries = 5;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] int blinkMaxThreadPoolWorkers = 1000;
        /// <summary>
        /// Starts as an empty array rather than null, so Tags in the engine options is never null
        /// unless a caller assigns null.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string[] clickElementsSelectors = new string[0];
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] int clickElementsDelayBefore = 20;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] int clickElementsDelayAfter = 200;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] int postLoadingScriptDelayAfter = 20;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string postLoadingScript;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string customCss;
        /// <summary>
        /// Created here, so the Cef path's null check only matters after a caller assigns null.
        /// CreateBlinkRenderer reads its members without a check, so a null value makes the Blink
        /// path throw NullReferenceException.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] LoginOptions loginOptions = new LoginOptions();
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string externalBrowserEndpoint;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string blinkEnginePath;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string blinkEngineTemporaryFilesPath;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string cefEnginePath;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] string cefEngineTemporaryFilesPath;

        /// <summary>
        /// Sets a width of 1024 and a height of 0, which leaves the fixed size off. It makes a
        /// fresh ConversionSettings and proxy options, selects WebKit, and creates a private
        /// LoggerFactory. attc(ILoggerFactory) can replace that factory later.
        /// </summary>
        public HtmlToImage() {
            webPageWidth = 1024;
            webPageHeight = 0;
            webPageFixedSize = false;
            proxyOptions = new HtmlToPdfProxyOptions();
            settings = new ConversionSettings();
            this.RenderingEngine = SelectPdf.RenderingEngine.WebKit;
            logFileName = null;
            loggerFactory = new Microsoft.Extensions.Logging.LoggerFactory();
            logger = Microsoft.Extensions.Logging.LoggerFactoryExtensions.CreateLogger<HtmlToImage>(loggerFactory);
        }

        /// <summary>
        /// Runs the default constructor first, so only the width differs from the defaults. Height
        /// stays 0 and the fixed size stays off.
        /// </summary>
        public HtmlToImage(int webPageWidth) : this() {
            this.webPageWidth = webPageWidth;
        }

        /// <summary>
        /// Assigns the fields directly, bypassing the WebPageHeight setter, and so repeats its rule
        /// here: a positive height also sets webPageFixedSize, while 0 or less leaves it false.
        /// </summary>
        public HtmlToImage(int webPageWidth, int webPageHeight) : this() {
            this.webPageHeight = webPageHeight;
            this.webPageWidth = webPageWidth;
            if (this.webPageHeight > 0) { this.webPageFixedSize = true; }
        }

        /// <summary>
        /// Derives a height from a page count, stores it in settings.PageWidth, and sets atrz to 1
        /// and atsa to the count. Those values reach only the ConversionOptions built after this
        /// call.
        /// </summary>
        private void SetPageCount(int pageCount) {
            // A width of 0 or less falls back to 1024. The same fallback applies to atrt and atru
            // below, so the divisor can never be zero.
            int width = webPageWidth > 0 ? webPageWidth : 1024;
            int pageWidthPoints = atrt > 0 ? atrt : 595;
            // Computed in long and divided with integer division. With the defaults: 842 × 1024 =
            // 862208, and 862208 / 595 = 1449.
            long pageHeightPixels = (long)(atru > 0 ? atru : 842) * (long)width / pageWidthPoints;
            // The page count multiplies a long here, so the product cannot overflow int before
            // clamping. With 3 pages and the defaults: 3 × 1449 − 64 = 4283.
            long totalHeight = pageCount * pageHeightPixels - 64;
            // Clamps the result to the range 1000 to 32000. One default page gives 1449 − 64 =
            // 1385, which is left unchanged, while a count of 0 or below gives 1000.
            if (totalHeight < 1000) totalHeight = 1000;
            if (totalHeight > 32000) totalHeight = 32000;
            // The cast back to int is safe only because of the clamp above.
            settings.PageWidth = (int)totalHeight;
            atrz = 1;
            atsa = pageCount;
        }

        /// <summary>
        /// Getter and setter for pageLimit. The attd(string) overload further down is a separate
        /// method that renders through CreateCefRenderer.
        /// </summary>
        internal int attd() { return pageLimit; }

        internal void attd(int a) { pageLimit = a; }

        /// <summary>
        /// Does nothing while pageLimit is 0 or below. Otherwise it rewrites settings.PageWidth,
        /// atrz and atsa on every call, so the values persist into later conversions on the same
        /// object.
        /// </summary>
        private void ApplyPageLimit() {
            if (attd() > 0) { SetPageCount(attd()); }
        }

        /// <summary>
        /// A null argument gets a fresh LoggerFactory instead. The logger is recreated from the new
        /// factory, but providers added earlier through LogFileName stay on the old factory. Call
        /// this before setting LogFileName.
        /// </summary>
        internal void attc(Microsoft.Extensions.Logging.ILoggerFactory a) {
            loggerFactory = a ?? new Microsoft.Extensions.Logging.LoggerFactory();
            logger = Microsoft.Extensions.Logging.LoggerFactoryExtensions.CreateLogger<HtmlToImage>(loggerFactory);
        }

        /// <summary>
        /// Every new non-empty name adds another PrefixLoggerProvider to the current factory.
        /// Setting the current name again does nothing, and setting null or empty afterwards
        /// removes none of them.
        /// </summary>
        public string LogFileName {
            get { return logFileName; }
            set {
                if (string.Equals(logFileName, value)) { return; }
                logFileName = value;
                if (!string.IsNullOrEmpty(logFileName)) { loggerFactory.AddProvider(new PrefixLoggerProvider(logFileName)); }
            }
        }

        /// <summary>
        /// Setting an id also derives visibleElementSelector from it through StringUtil.ypx,
        /// replacing any selector set before. The two properties overwrite each other, so the last
        /// one set wins.
        /// </summary>
        public string VisibleWebElementId {
            get { return visibleElementId; }
            set { visibleElementId = value; visibleElementSelector = StringUtil.ypx(value); }
        }

        /// <summary>
        /// Sets the id and the selector together without deriving either, unlike the two public
        /// setters.
        /// </summary>
        internal void attc(string a, string c) { visibleElementId = a; visibleElementSelector = c; }

        /// <summary>
        /// Clears the id, so a later StringUtil.ypx(visibleElementId, visibleElementSelector) call
        /// sees only this selector.
        /// </summary>
        public string VisibleWebElementSelector {
            get { return visibleElementSelector; }
            set { visibleElementSelector = value; visibleElementId = null; }
        }

        public HtmlToPdfStartupMode StartupMode { get { return startupMode; } set { startupMode = value; } }

        public string StartupScript { get { return startupScript; } set { startupScript = value; } }

        public int WebPageWidth { get { return webPageWidth; } set { webPageWidth = value; } }

        /// <summary>
        /// A positive value also turns webPageFixedSize on. Setting 0 later does not turn it off;
        /// only the WebPageFixedSize setter can clear it.
        /// </summary>
        public int WebPageHeight {
            get { return webPageHeight; }
            set { webPageHeight = value; if (webPageHeight > 0) { webPageFixedSize = true; } }
        }

        public bool WebPageFixedSize { get { return webPageFixedSize; } set { webPageFixedSize = value; } }

        public bool JavaScriptEnabled { get { return settings.akai; } set { settings.akai = value; } }

        public bool PluginsEnabled { get { return settings.EmbedFonts; } set { settings.EmbedFonts = value; } }

        public bool DrawBackground { get { return drawBackground; } set { drawBackground = value; } }

        internal bool atte() { return settings.akak; }

        internal void attc(bool a) { settings.akak = a; }

        /// <summary>
        /// Read-only: the options object is created once in the constructor, and callers change its
        /// members in place. Every path copies host, port, username and password from it at
        /// conversion time.
        /// </summary>
        public HtmlToPdfProxyOptions ProxyOptions { get { return proxyOptions; } }

        public string AuthenticationUsername { get { return settings.akar; } set { settings.akar = value; } }

        public string AuthenticationPassword { get { return settings.akas; } set { settings.akas = value; } }

        public int MinPageLoadTime { get { return settings.akat; } set { settings.akat = value; } }

        public int MaxPageLoadTime { get { return settings.akau; } set { settings.akau = value; } }

        public int MaxConversionTime { get { return maxConversionTime; } set { maxConversionTime = value; } }

        public SecureProtocol SecureProtocol { get { return settings.akav; } set { settings.akav = value; } }

        /// <summary>
        /// These three collections are owned by ConversionSettings and exposed by reference, so
        /// callers add entries directly. Nothing here clears them between conversions.
        /// </summary>
        public System.Collections.Specialized.NameValueCollection HttpCookies { get { return settings.akbe; } }

        public System.Collections.Specialized.NameValueCollection HttpHeaders { get { return settings.RequestHeaders; } }

        public System.Collections.Specialized.NameValueCollection HttpPostParameters { get { return settings.Cookies; } }

        /// <summary>
        /// Returns the live ConversionSettings rather than a copy, so changes made through it are
        /// visible to every property backed by settings.
        /// </summary>
        internal ConversionSettings attf() { return settings; }

        public RenderingEngine RenderingEngine { get { return renderingEngine; } set { renderingEngine = value; } }

        public bool DenyLocalFileAccess { get { return settings.ShowFooter; } set { settings.ShowFooter = value; } }

        public bool LazyImagesLoadingEnabled { get { return lazyImagesLoadingEnabled; } set { lazyImagesLoadingEnabled = value; } }

        public int LazyImagesLoadingDelay { get { return lazyImagesLoadingDelay; } set { lazyImagesLoadingDelay = value; } }

        public string WindowStatus { get { return windowStatus; } set { windowStatus = value; } }

        public bool EnableOfflineMode { get { return enableOfflineMode; } set { enableOfflineMode = value; } }

        public bool WebGlEnabled { get { return webGlEnabled; } set { webGlEnabled = value; } }

        public int BlinkEngineLaunchTimeout { get { return blinkEngineLaunchTimeout; } set { blinkEngineLaunchTimeout = value; } }

        public int BlinkEngineLaunchMaxTries { get { return blinkEngineLaunchMaxTries; } set { blinkEngineLaunchMaxTries = value; } }

        public int BlinkMaxThreadPoolWorkers { get { return blinkMaxThreadPoolWorkers; } set { blinkMaxThreadPoolWorkers = value; } }

        public string[] ClickElementsSelectors { get { return clickElementsSelectors; } set { clickElementsSelectors = value; } }

        public int ClickElementsDelayBefore { get { return clickElementsDelayBefore; } set { clickElementsDelayBefore = value; } }

        public int ClickElementsDelayAfter { get { return clickElementsDelayAfter; } set { clickElementsDelayAfter = value; } }

        public string PostLoadingScript { get { return postLoadingScript; } set { postLoadingScript = value; } }

        public int PostLoadingScriptDelayAfter { get { return postLoadingScriptDelayAfter; } set { postLoadingScriptDelayAfter = value; } }

        public string CustomCSS { get { return customCss; } set { customCss = value; } }

        public LoginOptions LoginOptions { get { return loginOptions; } set { loginOptions = value; } }

        public string ExternalBrowserEndpoint { get { return externalBrowserEndpoint; } set { externalBrowserEndpoint = value; } }

        public string BlinkEnginePath { get { return blinkEnginePath; } set { blinkEnginePath = value; } }

        public string BlinkEngineTemporaryFilesPath { get { return blinkEngineTemporaryFilesPath; } set { blinkEngineTemporaryFilesPath = value; } }

        public string CefEnginePath { get { return cefEnginePath; } set { cefEnginePath = value; } }

        public string CefEngineTemporaryFilesPath { get { return cefEngineTemporaryFilesPath; } set { cefEngineTemporaryFilesPath = value; } }

        /// <summary>
        /// Flow: wait for the shared conversion slot, render with the engine chosen by
        /// RenderingEngine, release the slot, then apply the licence checks and the optional stamp
        /// outside the slot.
        /// </summary>
        public System.Drawing.Image ConvertUrl(string url) {
            System.Drawing.Image image = null;
            bool lockWasTaken = false;
            // If WaitOne throws, the flag is set, the finally block skips the Release, and the
            // conversion still runs.
            try { HtmlToPdf.AcquireConversionSlot().WaitOne(); } catch { lockWasTaken = true; }
            try {
                // WebKit is served by attc(string) and Chromium by attd(string). Any other value
                // goes through the PackageLoader overload, which is asked for its layout as well.
                if (this.RenderingEngine == RenderingEngine.WebKit) {
                    image = attc(url);
                } else if (this.RenderingEngine == RenderingEngine.Chromium) {
                    image = attd(url);
                } else {
                    // attc throws when no ImageHolder comes back, so index 0 always exists here.
                    // Any further images from that path are dropped.
                    LayoutDocument layout;
                    image = attc(url, true, out layout)[0].GetImage();
                }
            } finally {
                // Release is skipped only when the wait failed, and a failing Release is swallowed
                // so it cannot hide an exception from the render.
                if (!lockWasTaken) {
                    try { HtmlToPdf.AcquireConversionSlot().Release(); } catch { }
                }
            }
            // The stamp is drawn unless a non-empty key validates to a kind other than
            // Tx170_.Trial. An empty key always gets the stamp.
            bool shouldDrawTrial = true;
            if (!string.IsNullOrEmpty(GlobalProperties.LicenseKey)) {
                ReceiptRecord license = VersionValidator.ValidateVersion(GlobalProperties.LicenseKey);
                // A Limited licence throws once the current local time is later than GetIssuedAt.
                // By then the image has already been rendered and the slot released, and the image
                // is not returned.
                if (license.GetStatus() == LicenseType.Limited) {
                    if (System.DateTime.Now.CompareTo(license.GetIssuedAt()) > 0) {
                        throw new HtmlToPdfException(MessageCatalog.Decode(-75753811));
                    }
                }
                if (license.GetKind() != Tx170_.Trial) { shouldDrawTrial = false; }
            }
            // Draws directly onto the image about to be returned, so the caller receives the
            // stamped pixels.
            if (shouldDrawTrial) { DrawWatermark(image, MessageCatalog.Decode(-75753917)); }
            return image;
        }

        /// <summary>
        /// Delegates with an empty base URL, which every engine path passes along unchanged.
        /// </summary>
        public System.Drawing.Image ConvertHtmlString(string htmlString) {
            return ConvertHtmlString(htmlString, string.Empty);
        }

        /// <summary>
        /// Follows the same slot, engine and licence sequence as ConvertUrl. For the PackageLoader
        /// path the base URL is passed twice, as the primary and the secondary base.
        /// </summary>
        public System.Drawing.Image ConvertHtmlString(string htmlString, string baseUrl) {
            System.Drawing.Image image = null;
            bool lockWasTaken = false;
            try { HtmlToPdf.AcquireConversionSlot().WaitOne(); } catch { lockWasTaken = true; }
            try {
                if (this.RenderingEngine == RenderingEngine.WebKit) {
                    image = attd(htmlString, baseUrl);
                } else if (this.RenderingEngine == RenderingEngine.Chromium) {
                    image = atte(htmlString, baseUrl);
                } else {
                    LayoutDocument layout;
                    image = attc(htmlString, baseUrl, baseUrl, true, out layout)[0].GetImage();
                }
            } finally {
                if (!lockWasTaken) {
                    try { HtmlToPdf.AcquireConversionSlot().Release(); } catch { }
                }
            }
            bool shouldDrawTrial = true;
            if (!string.IsNullOrEmpty(GlobalProperties.LicenseKey)) {
                ReceiptRecord license = VersionValidator.ValidateVersion(GlobalProperties.LicenseKey);
                if (license.GetStatus() == LicenseType.Limited) {
                    if (System.DateTime.Now.CompareTo(license.GetIssuedAt()) > 0) {
                        throw new HtmlToPdfException(MessageCatalog.Decode(-75753811));
                    }
                }
                if (license.GetKind() != Tx170_.Trial) { shouldDrawTrial = false; }
            }
            if (shouldDrawTrial) { DrawWatermark(image, MessageCatalog.Decode(-75753917)); }
            return image;
        }

        /// <summary>
        /// URL variant of the PackageLoader path with output format 10. The page limit is not
        /// applied here, and the eight trailing integers are zeros. The layout is fetched only when
        /// c is true; otherwise e stays null.
        /// </summary>
        internal ImageHolder[] attc(string a, bool c, out LayoutDocument e) {
            e = null;
            string logPath = logFileName;
            string url = a;
            string htmlString = null;
            string baseUrl = null;
            string secondaryBaseUrl = null;
            // Combines the id and the selector, whichever was set last, into the single selector
            // sent to the loader.
            string elementSelector = StringUtil.ypx(visibleElementId, visibleElementSelector);
            int outputFormat = 10;
            // The proxy type is passed as its enum name string.
            ConnectionSettings proxy = new ConnectionSettings(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString());
            // The global switch can force local file access off even when DenyLocalFileAccess is
            // false; it can never turn the setting back on.
            bool denyLocalFileAccess = GlobalProperties.ForceDenyLocalFileAccess || settings.ShowFooter;
            // MaxPageLoadTime and MinPageLoadTime are multiplied by 1000 here; for example, 30
            // becomes 30000. The maximum is cast to uint, so a negative value wraps to a large
            // number.
            PackageLoader loader = new PackageLoader(new ConversionOptions(url, htmlString, baseUrl, secondaryBaseUrl, elementSelector, (uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000, logPath, (ImageFormat2)outputFormat, WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled, settings.akaw, settings.akax, settings.akay, new NameValuePair(settings.akar, settings.akas), proxy, HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath, settings.akak, settings.akap, settings.PageWidth, mediaType, startupMode.ToString().ToLower(), startupScript, settings.akan, settings.akal, HttpPostParameters, settings.akam, denyLocalFileAccess, (int)settings.akav, 0, 0, 0, 0, 0, 0, 0, 0), loggerFactory);
            loader.AttachToProcess();
            // Failure is checked before the stream count. A failed load throws with the loader's
            // own error text, and an empty result throws a catalog message.
            if (loader.HasFailed()) { throw new System.Exception(loader.GetLastError()); }
            if (loader.GetFileStreams().Count == 0) { throw new System.Exception(MessageCatalog.Decode(-75753881)); }
            ImageHolder[] results = new ImageHolder[loader.GetFileStreams().Count];
            loader.GetFileStreams().CopyTo(results);
            // The layout is read only on request, so callers that pass false get null.
            if (c) { e = loader.GetLayout(); }
            return results;
        }

        /// <summary>
        /// HTML-string twin of the overload above: url is null, and c and e become the primary and
        /// secondary base URLs. Output format 10 and the zero trailing integers are the same.
        /// </summary>
        internal ImageHolder[] attc(string a, string c, string e, bool i, out LayoutDocument p) {
            p = null;
            string logPath = logFileName;
            string url = null;
            string htmlString = a;
            string baseUrl = c;
            string secondaryBaseUrl = e;
            string elementSelector = StringUtil.ypx(visibleElementId, visibleElementSelector);
            int outputFormat = 10;
            ConnectionSettings proxy = new ConnectionSettings(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString());
            bool denyLocalFileAccess = GlobalProperties.ForceDenyLocalFileAccess || settings.ShowFooter;
            PackageLoader loader = new PackageLoader(new ConversionOptions(url, htmlString, baseUrl, secondaryBaseUrl, elementSelector, (uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000, logPath, (ImageFormat2)outputFormat, WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled, settings.akaw, settings.akax, settings.akay, new NameValuePair(settings.akar, settings.akas), proxy, HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath, settings.akak, settings.akap, settings.PageWidth, mediaType, startupMode.ToString().ToLower(), startupScript, settings.akan, settings.akal, HttpPostParameters, settings.akam, denyLocalFileAccess, (int)settings.akav, 0, 0, 0, 0, 0, 0, 0, 0), loggerFactory);
            loader.AttachToProcess();
            if (loader.HasFailed()) { throw new System.Exception(loader.GetLastError()); }
            if (loader.GetFileStreams().Count == 0) { throw new System.Exception(MessageCatalog.Decode(-75753881)); }
            ImageHolder[] results = new ImageHolder[loader.GetFileStreams().Count];
            loader.GetFileStreams().CopyTo(results);
            if (i) { p = loader.GetLayout(); }
            return results;
        }

        /// <summary>
        /// URL variant with output format 0 that applies the page limit first and also returns
        /// record entries, layout and document name. The record array stays null when the loader
        /// reports none.
        /// </summary>
        internal ImageHolder[] attc(string a, out MemoryFileHandle[] c, out LayoutDocument e, out string i) {
            // Must run before the options are built, because it rewrites settings.PageWidth, which
            // is read below.
            ApplyPageLimit();
            c = null;
            e = null;
            string logPath = logFileName;
            string url = a;
            string htmlString = null;
            string baseUrl = null;
            string secondaryBaseUrl = null;
            string elementSelector = StringUtil.ypx(visibleElementId, visibleElementSelector);
            int outputFormat = 0;
            ConnectionSettings proxy = new ConnectionSettings(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString());
            bool denyLocalFileAccess = GlobalProperties.ForceDenyLocalFileAccess || settings.ShowFooter;
            PackageLoader loader = new PackageLoader(new ConversionOptions(url, htmlString, baseUrl, secondaryBaseUrl, elementSelector, (uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000, logPath, (ImageFormat2)outputFormat, WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled, settings.akaw, settings.akax, settings.akay, new NameValuePair(settings.akar, settings.akas), proxy, HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath, settings.akak, settings.akap, settings.PageWidth, mediaType, startupMode.ToString().ToLower(), startupScript, settings.akan, settings.akal, HttpPostParameters, settings.akam, denyLocalFileAccess, (int)settings.akav, 0, 0, 0, 0, 0, 0, 0, 0), loggerFactory);
            loader.AttachToProcess();
            if (loader.HasFailed()) { throw new System.Exception(loader.GetLastError()); }
            if (loader.GetFileStreams().Count == 0) { throw new System.Exception(MessageCatalog.Decode(-75753881)); }
            ImageHolder[] results;
            // With a page limit set, only the first ImageHolder is copied, whatever the loader
            // produced. The count check repeats the guarantee from the throw above.
            if (attd() > 0 && loader.GetFileStreams().Count > 0) {
                results = new ImageHolder[1];
                loader.GetFileStreams().CopyTo(0, results, 0, 1);
            } else {
                results = new ImageHolder[loader.GetFileStreams().Count];
                loader.GetFileStreams().CopyTo(results);
            }
            // Copied into a new array so the caller does not receive the loader's own list.
            if (loader.GetRecordEntries().Count > 0) {
                c = new MemoryFileHandle[loader.GetRecordEntries().Count];
                loader.GetRecordEntries().CopyTo(c);
            }
            // Layout and document name are always fetched here, unlike the boolean-gated
            // overloads.
            e = loader.GetLayout();
            i = loader.GetDocumentName();
            return results;
        }

        /// <summary>
        /// HTML-string twin of the URL overload above, with the same page-limit trimming and record
        /// copy.
        /// </summary>
        internal ImageHolder[] attc(string a, string c, string e, out MemoryFileHandle[] i, out LayoutDocument p, out string s) {
            ApplyPageLimit();
            i = null;
            p = null;
            string logPath = logFileName;
            string url = null;
            string htmlString = a;
            string baseUrl = c;
            string secondaryBaseUrl = e;
            string elementSelector = StringUtil.ypx(visibleElementId, visibleElementSelector);
            int outputFormat = 0;
            ConnectionSettings proxy = new ConnectionSettings(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString());
            bool denyLocalFileAccess = GlobalProperties.ForceDenyLocalFileAccess || settings.ShowFooter;
            PackageLoader loader = new PackageLoader(new ConversionOptions(url, htmlString, baseUrl, secondaryBaseUrl, elementSelector, (uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000, logPath, (ImageFormat2)outputFormat, WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled, settings.akaw, settings.akax, settings.akay, new NameValuePair(settings.akar, settings.akas), proxy, HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath, settings.akak, settings.akap, settings.PageWidth, mediaType, startupMode.ToString().ToLower(), startupScript, settings.akan, settings.akal, HttpPostParameters, settings.akam, denyLocalFileAccess, (int)settings.akav, 0, 0, 0, 0, 0, 0, 0, 0), loggerFactory);
            loader.AttachToProcess();
            if (loader.HasFailed()) { throw new System.Exception(loader.GetLastError()); }
            // Uses a different catalog message from the URL overloads for an empty result.
            if (loader.GetFileStreams().Count == 0) { throw new System.Exception(MessageCatalog.Decode(-75753977)); }
            ImageHolder[] results;
            if (attd() > 0 && loader.GetFileStreams().Count > 0) {
                results = new ImageHolder[1];
                loader.GetFileStreams().CopyTo(0, results, 0, 1);
            } else {
                results = new ImageHolder[loader.GetFileStreams().Count];
                loader.GetFileStreams().CopyTo(results);
            }
            if (loader.GetRecordEntries().Count > 0) {
                i = new MemoryFileHandle[loader.GetRecordEntries().Count];
                loader.GetRecordEntries().CopyTo(i);
            }
            p = loader.GetLayout();
            s = loader.GetDocumentName();
            return results;
        }

        /// <summary>
        /// URL variant with output format 2. After ApplyPageLimit it is the only URL path that
        /// sends atrt through atsa to the loader, and it returns every ImageHolder without trimming
        /// to the page limit.
        /// </summary>
        internal ImageHolder[] attc(string a, out LayoutDocument c, out string e) {
            ApplyPageLimit();
            c = null;
            string logPath = logFileName;
            string url = a;
            string htmlString = null;
            string baseUrl = null;
            string secondaryBaseUrl = null;
            string elementSelector = StringUtil.ypx(visibleElementId, visibleElementSelector);
            int outputFormat = 2;
            ConnectionSettings proxy = new ConnectionSettings(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString());
            bool denyLocalFileAccess = GlobalProperties.ForceDenyLocalFileAccess || settings.ShowFooter;
            // The last eight arguments are atrt, atru, atrv, atrw, atrx, atry, atrz and atsa, in
            // place of the zeros the other overloads pass.
            PackageLoader loader = new PackageLoader(new ConversionOptions(url, htmlString, baseUrl, secondaryBaseUrl, elementSelector, (uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000, logPath, (ImageFormat2)outputFormat, WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled, settings.akaw, settings.akax, settings.akay, new NameValuePair(settings.akar, settings.akas), proxy, HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath, settings.akak, settings.akap, settings.PageWidth, mediaType, startupMode.ToString().ToLower(), startupScript, settings.akan, settings.akal, HttpPostParameters, settings.akam, denyLocalFileAccess, (int)settings.akav, atrt, atru, atrv, atrw, atrx, atry, atrz, atsa), loggerFactory);
            loader.AttachToProcess();
            if (loader.HasFailed()) { throw new System.Exception(loader.GetLastError()); }
            if (loader.GetFileStreams().Count == 0) { throw new System.Exception(MessageCatalog.Decode(-75753881)); }
            ImageHolder[] results = new ImageHolder[loader.GetFileStreams().Count];
            loader.GetFileStreams().CopyTo(results);
            c = loader.GetLayout();
            e = loader.GetDocumentName();
            return results;
        }

        /// <summary>
        /// HTML-string twin of the format-2 URL overload: c and e are the primary and secondary
        /// base URLs, and the result is not trimmed.
        /// </summary>
        internal ImageHolder[] attc(string a, string c, string e, out LayoutDocument i, out string p) {
            ApplyPageLimit();
            i = null;
            string logPath = logFileName;
            string url = null;
            string htmlString = a;
            string baseUrl = c;
            string secondaryBaseUrl = e;
            string elementSelector = StringUtil.ypx(visibleElementId, visibleElementSelector);
            int outputFormat = 2;
            ConnectionSettings proxy = new ConnectionSettings(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString());
            bool denyLocalFileAccess = GlobalProperties.ForceDenyLocalFileAccess || settings.ShowFooter;
            PackageLoader loader = new PackageLoader(new ConversionOptions(url, htmlString, baseUrl, secondaryBaseUrl, elementSelector, (uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000, logPath, (ImageFormat2)outputFormat, WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled, settings.akaw, settings.akax, settings.akay, new NameValuePair(settings.akar, settings.akas), proxy, HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath, settings.akak, settings.akap, settings.PageWidth, mediaType, startupMode.ToString().ToLower(), startupScript, settings.akan, settings.akal, HttpPostParameters, settings.akam, denyLocalFileAccess, (int)settings.akav, atrt, atru, atrv, atrw, atrx, atry, atrz, atsa), loggerFactory);
            loader.AttachToProcess();
            if (loader.HasFailed()) { throw new System.Exception(loader.GetLastError()); }
            if (loader.GetFileStreams().Count == 0) { throw new System.Exception(MessageCatalog.Decode(-75753977)); }
            ImageHolder[] results = new ImageHolder[loader.GetFileStreams().Count];
            loader.GetFileStreams().CopyTo(results);
            i = loader.GetLayout();
            p = loader.GetDocumentName();
            return results;
        }

        /// <summary>
        /// Builds a fresh WebPageRenderer for every call and renders the URL. The two trace lines
        /// bracket the render, so a missing second trace marks a render that threw.
        /// </summary>
        internal System.Drawing.Image attc(string a) {
            Microsoft.Extensions.Logging.LoggerExtensions.LogTrace(logger, MessageCatalog.Decode(-75753921), System.Array.Empty<object>());
            System.Drawing.Image image = CreateBlinkRenderer().RenderToImage(a);
            Microsoft.Extensions.Logging.LoggerExtensions.LogTrace(logger, MessageCatalog.Decode(-75753513));
            return image;
        }

        /// <summary>
        /// Same as attc(string) but renders HTML with the given base URL through RenderFileImage.
        /// </summary>
        internal System.Drawing.Image attd(string a, string c) {
            Microsoft.Extensions.Logging.LoggerExtensions.LogTrace(logger, MessageCatalog.Decode(-75753921), System.Array.Empty<object>());
            System.Drawing.Image image = CreateBlinkRenderer().RenderFileImage(a, c);
            Microsoft.Extensions.Logging.LoggerExtensions.LogTrace(logger, MessageCatalog.Decode(-75753513));
            return image;
        }

        /// <summary>
        /// Starts from the shared engine options, then overrides Host and Username with the Blink
        /// paths and Password with the external endpoint, and adds the launch settings and login
        /// fields. The options are written to the renderer before it is returned.
        /// </summary>
        private WebPageRenderer CreateBlinkRenderer() {
            ClientOptions engineArgs = CreateEngineOptions();
            engineArgs.Host = BlinkEnginePath;
            engineArgs.Username = BlinkEngineTemporaryFilesPath;
            engineArgs.Password = ExternalBrowserEndpoint;
            engineArgs.TimeoutMs = BlinkEngineLaunchTimeout;
            engineArgs.MaxRetries = BlinkEngineLaunchMaxTries;
            engineArgs.RetryDelayMs = BlinkMaxThreadPoolWorkers;
            if (this.LoginOptions != null) {
                engineArgs.Prefix = this.LoginOptions.LoginPage;
                engineArgs.Suffix = this.LoginOptions.UsernameFieldSelector;
                engineArgs.Separator = this.LoginOptions.PasswordFieldSelector;
                engineArgs.Culture = this.LoginOptions.SubmitButtonSelector;
                engineArgs.TimeZone = this.LoginOptions.Username;
                engineArgs.Encoding = this.LoginOptions.Password;
                engineArgs.Retries = this.LoginOptions.DelayBefore;
                engineArgs.Offset = this.LoginOptions.DelayAfter;
            }
            // Created with a fresh renderer and the current loggerFactory, so a factory swapped in
            // by attc(ILoggerFactory) applies to later renders.
            WebPageRenderer engine = new WebPageRenderer(loggerFactory, false);
            ApiRequestHelper.WriteRequest(engineArgs, engine);
            return engine;
        }

        /// <summary>
        /// Builds the option set shared by both browser renderers from the current property values.
        /// Each factory then overrides or adds its own fields, so fields set here can be replaced
        /// afterwards.
        /// </summary>
        private ClientOptions CreateEngineOptions() {
            ClientOptions webEngineArgs = new ClientOptions();
            // Same rule as the PackageLoader path: the global switch can only add the restriction.
            webEngineArgs.Trim = GlobalProperties.ForceDenyLocalFileAccess || DenyLocalFileAccess;
            webEngineArgs.Width = MinPageLoadTime;
            webEngineArgs.Height = MaxPageLoadTime;
            webEngineArgs.ImageSize = new System.Drawing.Size(WebPageWidth, WebPageHeight);
            webEngineArgs.AllowZoom = false;
            // A null WindowStatus becomes an empty string, so Comment is never null.
            webEngineArgs.Comment = WindowStatus ?? string.Empty;
            webEngineArgs.Validate = JavaScriptEnabled;
            webEngineArgs.EnableDebug = EnableOfflineMode;
            webEngineArgs.Compress = WebGlEnabled;
            // Passes atrt and atru as given, without the fallback to 595 and 842 that SetPageCount
            // applies to zero or negative values.
            webEngineArgs.ScaleFactor = new System.Drawing.SizeF(atrt, atru);
            webEngineArgs.Normalize = LazyImagesLoadingEnabled;
            webEngineArgs.BatchSize = LazyImagesLoadingDelay;
            webEngineArgs.Tags = ClickElementsSelectors;
            webEngineArgs.QueueLimit = ClickElementsDelayBefore;
            webEngineArgs.MaxItems = ClickElementsDelayAfter;
            webEngineArgs.Title = StartupScript;
            webEngineArgs.Subtitle = PostLoadingScript;
            webEngineArgs.PoolSize = PostLoadingScriptDelayAfter;
            webEngineArgs.Footer = CustomCSS;
            // True only for the Manual startup mode. Every other mode maps to false.
            webEngineArgs.Pretty = StartupMode == HtmlToPdfStartupMode.Manual;
            webEngineArgs.KeepAlive = DrawBackground;
            webEngineArgs.Locale = ProxyOptions.HostName;
            webEngineArgs.Level = ProxyOptions.PortNumber;
            webEngineArgs.Scheme = ProxyOptions.Username;
            webEngineArgs.Realm = ProxyOptions.Password;
            webEngineArgs.Headers = HttpCookies;
            webEngineArgs.Cookies = HttpHeaders;
            webEngineArgs.Referrer = AuthenticationUsername;
            webEngineArgs.UserAgent = AuthenticationPassword;
            webEngineArgs.UseProxy = atte();
            // Only the selector is sent here. The id matters only through the StringUtil.ypx
            // derivation in the VisibleWebElementId setter.
            webEngineArgs.Header = visibleElementSelector;
            return webEngineArgs;
        }

        /// <summary>
        /// Chromium URL path: a new HtmlRenderer per call, with trace lines around LoadImage like
        /// the Blink path.
        /// </summary>
        internal System.Drawing.Image attd(string a) {
            Microsoft.Extensions.Logging.LoggerExtensions.LogTrace(logger, MessageCatalog.Decode(-75753591), System.Array.Empty<object>());
            System.Drawing.Image image = CreateCefRenderer().LoadImage(a);
            Microsoft.Extensions.Logging.LoggerExtensions.LogTrace(logger, MessageCatalog.Decode(-75753565));
            return image;
        }

        /// <summary>
        /// Chromium HTML path: renders the string with base URL c through LoadImageFromHtml.
        /// </summary>
        internal System.Drawing.Image atte(string a, string c) {
            Microsoft.Extensions.Logging.LoggerExtensions.LogTrace(logger, MessageCatalog.Decode(-75753591), System.Array.Empty<object>());
            System.Drawing.Image image = CreateCefRenderer().LoadImageFromHtml(a, c);
            Microsoft.Extensions.Logging.LoggerExtensions.LogTrace(logger, MessageCatalog.Decode(-75753565));
            return image;
        }

        /// <summary>
        /// Adds settings.akal, MaxConversionTime, the Cef engine paths and the log file name to the
        /// shared options. Login fields are copied only when LoginOptions is non-null.
        /// </summary>
        private HtmlRenderer CreateCefRenderer() {
            ClientOptions engineArgs = CreateEngineOptions();
            // Only this path forwards settings.akal and MaxConversionTime.
            engineArgs.Secure = settings.akal;
            engineArgs.Limit = MaxConversionTime;
            engineArgs.Host = CefEnginePath;
            engineArgs.Username = CefEngineTemporaryFilesPath;
            if (this.LoginOptions != null) {
                engineArgs.Prefix = this.LoginOptions.LoginPage;
                engineArgs.Suffix = this.LoginOptions.UsernameFieldSelector;
                engineArgs.Separator = this.LoginOptions.PasswordFieldSelector;
                engineArgs.Culture = this.LoginOptions.SubmitButtonSelector;
                engineArgs.TimeZone = this.LoginOptions.Username;
                engineArgs.Encoding = this.LoginOptions.Password;
                engineArgs.Retries = this.LoginOptions.DelayBefore;
                engineArgs.Offset = this.LoginOptions.DelayAfter;
            }
            // The log file name goes to the engine as Mode, separate from the PrefixLoggerProvider
            // added through LogFileName.
            engineArgs.Mode = LogFileName;
            HtmlRenderer engine = new HtmlRenderer();
            // Serialising must happen before the Author adjustment below, since that step reads
            // the value the settings put on the renderer.
            RequestBuilder.SerializeSettings(engineArgs, engine);
            // Reads the renderer's Author value, passes it through ArgumentHelper.mhs, and writes
            // the result back.
            engine.Author(ArgumentHelper.mhs(engine.Author()));
            return engine;
        }

        /// <summary>
        /// Writes text c twice in red at 14 points: once at the top-left corner and once flush with
        /// the bottom edge. It draws on the image itself, not on a copy.
        /// </summary>
        private void DrawWatermark(System.Drawing.Image a, string c) {
            System.Drawing.Brush drawBrush;
            System.Drawing.Font drawFont;
            System.Drawing.SizeF drawSize;
            // Graphics.FromImage throws for a null image and for images with an indexed pixel
            // format.
            System.Drawing.Graphics gfx = System.Drawing.Graphics.FromImage(a);
            drawBrush = new System.Drawing.SolidBrush(System.Drawing.Color.Red);
            drawFont = new System.Drawing.Font(MessageCatalog.Decode(-75753657), 14f);
            gfx.DrawString(c, drawFont, drawBrush, new System.Drawing.PointF(0f, 0f));
            // The text is measured only to place the second copy. Its height is subtracted so the
            // text ends at the bottom edge; with a measured height of 22 on a 768-pixel image, it
            // starts at 746.
            drawSize = gfx.MeasureString(c, drawFont);
            gfx.DrawString(c, drawFont, drawBrush, new System.Drawing.PointF(0f, a.Height - drawSize.Height));
            // The brush, font and graphics are disposed only when no call above throws; an
            // exception leaves them to the finalizer.
            drawBrush.Dispose();
            drawFont.Dispose();
            gfx.Dispose();
        }
    }
}
