/*
 * Holds one HTML source, either markup or an address chosen by whichever private constructor built
 * the element, along with page, engine, network and timing settings. RenderImages copies every
 * setting onto a new HtmlToImage converter and asks the selected engine for images. WebKit and
 * Chromium return a single image. Any other engine returns image holders plus layout data. Render
 * checks the source, takes a shared conversion slot and renders. It then scales the combined image
 * size to the element area according to the fit modes and draws the image sequence onto the canvas
 * document. Only after drawing succeeds does it store the clip rectangles, the page title,
 * keywords and description, and the positions of mapped elements for callers to read.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using SelectPdf;

/// <summary>
/// Represents a HTML element that contains HTML code or an Url.
/// </summary>
internal sealed class HtmlToPdfElement : PdfElement
{
    /// <summary>
    /// Top-left point on the canvas where Render starts drawing. elementX is also subtracted from
    /// the canvas width when no element width is given.
    /// </summary>
    private float elementX;
    private float elementY;
    /// <summary>
    /// -1 marks the size as unset. In Render, a width &lt;= 0 means the rest of the canvas width
    /// from elementX, and a height &lt;= 0 means no height limit.
    /// </summary>
    private float elementWidth = -1f;
    private float elementHeight = -1f;
    private int webPageWidth = 1024;
    /// <summary>
    /// Passed unchanged to WebKit. A negative value is raised to 0 before Chromium or Blink
    /// rendering.
    /// </summary>
    private int webPageHeight;
    private bool webPageFixedSize;
    /// <summary>
    /// htmlContent and url are the source that is actually rendered. isHtmlContent selects one of
    /// them, and both RenderImages and Render throw if the selected one is null.
    /// </summary>
    private string htmlContent;
    private string url;
    private string username;
    private bool isHtmlContent = true;
    private bool enableScripts = true;
    private bool enableImages = true;
    private bool showHeaderFooter = true;
    private bool embedFonts = true;
    private bool convertForms = true;
    private HtmlToPdfAuthenticationOptions authenticationOptions;
    /// <summary>
    /// Render only compares the fit modes with zero and with AutoFit when it chooses how to scale
    /// the drawn size.
    /// </summary>
    private HtmlToPdfPageFitMode pageFitMode = HtmlToPdfPageFitMode.ShrinkOnly;
    private HtmlToPdfPageFitMode fallbackPageFitMode;
    private int minPageLoadTime;
    private int maxPageLoadTime = 60;
    private SecureProtocol secureProtocol;
    /// <summary>
    /// Created once and exposed read-only. Their CssSelectors are handed to the converter on every
    /// render, and the mapping options' Result receives the mapped elements after Render.
    /// </summary>
    private PdfBookmarkOptions bookmarkOptions = new PdfBookmarkOptions();
    private WebElementsMappingOptions elementsMappingOptions = new WebElementsMappingOptions();
    private bool enableNetworkLogging = true;
    private bool enableDynamicContent = true;
    private bool enableLinkTargets = true;
    private bool enableFormFields = true;
    private bool resizeWindowToContent = true;
    /// <summary>
    /// Allocated in both constructors, so the read-only properties never return null. RenderImages
    /// adds their entries to the converter's own collections.
    /// </summary>
    private NameValueCollection cookies;
    private NameValueCollection queryParameters;
    private NameValueCollection httpHeaders;
    private HtmlToPdfProxyOptions proxyOptions;
    /// <summary>
    /// A second source pair, handed together to converter.attc before the engine call. It is kept
    /// apart from htmlContent and url, which are what the engine calls receive.
    /// </summary>
    private string htmlString;
    private string htmlUrl;
    private HtmlToPdfStartupMode startupMode;
    private string startupScript = String.Empty;

    /// <summary>
    /// Creates a new HTML element from Url.
    /// </summary>
    private HtmlToPdfElement(float x, float y, float width, float height, string url, string username, int webPageWidth, int webPageHeight)
    {
        // Each constructor creates its own option objects and collections, so two elements never
        // share them.
        authenticationOptions = new HtmlToPdfAuthenticationOptions();
        this.webPageWidth = webPageWidth;
        this.webPageHeight = webPageHeight;

        elementX = x;
        elementY = y;
        elementWidth = width;
        elementHeight = height;

        this.url = url;
        this.username = username;
        // Switches the source from the default markup mode to the address. Rendering throws later
        // if url is null.
        isHtmlContent = false;
        cookies = new NameValueCollection();
        queryParameters = new NameValueCollection();
        httpHeaders = new NameValueCollection();
        proxyOptions = new HtmlToPdfProxyOptions();
    }

    /// <summary>
    /// Creates a new HTML element from string.
    /// </summary>
    private HtmlToPdfElement(float x, float y, float width, float height, string htmlString, int webPageWidth, int webPageHeight)
    {
        authenticationOptions = new HtmlToPdfAuthenticationOptions();
        this.webPageWidth = webPageWidth;
        this.webPageHeight = webPageHeight;

        elementX = x;
        elementY = y;
        elementWidth = width;
        elementHeight = height;

        htmlContent = htmlString;
        // Set explicitly, so this element always renders htmlContent and throws at render time if
        // it is null.
        isHtmlContent = true;
        cookies = new NameValueCollection();
        queryParameters = new NameValueCollection();
        httpHeaders = new NameValueCollection();
        proxyOptions = new HtmlToPdfProxyOptions();
    }

    #region Public interface

    /// <summary>
    /// Width of the web page for rendering. Default value is 1024.
    /// </summary>
    public int WebPageWidth
    {
        get { return webPageWidth; }
        set { webPageWidth = value; }
    }

    /// <summary>
    /// Height of the web page for rendering. Default value is 0.
    /// </summary>
    public int WebPageHeight
    {
        get { return webPageHeight; }
        set { webPageHeight = value; }
    }

    public bool WebPageFixedSize
    {
        get { return webPageFixedSize; }
        set { webPageFixedSize = value; }
    }

    public string HtmlString
    {
        get { return htmlString; }
        set
        {
            htmlString = value;
            // Setting markup also replaces htmlUrl with the result of StringUtil.ypx, so any URL
            // set earlier is lost.
            htmlUrl = StringUtil.ypx(value);
        }
    }

    public string HtmlUrl
    {
        get { return htmlUrl; }
        set
        {
            // Setting an address discards any markup, so only htmlUrl goes to the converter.
            htmlUrl = value;
            htmlString = null;
        }
    }

    public HtmlToPdfStartupMode StartupMode
    {
        get { return startupMode; }
        set { startupMode = value; }
    }

    public string StartupScript
    {
        get { return startupScript; }
        set { startupScript = value; }
    }

    public HtmlToPdfPageFitMode PageFitMode
    {
        get { return pageFitMode; }
        set { pageFitMode = value; }
    }

    public HtmlToPdfPageFitMode FallbackPageFitMode
    {
        get { return fallbackPageFitMode; }
        set { fallbackPageFitMode = value; }
    }

    public bool ShowHeaderFooter
    {
        get { return showHeaderFooter; }
        set { showHeaderFooter = value; }
    }

    public bool EmbedFonts
    {
        get { return embedFonts; }
        set { embedFonts = value; }
    }

    public bool EnableScripts
    {
        get { return enableScripts; }
        set { enableScripts = value; }
    }

    public bool EnableImages
    {
        get { return enableImages; }
        set { enableImages = value; }
    }

    /// <summary>
    /// Read by Render. There, rotation, translation or scaling overrides it with false.
    /// </summary>
    private bool ConvertForms
    {
        get { return convertForms; }
        set { convertForms = value; }
    }

    public int MinPageLoadTime
    {
        get { return minPageLoadTime; }
        set { minPageLoadTime = value; }
    }

    public int MaxPageLoadTime
    {
        get { return maxPageLoadTime; }
        set { maxPageLoadTime = value; }
    }

    /// <summary>
    /// Specify the secure protocol(s) to use when making web requests for content.
    /// </summary>
    public SecureProtocol SecureProtocol
    {
        get { return secureProtocol; }
        set { secureProtocol = value; }
    }

    public NameValueCollection Cookies
    {
        get { return cookies; }
    }

    public NameValueCollection QueryParameters
    {
        get { return queryParameters; }
    }

    public NameValueCollection HttpHeaders
    {
        get { return httpHeaders; }
    }

    /// <summary>
    /// Proxy options.
    /// </summary>
    public HtmlToPdfProxyOptions ProxyOptions
    {
        get { return proxyOptions; }
    }

    public HtmlToPdfAuthenticationOptions AuthenticationOptions
    {
        get { return authenticationOptions; }
    }

    public bool EnableNetworkLogging
    {
        get { return enableNetworkLogging; }
        set { enableNetworkLogging = value; }
    }

    public bool EnableDynamicContent
    {
        get { return enableDynamicContent; }
        set { enableDynamicContent = value; }
    }

    public bool EnableLinkTargets
    {
        get { return enableLinkTargets; }
        set { enableLinkTargets = value; }
    }

    public bool EnableFormFields
    {
        get { return enableFormFields; }
        set { enableFormFields = value; }
    }

    public PdfBookmarkOptions BookmarkOptions
    {
        get { return bookmarkOptions; }
    }

    internal WebElementsMappingOptions ElementsMappingOptions
    {
        get { return elementsMappingOptions; }
    }

    #endregion

    /// <summary>
    /// Stays null until Render finishes without throwing. It then holds the clip rectangles
    /// reported by DrawImageSequence.
    /// </summary>
    private RectangleF[] elementRectangles = null;

    public RectangleF[] ElementRectangles
    {
        get { return elementRectangles; }
    }

    /// <summary>
    /// Filled only when the engine returns layout data, which happens only outside the WebKit and
    /// Chromium branches of RenderImages. It is never reset, so a later render without layout data
    /// keeps the old value.
    /// </summary>
    private WebPageInformation pageInformation = null;

    /// <summary>
    /// Gets information about the web page extracted after rendering the web page to PDF. 
    /// </summary>
    /// <remarks>
    /// Available information includes the web page title, keywords and description.
    /// </remarks>
    public WebPageInformation PageInformation
    {
        get { return pageInformation; }
    }

    internal bool ResizeWindowToContent
    {
        get { return resizeWindowToContent; }
        set { resizeWindowToContent = value; }
    }

    /// <summary>
    /// Private and false by default. Render passes it to the render settings.
    /// </summary>
    private bool accurateClipbox = false;

    private bool AccurateClipbox
    {
        get { return accurateClipbox; }
        set { accurateClipbox = value; }
    }

    /// <summary>
    /// RenderImages branches on this value: WebKit and Chromium each return one image, and every
    /// other value goes through the image-holder path.
    /// </summary>
    private RenderingEngine renderingEngine = RenderingEngine.WebKit;
    /// <summary>
    /// Use this property to set the rendering engine.
    /// </summary>
    public RenderingEngine RenderingEngine
    {
        get { return renderingEngine; }
        set { renderingEngine = value; }
    }

    private string cefEnginePath;
    /// <summary>
    /// Use this property to set the path to the engine file for Chromium rendering engine.
    /// </summary>
    public string CefEnginePath
    {
        get { return cefEnginePath; }
        set { cefEnginePath = value; }
    }

    private string cefEngineTemporaryFilesPath;
    /// <summary>
    /// Use this property to set the folder for temporary files for Chromium rendering engine.
    /// </summary>
    public string CefEngineTemporaryFilesPath
    {
        get { return cefEngineTemporaryFilesPath; }
        set { cefEngineTemporaryFilesPath = value; }
    }

    private string blinkEnginePath;
    /// <summary>
    /// Use this property to set the path to the engine file for Blink rendering engine.
    /// </summary>
    public string BlinkEnginePath
    {
        get { return blinkEnginePath; }
        set { blinkEnginePath = value; }
    }

    private string blinkEngineTemporaryFilesPath;
    /// <summary>
    /// Use this property to set the folder for temporary files for Blink rendering engine.
    /// </summary>
    public string BlinkEngineTemporaryFilesPath
    {
        get { return blinkEngineTemporaryFilesPath; }
        set { blinkEngineTemporaryFilesPath = value; }
    }

    private string externalBrowserEndpoint;
    /// <summary>
    /// Use this property to set a remote browser endpoint to use instead of initializing a browser on the local machine.
    /// </summary>
    public string ExternalBrowserEndpoint
    {
        get { return externalBrowserEndpoint; }
        set { externalBrowserEndpoint = value; }
    }

    private int blinkEngineLaunchTimeout = 5000;
    /// <summary>
    /// Use this property to set the launch timeout in milliseconds of the rendering engine. Default value is 5000.
    /// </summary>
    public int BlinkEngineLaunchTimeout
    {
        get { return blinkEngineLaunchTimeout; }
        set { blinkEngineLaunchTimeout = value; }
    }

    private int blinkEngineLaunchMaxTries = 5;
    /// <summary>
    /// Use this property to set the number of launch tries. Default value is 5.
    /// </summary>
    public int BlinkEngineLaunchMaxTries
    {
        get { return blinkEngineLaunchMaxTries; }
        set { blinkEngineLaunchMaxTries = value; }
    }

    private int blinkMaxThreadPoolWorkers = 1000;
    /// <summary>
    /// Use this property to set the maximum number of threads in CLR thread pool. Default value is 1000.
    /// </summary>
    public int BlinkMaxThreadPoolWorkers
    {
        get { return blinkMaxThreadPoolWorkers; }
        set { blinkMaxThreadPoolWorkers = value; }
    }

    private bool webGlEnabled;
    /// <summary>
    /// Use this property to enable or disable the loading of webGL enabled content. Default value is false.
    /// </summary>
    public bool WebGlEnabled
    {
        get { return webGlEnabled; }
        set { webGlEnabled = value; }
    }

    private string windowStatus = String.Empty;

    public string WindowStatus
    {
        get { return windowStatus; }
        set { windowStatus = value; }
    }

    private bool enableOfflineMode;

    public bool EnableOfflineMode
    {
        get { return enableOfflineMode; }
        set { enableOfflineMode = value; }
    }

    private bool lazyImagesLoadingEnabled = true;
    /// <summary>
    /// Use this property to enable or disable the loading of lazy images. Default value is true.
    /// </summary>
    public bool LazyImagesLoadingEnabled
    {
        get { return lazyImagesLoadingEnabled; }
        set { lazyImagesLoadingEnabled = value; }
    }

    private int lazyImagesLoadingDelay = 50;
    /// <summary>
    /// Use this property to set the lazy images loading delay. Default value is 50.
    /// </summary>
    public int LazyImagesLoadingDelay
    {
        get { return lazyImagesLoadingDelay; }
        set { lazyImagesLoadingDelay = value; }
    }

    private int maxConversionTime = 60;
    /// <summary>
    /// Use this property to set the maximum time the conversion might take. Default value is 60.
    /// </summary>
    public int MaxConversionTime
    {
        get { return maxConversionTime; }
        set { maxConversionTime = value; }
    }

    private string[] clickElementsSelectors = new string[] { };
    /// <summary>
    /// Use this property to specify the list of element css selectors that needs to be clicked after the page loads. 
    /// </summary>
    public string[] ClickElementsSelectors
    {
        get { return clickElementsSelectors; }
        set { clickElementsSelectors = value; }
    }

    private int clickElementsDelayBefore = 20;
    /// <summary>
    /// Use this property to set the delay before clicking the elements from ClickElementsSelectors property list. Default value is 20.
    /// </summary>
    public int ClickElementsDelayBefore
    {
        get { return clickElementsDelayBefore; }
        set { clickElementsDelayBefore = value; }
    }

    private int clickElementsDelayAfter = 200;
    /// <summary>
    /// Use this property to set the delay after clicking the elements from ClickElementsSelectors property list. Default value is 200.
    /// </summary>
    public int ClickElementsDelayAfter
    {
        get { return clickElementsDelayAfter; }
        set { clickElementsDelayAfter = value; }
    }

    private string postLoadingScript;

    public string PostLoadingScript
    {
        get { return postLoadingScript; }
        set { postLoadingScript = value; }
    }

    private int postLoadingScriptDelayAfter = 20;
    /// <summary>
    /// Use this property to set the delay after the posting of the PostLoadingScript property value. Default value is 20.
    /// </summary>
    public int PostLoadingScriptDelayAfter
    {
        get { return postLoadingScriptDelayAfter; }
        set { postLoadingScriptDelayAfter = value; }
    }

    private string customCss;

    public string CustomCss
    {
        get { return customCss; }
        set { customCss = value; }
    }

    private LoginOptions loginOptions = new LoginOptions();
    /// <summary>
    /// Use this property to simulate a login before starting the conversion.
    /// </summary>
    public LoginOptions LoginOptions
    {
        get { return loginOptions; }
        set { loginOptions = value; }
    }

    private bool drawBackground = true;
    /// <summary>
    /// A value indicating whether the renderer should draw the default background. Default value is true.
    /// </summary>
    public bool DrawBackground
    {
        get { return drawBackground; }
        set { drawBackground = value; }
    }

    private bool denyLocalFileAccess;

    public bool DenyLocalFileAccess
    {
        get { return denyLocalFileAccess; }
        set { denyLocalFileAccess = value; }
    }

    private string localFileNamespace;

    /// <summary>
    /// When non-empty, it is copied to the converter's LogFileName. Null or empty leaves that
    /// converter property untouched.
    /// </summary>
    internal string LocalFileNamespace
    {
        get { return localFileNamespace; }
        set { localFileNamespace = value; }
    }

    /// <summary>
    /// Converts the HTML element to image.
    /// </summary>
    /// <returns></returns>
    public Image RenderImage()
    {
        LayoutDocument pageInfo = null;
        System.Drawing.Image[] images = RenderImages(out pageInfo, true, false);

        // Only the first image is returned. If the holder path yields an empty array, this index
        // throws IndexOutOfRangeException.
        return images[0];
    }

    internal Image[] RenderImages(out LayoutDocument pageInfo, bool returnImage, bool returnMappingInfo)
    {
        // Set only in the image-holder branch. The WebKit and Chromium branches return directly.
        System.Drawing.Image[] resultImages = null;

        // A new converter is created per call, so settings never carry over between renders. The
        // page size is given to the constructor and again to the properties.
        HtmlToImage converter = new HtmlToImage(webPageWidth, WebPageHeight);
        converter.WebPageFixedSize = WebPageFixedSize;
        converter.WebPageWidth = webPageWidth;
        converter.WebPageHeight = webPageHeight;

        converter.StartupMode = startupMode;
        converter.StartupScript = startupScript;

        // Hands over the HtmlString and HtmlUrl pair. The source actually rendered is passed later
        // to the engine-specific call.
        converter.attc(htmlString, htmlUrl);

        converter.MinPageLoadTime = MinPageLoadTime;
        converter.MaxPageLoadTime = MaxPageLoadTime;
        converter.SecureProtocol = SecureProtocol;

        // The proxy settings are copied field by field onto the converter's own proxy object
        // rather than replacing that object.
        converter.ProxyOptions.HostName = ProxyOptions.HostName;
        converter.ProxyOptions.Username = ProxyOptions.Username;
        converter.ProxyOptions.Password = ProxyOptions.Password;
        converter.ProxyOptions.PortNumber = ProxyOptions.PortNumber;
        converter.ProxyOptions.Type = ProxyOptions.Type;

        // NameValueCollection.Add copies the entries, so later changes to this element's
        // collections do not reach this converter.
        converter.attf().akbe.Add(Cookies);
        converter.attf().akbd.Add(QueryParameters);
        converter.attf().akbf.Add(HttpHeaders);
        converter.attf().akai = enableScripts;
        converter.attf().akaj = EnableImages;
        converter.attf().akar = authenticationOptions.Username;
        converter.attf().akas = authenticationOptions.Password;
        // Controls whether the converter gathers element mapping data. Render passes true and
        // RenderImage passes false.
        converter.attf().akaz = returnMappingInfo;
        converter.attf().akaw.pbv = BookmarkOptions.CssSelectors;
        converter.attf().akax.jtt = ElementsMappingOptions.CssSelectors;

        converter.RenderingEngine = RenderingEngine;
        converter.CefEnginePath = CefEnginePath;
        converter.CefEngineTemporaryFilesPath = CefEngineTemporaryFilesPath;
        converter.BlinkEnginePath = BlinkEnginePath;
        converter.BlinkEngineTemporaryFilesPath = BlinkEngineTemporaryFilesPath;
        converter.BlinkEngineLaunchTimeout = BlinkEngineLaunchTimeout;
        converter.BlinkEngineLaunchMaxTries = BlinkEngineLaunchMaxTries;
        converter.BlinkMaxThreadPoolWorkers = BlinkMaxThreadPoolWorkers;
        converter.ExternalBrowserEndpoint = ExternalBrowserEndpoint;
        converter.WebGlEnabled = WebGlEnabled;
        converter.WindowStatus = WindowStatus;
        converter.EnableOfflineMode = EnableOfflineMode;
        converter.LazyImagesLoadingEnabled = LazyImagesLoadingEnabled;
        converter.LazyImagesLoadingDelay = LazyImagesLoadingDelay;
        converter.MaxConversionTime = MaxConversionTime;
        converter.ClickElementsSelectors = ClickElementsSelectors;
        converter.ClickElementsDelayBefore = ClickElementsDelayBefore;
        converter.ClickElementsDelayAfter = ClickElementsDelayAfter;
        converter.PostLoadingScript = PostLoadingScript;
        converter.PostLoadingScriptDelayAfter = PostLoadingScriptDelayAfter;
        converter.CustomCSS = CustomCss;
        converter.LoginOptions = LoginOptions;
        converter.DrawBackground = DrawBackground;
        converter.DenyLocalFileAccess = DenyLocalFileAccess;

        if (!String.IsNullOrEmpty(LocalFileNamespace))
        {
            converter.LogFileName = LocalFileNamespace;
        }

        // This validation runs after the converter is configured but before any engine call.
        if (isHtmlContent == true && htmlContent == null)
        {
            throw new HtmlToPdfException(StringResolver.Decode(-75753623));
        }
        if (isHtmlContent == false && url == null)
        {
            throw new HtmlToPdfException(StringResolver.Decode(-75753713));
        }

        pageInfo = null;

        // Only Chromium and Blink have a negative page height clamped to 0.
        if ((RenderingEngine == RenderingEngine.Chromium || RenderingEngine == RenderingEngine.Blink) && converter.WebPageHeight < 0)
        {
            converter.WebPageHeight = 0;
        }

        // In the WebKit and Chromium branches, pageInfo stays null, so PageInformation is not
        // filled for those engines.
        if (RenderingEngine == RenderingEngine.WebKit)
        {
            return new System.Drawing.Image[] { (isHtmlContent == true) ? converter.attc(htmlContent) : converter.attd(url, username) };
        }
        else if (RenderingEngine == RenderingEngine.Chromium)
        {
            return new System.Drawing.Image[] { (isHtmlContent == true) ? converter.attd(htmlContent) : converter.atte(url, username) };
        }
        else
        {
            ImageHolder[] holders = null;

            // The holder path fills pageInfo and returns one holder per image.
            if (isHtmlContent == true)
            {
                holders = converter.attc(htmlContent, true, out pageInfo);
            }
            else
            {
                holders = converter.attc(url, username, username, true, out pageInfo);
            }

            resultImages = new System.Drawing.Image[holders.Length];
            for (int i = 0; i < resultImages.Length; i++)
            {
                // Each holder's image goes into the result array in the same order.
                resultImages[i] = holders[i].GetImage();
            }
        }

        return resultImages;
    }

    /// <summary>
    /// Render the HTML element in the specified PDF canvas.
    /// </summary>
    /// <param name="canvas">Canvas to render the HTML element.</param>
    internal override PdfRenderingResult Render(PdfCanvas canvas)
    {
        // Repeated here so that a missing source fails before a conversion slot is taken and
        // before the render settings are changed.
        if (isHtmlContent == true && htmlContent == null)
        {
            throw new HtmlToPdfException(StringResolver.Decode(-75753623));
        }
        if (isHtmlContent == false && url == null)
        {
            throw new HtmlToPdfException(StringResolver.Decode(-75753713));
        }

        // Null when the canvas is not a PdfPage. In that case the header and footer display flags
        // below are left as they are.
        PdfPage page = canvas as PdfPage;

        IGraphicsContext document = canvas.auay;

        // This settings object is configured in place. It then receives pageInfo, is passed to
        // DrawImageSequence, and is finally read for mapping results.
        RenderContext2 converterSettings = aucv;
        aucw(document);

        converterSettings.__ne4411c95a47051642a5a1e72(true);
        converterSettings.__n16dad4ad5f8ef4f5b7636174(true);
        // ConvertForms applies here, but rotation, translation or scaling overrides it below.
        converterSettings.__n81da62e3594cc8345df11f48(ConvertForms);
        converterSettings.__n8d1df3847bd84dd5784ded8e(true);
        converterSettings.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
        converterSettings.__n96b50746db64451b04daf9ec(showHeaderFooter);
        converterSettings.__n70fc16313d7b77a741720175(EmbedFonts);
        converterSettings.__n173931e611f75f941ca1175d(AccurateClipbox);

        converterSettings.__n8d1df3847bd84dd5784ded8e(new RenderOptions4());

        converterSettings.__n7d1a76e8d21e7eb822a2bbf9().editable = EnableDynamicContent;
        converterSettings.__n7d1a76e8d21e7eb822a2bbf9().printable = EnableNetworkLogging;
        converterSettings.__n7d1a76e8d21e7eb822a2bbf9().scalable = EnableFormFields;
        converterSettings.__n7d1a76e8d21e7eb822a2bbf9().resizable = EnableLinkTargets;

        if (page != null)
        {
            converterSettings.__n7d1a76e8d21e7eb822a2bbf9().visible = page.DisplayHeader;
            converterSettings.__n7d1a76e8d21e7eb822a2bbf9().selectable = page.DisplayFooter;
        }

        // Any rotation, translation or scaling forces form conversion off, replacing the
        // ConvertForms value set above, and also sets a second flag.
        if (Rotated || Translated || Scaled)
        {
            converterSettings.__n81da62e3594cc8345df11f48(false);
            converterSettings.__nbd951a15415ff836f76be66d(true);
        }

        // image
        Image[] converterImage = null;

        LayoutDocument pageInfo = null;

        float targetWidth = 0;
        float imageHeight = 0, imageWidth = 0;

        float newWidth;

        int pageIndex = -1;
        RectangleF bounds = RectangleF.Empty;
        RectangleF[] clippings = null;

        // If getting or waiting on the shared slot throws, rendering still goes ahead without the
        // slot. The flag stops the finally block from releasing a slot that was never taken.
        bool slotNotAcquired = false;
        try
        {
            HtmlToPdf.AcquireConversionSlot().WaitOne();
        }
        catch
        {
            slotNotAcquired = true;
        }
        try
        {
            // Mapping info is requested here so the converter gathers the data read back at the
            // end of this method.
            converterImage = RenderImages(out pageInfo, false, true);

            // Title, keywords and description are refreshed only when the engine returned layout
            // data.
            if (pageInfo != null)
            {
                pageInformation = new WebPageInformation();
                pageInformation.Title = pageInfo.GetFirstText();
                pageInformation.Keywords = pageInfo.GetSecondText();
                pageInformation.Description = pageInfo.GetThirdText();
            }

            // pageInfo, which may be null, is handed to the settings before drawing.
            converterSettings.__n8d1df3847bd84dd5784ded8e(pageInfo);

            float maxWidth = elementWidth;
            float maxHeight = elementHeight;

            // A width <= 0 means fill the rest of the canvas. For example, with a 595-wide client
            // area and elementX 50, maxWidth is 545. Height has no such default.
            if (elementWidth <= 0)
            {
                maxWidth = canvas.ClientRectangle.Width - elementX;
            }

            if (converterImage != null && converterImage.Length > 0)
            {
                // The using block disposes the first image when drawing ends.
                using (System.Drawing.Image firstImage = converterImage[0])
                {
                    System.Drawing.PointF location = new System.Drawing.PointF(elementX, elementY);
                    System.Drawing.SizeF newSize = new System.Drawing.SizeF(0, 0);

                    // imageWidth comes from the first image only, while imageHeight sums the
                    // heights of all images.
                    imageWidth = firstImage.Width;
                    imageHeight = 0;

                    foreach (System.Drawing.Image image in converterImage)
                    {
                        imageHeight += image.Height;
                    }

                    // The pixel sizes pass through document.BlendBrushes with MeasureUnit.Pixel.
                    // The fit logic compares these returned values, not raw pixels, with maxWidth
                    // and maxHeight.
                    imageHeight = document.BlendBrushes(imageHeight, MeasureUnit.Pixel, document.GetBrush());
                    imageWidth = document.BlendBrushes(imageWidth, MeasureUnit.Pixel, document.GetBrush());

                    newWidth = document.BlendBrushes((float)firstImage.Width, MeasureUnit.Pixel, document.GetBrush());
                    document.BlendBrushes((float)firstImage.Height, MeasureUnit.Pixel, document.GetBrush());

                    // By default the content is drawn at its converted natural size, unless a fit
                    // branch below replaces it.
                    newSize = new System.Drawing.SizeF(imageWidth, imageHeight);

                    // With a height limit and both fit modes non-zero, the content is scaled so it
                    // fits within maxWidth by maxHeight.
                    if (maxHeight > 0 && PageFitMode != 0 && FallbackPageFitMode != 0)
                    {
                        // Content that already fits is enlarged only in AutoFit mode. Any other
                        // mode keeps its natural size.
                        if (imageWidth <= maxWidth && imageHeight <= maxHeight)
                        {
                            if (PageFitMode == HtmlToPdfPageFitMode.AutoFit)
                            {
                                // The +1 keeps the width just under the limit. Example: max 500 x
                                // 700, image 250 x 300: ratio1 = 2.333 and ratio2 = 500/251 =
                                // 1.992, so the content becomes about 498 x 597.6.
                                float ratio1 = maxHeight / imageHeight;
                                float ratio2 = maxWidth / (imageWidth + 1);

                                float ratio = Math.Min(ratio1, ratio2);

                                float newWidth1 = imageWidth * ratio;
                                float newHeight1 = imageHeight * ratio;

                                newSize = new System.Drawing.SizeF(newWidth1, newHeight1);
                            }
                        }
                        else if (imageWidth > maxWidth && imageHeight > maxHeight)
                        {
                            // Too wide and too tall: divide by the larger ratio, with +1 keeping
                            // the height strictly under the limit. Example: max 500 x 700, image
                            // 1000 x 1400: ratio1 = 1401/700 = 2.0014, so the content becomes
                            // about 499.6 x 699.5.
                            float ratio1 = (imageHeight + 1) / maxHeight;
                            float ratio2 = imageWidth / maxWidth;

                            float ratio = Math.Max(ratio1, ratio2);

                            float newWidth1 = imageWidth / ratio;
                            float newHeight1 = imageHeight / ratio;

                            newSize = new System.Drawing.SizeF(newWidth1, newHeight1);
                        }
                        else if (imageWidth > maxWidth)
                        {
                            // Only too wide: shrink to exactly maxWidth. Example: image 800 x 300
                            // with maxWidth 400 gives a ratio of 2, so the content becomes 400 x
                            // 150.
                            float ratio = imageWidth / maxWidth;

                            float newWidth1 = imageWidth / ratio;
                            float newHeight1 = imageHeight / ratio;

                            newSize = new System.Drawing.SizeF(newWidth1, newHeight1);
                        }
                        else
                        {
                            // Only too tall: shrink just under maxHeight. Example: image height
                            // 1399 with maxHeight 700 gives a ratio of 1400/700 = 2, so the height
                            // becomes 699.5.
                            float ratio = (imageHeight + 1) / maxHeight;

                            float newWidth1 = imageWidth / ratio;
                            float newHeight1 = imageHeight / ratio;

                            newSize = new System.Drawing.SizeF(newWidth1, newHeight1);
                        }
                    }
                    else if (maxHeight > 0 && FallbackPageFitMode != 0)
                    {
                        // With a height limit and only the fallback mode non-zero, content is
                        // shrunk only when it is too tall, using the same +1 rule. Content that
                        // fits, or is only too wide, keeps its size.
                        if (imageHeight > maxHeight)
                        {
                            float ratio = (imageHeight + 1) / maxHeight;

                            float newWidth1 = imageWidth / ratio;
                            float newHeight1 = imageHeight / ratio;

                            newSize = new System.Drawing.SizeF(newWidth1, newHeight1);
                        }
                    }
                    else if (PageFitMode != 0)
                    {
                        // This width-only path is reached when there is no height limit or when
                        // the fallback mode is zero. Wider content shrinks to maxWidth, and
                        // narrower content widens to maxWidth only in AutoFit. The height follows
                        // the first image's pixel aspect ratio, so a 1024 x 3000 first image at
                        // maxWidth 512 becomes 512 x 1500.
                        if (newWidth > maxWidth)
                        {
                            float fitWidth = maxWidth;

                            float finalWidth = fitWidth;
                            float sourceHeight = firstImage.Size.Height;
                            float finalHeight = sourceHeight / firstImage.Size.Width * fitWidth;

                            newSize = new System.Drawing.SizeF(finalWidth, finalHeight);
                        }
                        else if (PageFitMode == HtmlToPdfPageFitMode.AutoFit && newWidth < maxWidth)
                        {
                            float fitWidth = maxWidth;

                            float finalWidth = fitWidth;
                            float sourceHeight = firstImage.Size.Height;
                            float finalHeight = sourceHeight / firstImage.Size.Width * fitWidth;

                            newSize = new System.Drawing.SizeF(finalWidth, finalHeight);
                        }
                    }

                    // targetWidth never exceeds maxWidth, even when newSize is wider.
                    targetWidth = Math.Min(newSize.Width, maxWidth);

                    // -1 is passed when the element height is unset (<= 0).
                    float availableHeight = maxHeight <= 0 ? -1 : maxHeight;

                    float scale = 1;
                    // A zero-width first image leaves scale at 1 instead of dividing by zero.
                    if (imageWidth > 0)
                    {
                        scale = newSize.Width / imageWidth;
                    }

                    // Draws all images in order from the element position. It outputs the page
                    // index, bounds and clip rectangles used after this block.
                    document.DrawImageSequence(location, converterImage, newSize.Width + 0 * scale, availableHeight, targetWidth, converterSettings, RectangleF.Empty, out pageIndex, out bounds, out clippings);
                }
            }
            else
            {
                // A render that produces no images is treated as an error.
                throw new HtmlToPdfException(StringResolver.Decode(-75753691));
            }
        }
        finally
        {
            // The images are disposed and their slots set to null whether drawing succeeded or
            // threw.
            if (converterImage != null)
            {
                for (int i = 0; i < converterImage.Length; i++)
                {
                    if (converterImage[i] != null)
                    {
                        converterImage[i].Dispose();
                        converterImage[i] = null;
                    }
                }
            }

            // Only a slot taken by this call is released. A failure while releasing is swallowed,
            // so it cannot replace an exception already leaving the try block.
            if (!slotNotAcquired)
            {
                try
                {
                    HtmlToPdf.AcquireConversionSlot().Release();
                }
                catch { }
            }
        }

        // Reached only when rendering succeeded.
        this.elementRectangles = clippings;

        // the mapping result object is resolved now so get the results
        if (converterSettings.__n432382971f03ad97b72f9726() != null)
        {
            if (converterSettings.__n432382971f03ad97b72f9726().GetRecords() != null)
            {
                for (int i = 0; i < converterSettings.__n432382971f03ad97b72f9726().GetRecords().Count; i++)
                {
                    TextItem mappedItem = (TextItem)converterSettings.__n432382971f03ad97b72f9726().GetRecords().GetByIndex(i);

                    // Records without items are skipped, so every added WebElement has at least
                    // one rectangle.
                    if (mappedItem.GetItems().Count > 0)
                    {
                        WebElementPdfRectangle[] webElementRectangleList = new WebElementPdfRectangle[mappedItem.GetItems().Count];

                        for (int j = 0; j < mappedItem.GetItems().Count; j++)
                        {
                            // Items and markers are paired by index: item j is cast to int and
                            // marker j to RectangleF. There must be at least as many markers as
                            // items, or the indexing fails.
                            webElementRectangleList[j] = new WebElementPdfRectangle(
                                (int)mappedItem.GetItems()[j],
                                (RectangleF)mappedItem.GetMarkers()[j]);
                        }

                        WebElement webElement = new WebElement(
                            mappedItem.GetText(),
                            webElementRectangleList,
                            mappedItem.GetLabel(),
                            mappedItem.GetStyle(),
                            mappedItem.GetFormat(),
                            mappedItem.GetTooltip());

                        // Each mapped element is appended through auvc. This method never clears
                        // Result beforehand.
                        ElementsMappingOptions.Result.auvc(webElement);
                    }
                }
            }
        }

        // The page index and bounds come from DrawImageSequence.
        return new PdfRenderingResult(pageIndex, bounds);
    }
}
