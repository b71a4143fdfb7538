/*
 * Turns an HTML string or a fetched web page into PDF content and places it on a canvas at (x, y),
 * optionally within a width and height box. Callers set properties first; Render then picks one of
 * four paths (Blink, Chromium, restricted WebKit or WebKit) and copies the shared settings into
 * that engine's own option object. Each path holds the shared conversion slot from
 * HtmlToPdf.AcquireConversionSlot while the engine runs, either by waiting on it directly or by
 * handing it to the engine request. Each path then draws the output onto one or more document
 * pages. Afterwards PdfPagesRectangles, WebPageInformation, ConsoleLog and
 * webElementsMappingOptions.Result hold that render's results.
 */
#pragma warning disable 1591

namespace SelectPdf
{
	using System;
	using System.Collections;
	using System.Drawing;
	using System.Collections.Specialized;
	using System.IO;
	using Microsoft.Extensions.Logging;


	/// <summary>
	/// Holds one conversion's configuration and results. The private constructors fix whether html
	/// or externalUrl is the source, and no property changes that choice later.
	/// </summary>
	public sealed class PdfHtmlElement: PdfElement
	{
		float x;
		float y;
		/// <summary>
		/// Width and height of -1 mean "use the space left on the canvas". A value of exactly -1
		/// for both, with y at 0, also switches the paths into dynamic mode, where every page the
		/// engine produces is placed.
		/// </summary>
		float width = -1f;
		float height = -1f;
		/// <summary>
		/// Blink and Chromium reset this to 1024 through the property when it is zero or negative.
		/// The reset is written back, so it persists.
		/// </summary>
		int webPageWidth = 1024;
		int webPageHeight;
		bool fixedSize;
		string html;
		string externalUrl;
		string externalUrlBaseUrl;
		/// <summary>
		/// Chooses which source every path checks and converts: html when true, externalUrl with
		/// externalUrlBaseUrl when false.
		/// </summary>
		bool isStringHtml = true;
		/// <summary>
		/// The id and the selector are kept in step by their property setters. Setting the id also
		/// sets the selector, and setting the selector clears the id. Whichever setter ran last
		/// wins.
		/// </summary>
		string VisibleWebElementID;
		string visibleWebElementSelector;
		bool keepTextsTogether = true;
		bool keepImagesTogether;
		HtmlToPdfPageFitMode autoFitWidth = HtmlToPdfPageFitMode.ShrinkOnly;
		/// <summary>
		/// Left at the enum's zero value, whereas width fitting defaults to ShrinkOnly.
		/// </summary>
		HtmlToPdfPageFitMode autoFitHeight;
		bool externalLinksEnabled = true;
		bool internalLinksEnabled = true;
		bool javaScriptEnabled = true;
		bool pluginsEnabled = true;
		bool allowContentHeightResize = true;
		bool fitPageWidth;
		HtmlToPdfCssMediaType cssMediaType;
		float scriptsExecutionDelay = 0.1f;
		int maxIFrameHeight;
		bool embedFonts;
		float imageZoom;
		bool drawBackgroundColor = true;
		int imageHeight = 100;
		int imageQuality = 75;
		bool detectImageFormat = true;
		bool renderSelection = true;
		bool textLinesTogether = true;
		int minLoadTime;
		int maxLoadTime = 60;
		/// <summary>
		/// Read only by the Chromium path, as options.Limit.
		/// </summary>
		int maxConversionTime = 60;
		SecureProtocol secureProtocol;
		NameValueCollection httpCookies;
		NameValueCollection httpHeaders;
		NameValueCollection httpPostParameters;
		HtmlToPdfProxyOptions proxyOptions;
		HtmlToPdfAuthenticationOptions authenticationOptions;
		HtmlToPdfStartupMode startupMode;
		string startupScript = string.Empty;
		bool renderOnTimeout;
		bool scaleImages;
		bool denyLocalFileAccess;
		bool displayHeaderOnEvenPages = true;
		bool displayHeaderOnOddPages = true;
		bool displayFooterOnEvenPages = true;
		bool displayFooterOnOddPages = true;
		PdfBookmarkOptions pdfBookmarkOptions = new PdfBookmarkOptions();
		WebElementsMappingOptions webElementsMappingOptions = new WebElementsMappingOptions();
		HiddenWebElements hiddenWebElements = new HiddenWebElements();
		/// <summary>
		/// One rectangle per PDF page that received content, in page order. It is replaced only by
		/// a render that drew something onto a page.
		/// </summary>
		RectangleF[] pdfPageRectangles;
		WebPageInformation webPageInformation;
		/// <summary>
		/// Overwritten by every render with the engine's console output. The WebKit path stores it
		/// before drawing, so it is set even if drawing later throws.
		/// </summary>
		string consoleLog = string.Empty;
		bool pageBreaksEnhancedAlgorithm;
		bool displayCutText;
		/// <summary>
		/// Backing store for DisplayCutText, in inverted form. Its default of true makes
		/// DisplayCutText read false.
		/// </summary>
		bool adaptWebPageWidthToCssColumnWidth = true;
		bool managedContentTrimming = true;
		ManagedContentTrimmingMode managedContentTrimmingMode = SelectPdf.ManagedContentTrimmingMode.Ink;
		RenderingEngine renderingEngine = SelectPdf.RenderingEngine.WebKit;
		bool tagged;
		/// <summary>
		/// Each constructor creates a fresh LoggerFactory and logger. SetLoggerFactory replaces
		/// both, and LogFileName adds providers to whichever factory is current at that moment.
		/// </summary>
		ILoggerFactory loggerFactory = null;
		ILogger logger = null;
		string lfn = null;
		bool lazyImagesLoadingEnabled = true;
		int lazyImagesLoadingDelay = 50;
		bool webGlEnabled;
		int blinkEngineLaunchTimeout = 5000;
		int blinkEngineLaunchMaxTries = 5;
		int blinkMaxThreadPoolWorkers = 1000;
		/// <summary>
		/// Starts as an empty array, so the engines receive no click selectors unless the caller
		/// sets some.
		/// </summary>
		string[] clickElementsSelectors = new string[0];
		int clickElementsDelayBefore = 20;
		int clickElementsDelayAfter = 200;
		string postLoadingScript;
		int postLoadingScriptDelayAfter = 20;
		string customCSS;
		/// <summary>
		/// Non-null by default, but the setter accepts null. The Chromium path checks for null
		/// before reading it.
		/// </summary>
		LoginOptions loginOptions = new LoginOptions();
		string externalBrowserEndpoint;
		string blinkEnginePath;
		string blinkEngineTemporaryFilesPath;
		string cefEnginePath;
		string cefEngineTemporaryFilesPath;

		/// <summary>
		/// URL source. The HTTP collections, proxy and authentication objects created here have no
		/// property setters, so callers fill these same instances in place.
		/// </summary>
		private PdfHtmlElement(float x, float y, float width, float height, string url, string baseUrl, int webPageWidth, int webPageHeight)
		{
            authenticationOptions = new HtmlToPdfAuthenticationOptions();
            this.webPageWidth = webPageWidth;
			this.webPageHeight = webPageHeight;
			this.x = x;
			this.y = y;
			this.width = width;
			this.height = height;
			this.externalUrlBaseUrl = baseUrl;
			this.externalUrl = url;
			this.isStringHtml = false;
			this.httpCookies = new NameValueCollection();
			this.httpHeaders = new NameValueCollection();
			this.httpPostParameters = new NameValueCollection();
			this.proxyOptions = new HtmlToPdfProxyOptions();

			this.lfn = null;
			loggerFactory = new LoggerFactory();
			this.logger = loggerFactory.CreateLogger<PdfHtmlElement>();
		}
		
		/// <summary>
		/// HTML-string source. Its setup matches the URL constructor apart from the source fields
		/// and isStringHtml.
		/// </summary>
		private PdfHtmlElement(float x, float y, float width, float height, string html, 
							  int webPageWidth, int webPageHeight)
		{
            authenticationOptions = new HtmlToPdfAuthenticationOptions();
            this.webPageWidth = webPageWidth;
			this.webPageHeight = webPageHeight;
			this.x = x;
			this.y = y;
			this.width = width;
			this.height = height;
			this.html = html;
			this.isStringHtml = true;
			this.httpCookies = new NameValueCollection();
			this.httpHeaders = new NameValueCollection();
			this.httpPostParameters = new NameValueCollection();
			this.proxyOptions = new HtmlToPdfProxyOptions();

			this.lfn = null;
			loggerFactory = new LoggerFactory();
			this.logger = loggerFactory.CreateLogger<PdfHtmlElement>();
		}

		/// <summary>
		/// Returns false, which tells the base element that no tag is required for this element.
		/// </summary>
		internal override bool IsTagRequired()
		{
			return false;
		}
		
		public int WebPageWidth
		{
			get { return webPageWidth; }
			set { webPageWidth = value; }
		}
		
		public int WebPageHeight
		{
			get { return webPageHeight; }
			set { webPageHeight = value; }
		}
		
		public bool WebPageFixedSize
		{
			get { return fixedSize; }
			set { fixedSize = value; }
		}

		/// <summary>
		/// The setter stores the id and derives a CSS id selector through StringUtil.ToIdSelector.
		/// The engines receive the selector, and WebKit receives both values.
		/// </summary>
		public string VisibleWebElementId
		{
			get 
			{
				return VisibleWebElementID;
			}
			set 
			{
				VisibleWebElementID = value;
                visibleWebElementSelector = StringUtil.ToIdSelector(value);
			}
		}

		/// <summary>
		/// Setting a selector directly drops any id set earlier, so the two never describe
		/// different elements.
		/// </summary>
		public string VisibleWebElementSelector
		{
			get
			{
				return visibleWebElementSelector;
			}
			set
			{
				visibleWebElementSelector = value;
                VisibleWebElementID = null;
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

		public bool KeepTextsTogether
		{
			get { return keepTextsTogether; }
			set { keepTextsTogether = value; }
		}

		public bool KeepImagesTogether
		{
			get { return keepImagesTogether; }
			set { keepImagesTogether = value; }
		}

		public HtmlToPdfPageFitMode AutoFitWidth
		{
			get { return autoFitWidth; }
			set { autoFitWidth = value; }
		}

		public HtmlToPdfPageFitMode AutoFitHeight
		{
			get { return autoFitHeight; }
			set { autoFitHeight = value; }
		}

		public bool ExternalLinksEnabled
		{
			get { return externalLinksEnabled; }
			set { externalLinksEnabled = value; }
		}

		public bool InternalLinksEnabled
		{
			get { return internalLinksEnabled; }
			set { internalLinksEnabled = value; }
		}

		public bool DrawBackground
		{
			get { return drawBackgroundColor; }
			set { drawBackgroundColor = value; }
		}

		public bool JavaScriptEnabled
		{
			get { return javaScriptEnabled; }
			set { javaScriptEnabled = value; }
		}

		public bool PluginsEnabled
		{
			get { return pluginsEnabled; }
			set { pluginsEnabled = value; }
		}

		public HtmlToPdfCssMediaType CssMediaType
		{
			get { return cssMediaType; }
			set { cssMediaType = value; }
		}
		
		public bool EmbedFonts
		{
			get { return embedFonts; }
			set { embedFonts = value; }
		}

		public int MinPageLoadTime
		{
			get { return minLoadTime; }
			set { minLoadTime = value; }
		}

		public int MaxPageLoadTime
		{
			get { return maxLoadTime; }
			set { maxLoadTime = value; }
		}

		public int MaxConversionTime
		{
			get { return maxConversionTime; }
			set { maxConversionTime = value; }
		}

		public SecureProtocol SecureProtocol
		{
			get { return secureProtocol; }
			set { secureProtocol = value; }
		}

		public NameValueCollection HttpCookies
		{
			get { return httpCookies; }
		}

		public NameValueCollection HttpHeaders
		{
			get { return httpHeaders; }
		}
		
		public NameValueCollection HttpPostParameters
		{
			get { return httpPostParameters; }
		}

		public HtmlToPdfProxyOptions ProxyOptions
		{
			get { return proxyOptions; }
		}
		
		public HtmlToPdfAuthenticationOptions Authentication
		{
			get { return authenticationOptions; }
		}

		public bool RenderPageOnTimeout
		{
			get { return renderOnTimeout; }
			set { renderOnTimeout = value; }
		}

		public bool ScaleImages
		{
			get { return scaleImages; }
			set { scaleImages = value; }
		}

		public bool DenyLocalFileAccess
		{
			get { return denyLocalFileAccess; }
			set { denyLocalFileAccess = value; }
		}

		public bool DisplayHeaderOnOddPages
		{
			get { return displayHeaderOnOddPages; }
			set { displayHeaderOnOddPages = value; }
		}

		public bool DisplayHeaderOnEvenPages
		{
			get { return displayHeaderOnEvenPages; }
			set { displayHeaderOnEvenPages = value; }
		}

		public bool DisplayFooterOnOddPages
		{
			get { return displayFooterOnOddPages; }
			set { displayFooterOnOddPages = value; }
		}

		public bool DisplayFooterOnEvenPages
		{
			get { return displayFooterOnEvenPages; }
			set { displayFooterOnEvenPages = value; }
		}

		public PdfBookmarkOptions PdfBookmarkOptions
		{
			get { return pdfBookmarkOptions; }
		}

		public HiddenWebElements HiddenWebElements
		{
			get { return hiddenWebElements; }
		}

		public RectangleF[] PdfPagesRectangles
		{
			get { return pdfPageRectangles; }
		}

		public WebPageInformation WebPageInformation
		{
			get { return webPageInformation; }
		}

		public string ConsoleLog
		{
			get { return consoleLog; }
		}

		public bool PageBreaksEnhancedAlgorithm
		{
			get { return pageBreaksEnhancedAlgorithm; }
			set { pageBreaksEnhancedAlgorithm = value; }
		}

		/// <summary>
		/// Reads and writes adaptWebPageWidthToCssColumnWidth with the value negated. The WebKit
		/// paths pass that field on as PageDisplayOptions.exportable.
		/// </summary>
		public bool DisplayCutText
		{
			get { return !adaptWebPageWidthToCssColumnWidth; }
			set { adaptWebPageWidthToCssColumnWidth = !value; }
		}

		public bool AllowContentHeightResize
		{
			get { return allowContentHeightResize; }
			set { allowContentHeightResize = value; }
		}

		public bool ManagedContentTrimming
		{ 
			get { return managedContentTrimming; } 
			set { managedContentTrimming = value; } 
		}

		public ManagedContentTrimmingMode ManagedContentTrimmingMode
		{ 
			get { return managedContentTrimmingMode; } 
			set { managedContentTrimmingMode = value; } 
		}

		public RenderingEngine RenderingEngine
		{
			get { return renderingEngine; }
			set { renderingEngine = value;	}
		}

		public bool Tagged
		{
			get { return tagged; }
			set { tagged = value; }
		}
		
		/// <summary>
		/// A null factory falls back to a new LoggerFactory. The logger is recreated either way, so
		/// later trace calls go through the new factory.
		/// </summary>
		internal void SetLoggerFactory(ILoggerFactory factory)
		{
			loggerFactory = factory;

			if (loggerFactory == null)
				loggerFactory = new LoggerFactory();
				
			logger = loggerFactory.CreateLogger<PdfHtmlElement>();
		}
		
		/// <summary>
		/// Each new non-empty name adds a PrefixLoggerProvider to the factory current at that
		/// moment; the current name again and null or empty add nothing. Providers added earlier
		/// are not removed. If SetLoggerFactory runs afterwards, they stay on the replaced factory.
		/// </summary>
		public string LogFileName
		{
			get { return lfn; }
			set
			{
				if (string.Equals(lfn, value))
					return;
				lfn = value;

				if (!string.IsNullOrEmpty(lfn))
					loggerFactory.AddProvider(new PrefixLoggerProvider(lfn));
			}
		}

		public bool LazyImagesLoadingEnabled
		{
			get { return lazyImagesLoadingEnabled; }
			set { lazyImagesLoadingEnabled = value; }
		}

		public int LazyImagesLoadingDelay
		{
			get { return lazyImagesLoadingDelay; }
			set { lazyImagesLoadingDelay = value; }
		}

		public bool WebGlEnabled
		{
			get { return webGlEnabled; }
			set { webGlEnabled = value; }
		}
		
		public int BlinkEngineLaunchTimeout
		{
			get { return blinkEngineLaunchTimeout; }
			set { blinkEngineLaunchTimeout = value; }
		}
		
		public int BlinkEngineLaunchMaxTries
		{
			get { return blinkEngineLaunchMaxTries; }
			set { blinkEngineLaunchMaxTries = value; }
		}
		
		public int BlinkMaxThreadPoolWorkers
		{
			get { return blinkMaxThreadPoolWorkers; }
			set { blinkMaxThreadPoolWorkers = value; }
		}
		
		public string[] ClickElementsSelectors
		{
			get { return clickElementsSelectors; }
			set { clickElementsSelectors = value; }
		}
		
		public int ClickElementsDelayBefore
		{
			get { return clickElementsDelayBefore; }
			set { clickElementsDelayBefore = value; }
		}
		
		public int ClickElementsDelayAfter
		{
			get { return clickElementsDelayAfter; }
			set { clickElementsDelayAfter = value; }
		}
		
		public string PostLoadingScript
		{
			get { return postLoadingScript; }
			set { postLoadingScript = value; }
		}
		
		public int PostLoadingScriptDelayAfter
		{
			get { return postLoadingScriptDelayAfter; }
			set { postLoadingScriptDelayAfter = value; }
		}
		
		public string CustomCSS
		{
			get { return customCSS; }
			set { customCSS = value; }
		}
		
		public LoginOptions LoginOptions
		{
			get { return loginOptions; }
			set { loginOptions = value; }
		}
		
		public string ExternalBrowserEndpoint
		{
			get { return externalBrowserEndpoint; }
			set { externalBrowserEndpoint = value; }
		}
		
		public string BlinkEnginePath 
		{ 
			get { return blinkEnginePath; } 
			set { blinkEnginePath = value; } 
		}
	
		public string BlinkEngineTemporaryFilesPath 
		{ 
			get { return blinkEngineTemporaryFilesPath; } 
			set { blinkEngineTemporaryFilesPath = value; } 
		}

		public string CefEnginePath 
		{ 
			get { return cefEnginePath; } 
			set { cefEnginePath = value; } 
		}
	
		public string CefEngineTemporaryFilesPath 
		{ 
			get { return cefEngineTemporaryFilesPath; } 
			set { cefEngineTemporaryFilesPath = value; } 
		}

		/// <summary>
		/// Blink and Chromium are chosen only by an explicit engine setting. Otherwise the
		/// restricted path runs when WebKitRestricted is selected or GlobalProperties reports the
		/// restricted engine is available, even if WebKit was chosen. Plain WebKit runs only when
		/// neither holds.
		/// </summary>
		internal override PdfRenderingResult Render(PdfCanvas canvas)
		{
			if (this.RenderingEngine == RenderingEngine.Blink)
				return RenderWithBlink(canvas);
			else if (this.RenderingEngine == RenderingEngine.Chromium)
				return RenderWithChromium(canvas);
			else if (this.RenderingEngine == RenderingEngine.WebKitRestricted || GlobalProperties.IsRestrictedEngineAvailable())
			{
				CheckDisplayTableCell(canvas, true);
				return RenderInternalNoDll(canvas);
			}
			else
			{
				CheckDisplayTableCell(canvas, false);
				return RenderInternal(canvas);
			}
		}


		/// <summary>
		/// Throws before a WebKit-family conversion starts when tagging is requested and graphics
		/// is null or not in the disposed state. Tagging counts as requested when Tagged is set or
		/// the target document embeds files. When the canvas is not a PdfPage there is no document,
		/// so only Tagged counts.
		/// </summary>
		private void CheckDisplayTableCell(PdfCanvas canvas, bool dll)
		{
			PdfPage newPage = canvas as PdfPage;
			PdfRenderContext document = null;
			if (newPage != null)
			{
				document = newPage.Document.InternalDocument;
			}

			PdfGraphics graphics = canvas.CurrentState;
			bool tagConversion = tagged || (document != null && document.GetEmbedsFiles());
            if (tagConversion && (graphics == null || !graphics.IsDisposedState()))
            {
				string engine = dll ? "WebKit" : "restricted";
				throw new HtmlToPdfException("Current conversion uses " + engine + " engine and has Tagged = true for displays of type table-cell which is not supported. In order to use Tagged feature please use another engine.");
            }
		}

		/// <summary>
		/// Rasterising path. HtmlToImage turns the page into a list of images stacked top to
		/// bottom. These are fitted to the available box and drawn as one sequence by
		/// graphics.DrawImageSequence, which also reports the last page index and the rectangles
		/// used.
		/// </summary>
		private PdfRenderingResult RenderInternal(PdfCanvas canvas)
		{
			logger.LogTrace("Rendering internal started.");

			// Only the source chosen by the constructor is checked. An empty string passes, and
			// only null throws.
			if (isStringHtml)
			{
				if (html == null)
				{
					throw new HtmlToPdfException("Trying to perform HTML conversion. No HTML content provided.");
				}
			}

			if (!isStringHtml)
			{
				if (externalUrl == null)
				{
					throw new HtmlToPdfException("Trying to perform HTML conversion. No url provided.");
				}
			}

			PdfPage pdfPage = canvas as PdfPage;
			PdfGraphics graphics = canvas.CurrentState;
			TextDrawOptions renderingProperties;
			renderingProperties = defaultRenderingProperties;

			SetDefaultParamsBasedOnHtmlToPdfProperties(graphics);

			renderingProperties.DrawBackColor = true;
			renderingProperties.TextLinesTogether = textLinesTogether;
			renderingProperties.RenderWatermarksAndPageInfo = true;
			renderingProperties.ConvertingOption = TextBreakMode.Cropping;
			renderingProperties.KeepTextsTogether = keepTextsTogether;
			renderingProperties.KeepImagesTogether = keepImagesTogether;
			renderingProperties.EmbedFonts = embedFonts;
			renderingProperties.ExternalLinksEnabled = externalLinksEnabled;
			renderingProperties.InternalLinksEnabled = InternalLinksEnabled;
			renderingProperties.ImageZoom = imageZoom;
			renderingProperties.DrawBackground = DrawBackground;
			renderingProperties.ImageQuality = imageQuality;
			renderingProperties.ImageHeight = imageHeight;
			renderingProperties.DetectImageFormat = detectImageFormat;
			renderingProperties.RenderSelection = renderSelection;
			renderingProperties.FitPageWidth = fitPageWidth;
			// The header and footer page flags travel under these member names. editable is header
			// on even pages, printable is header on odd pages, scalable is footer on even pages
			// and resizable is footer on odd pages.
			renderingProperties.PageDisplayOptions = new RenderOptions4();
			renderingProperties.PageDisplayOptions.editable = DisplayHeaderOnEvenPages;
			renderingProperties.PageDisplayOptions.printable = DisplayHeaderOnOddPages;
			renderingProperties.PageDisplayOptions.scalable = DisplayFooterOnEvenPages;
			renderingProperties.PageDisplayOptions.resizable = DisplayFooterOnOddPages;

			// visible and selectable are set only when drawing on a page. On other canvases they
			// keep RenderOptions4's initial values.
			if (pdfPage != null)
			{
				renderingProperties.PageDisplayOptions.visible = pdfPage.DisplayHeader;
				renderingProperties.PageDisplayOptions.selectable = pdfPage.DisplayFooter;
			}

			renderingProperties.PageDisplayOptions.exportable = adaptWebPageWidthToCssColumnWidth;
			renderingProperties.PageDisplayOptions.embed = displayCutText;
			renderingProperties.PageDisplayOptions.flatten = pageBreaksEnhancedAlgorithm;

			HtmlToImage img;
			img = new HtmlToImage(webPageWidth, WebPageHeight);
            img.LogFileName = LogFileName;
			img.SetLoggerFactory(loggerFactory);
            
			img.WebPageFixedSize = WebPageFixedSize;
			img.WebPageWidth = webPageWidth;
			img.WebPageHeight = webPageHeight;

			img.StartupMode = startupMode;
			img.StartupScript = startupScript;

            img.SetVisibleWebElement(VisibleWebElementID, visibleWebElementSelector);

			img.MinPageLoadTime = minLoadTime;
			img.MaxPageLoadTime = maxLoadTime;
			img.SecureProtocol = this.secureProtocol;
			img.ProxyOptions.HostName = proxyOptions.HostName;
			img.ProxyOptions.Username = proxyOptions.Username;
			img.ProxyOptions.Password = proxyOptions.Password;
			img.ProxyOptions.PortNumber = proxyOptions.PortNumber;
			img.ProxyOptions.Type = proxyOptions.Type;
			// The entries are copied into HtmlToImage's own collections, so later changes to
			// HttpCookies and the other collections do not reach this conversion.
			img.AdditionalParams.Cookies.Add(HttpCookies);
			img.AdditionalParams.Headers.Add(HttpHeaders);
			img.AdditionalParams.Posts.Add(HttpPostParameters);
			img.AdditionalParams.JavaScriptEnabled = javaScriptEnabled;
			img.AdditionalParams.PluginsEnabled = pluginsEnabled;
			img.AdditionalParams.AllowContentHeightResize = allowContentHeightResize;
			img.AdditionalParams.RenderPageOnTimeout = renderOnTimeout;
			img.AdditionalParams.ScaleImages = scaleImages;
			img.AdditionalParams.DenyLocalFileAccess = denyLocalFileAccess;
			// Any media type other than Print renders with the screen setting.
			img.AdditionalParams.CssMediaTypePrint = cssMediaType == HtmlToPdfCssMediaType.Print;
			img.AdditionalParams.ScriptsExecutionDelay = scriptsExecutionDelay;
			img.AdditionalParams.MaxIFrameHeight = maxIFrameHeight;
			img.AdditionalParams.Username = authenticationOptions.Username;
			img.AdditionalParams.Password = authenticationOptions.Password;
			// Set to true here regardless of LazyImagesLoadingEnabled. Only the Blink and Chromium
			// paths read that property.
			img.AdditionalParams.LazyImagesEnabled = true;
			img.AdditionalParams.ForeignPageName = externalUrlBaseUrl;
			img.AdditionalParams.BookmarkOptions.CssSelectors = pdfBookmarkOptions.CssSelectors;
			img.AdditionalParams.MappingOptions.CssSelectors = webElementsMappingOptions.CssSelectors;
			img.AdditionalParams.HiddenElements.CssSelectors = hiddenWebElements.CssSelectors;

			// For a rotated, translated or scaled element, text lines are no longer kept together
			// and image blocks are kept together instead.
			if ((Rotated || Translated || Scaled))
			{
				renderingProperties.TextLinesTogether = false;
				renderingProperties.ImageBlocksTogether = true;
			}

			Image[] images;
			ImageHolder[] webPageImages;
			MemoryFileHandle[] webPageFormFields;
			LayoutDocument webPageInformation;
			Hashtable pagesFormsFields;

			// s records whether WaitOne threw. When it did, no slot was taken, and the finally
			// block skips Release so a slot is never returned twice.
			bool s = false;

            try
            {
				HtmlToPdf.AcquireConversionSlot().WaitOne();
            }
            catch
            {
				s = true;
            }

			images = null;
			webPageImages = null;
			webPageFormFields = null;
			string le = null;
			int pageIndex = -1;
			RectangleF lastRectangle = RectangleF.Empty;
			RectangleF[] rectangles = null;
			try
			{
				webPageInformation = null;
				if (isStringHtml)
				{
					webPageImages = img.GetWebPageImages(html, out webPageFormFields, out webPageInformation, out le);
				}
				else
				{
					// The URL overload receives the base URL in two arguments, with externalUrl as
					// the page to load.
					webPageImages = img.GetWebPageImages(externalUrl, externalUrlBaseUrl, externalUrlBaseUrl, out webPageFormFields,
						out webPageInformation, out le);
				}
				consoleLog = le;

				images = new Image[webPageImages.Length];
				for (int i = 0; i < images.Length; i++)
					images[i] = webPageImages[i].GetImage();

				// Form-field handles are keyed by their file name. A duplicate name makes
				// Hashtable.Add throw ArgumentException, which aborts the render but still runs
				// the cleanup below.
				pagesFormsFields = new Hashtable();
				if (webPageFormFields != null)
				{
					for (int i = 0; i < webPageFormFields.Length; i++)
						pagesFormsFields.Add(webPageFormFields[i].GetFileName(), webPageFormFields[i]);
				}
				renderingProperties.PdfForms = pagesFormsFields;

				// The local variable shadows the field. The public WebPageInformation is replaced
				// only when the engine returned data, otherwise an earlier render's value stays.
				if (webPageInformation != null)
				{
					this.webPageInformation = new WebPageInformation();
					this.webPageInformation.Title = webPageInformation.GetFirstText();
					this.webPageInformation.Keywords = webPageInformation.GetSecondText();
					this.webPageInformation.Description = webPageInformation.GetThirdText();
				}
				renderingProperties.WebPageInformation = webPageInformation;

				float pdfWidth;
				float pdfHeight;

				// pdfWidth is the given width, or the canvas width left of x when width is zero or
				// negative. For example, a client width of 595 with x of 50 gives 545. A pdfHeight
				// of zero or less means no height limit.
				pdfWidth = width;
				pdfHeight = height;
				if (width <= 0)
					pdfWidth = canvas.ClientRectangle.Width - x;

				float pdfPageWidth;
				float pdfPageHeight;

				if (images != null && images.Length > 0)
				{
					Image image;
					image = images[0];
					try
					{
						PointF p = new PointF(x, y);
						SizeF rectSize;
						rectSize = new SizeF();

						// The images are horizontal strips of one page, so the content width is
						// the first strip's width and the content height is the sum of all strip
						// heights.
						pdfPageWidth = image.Width;
						pdfPageHeight = 0;
						foreach (Image img1 in images)
						{
							pdfPageHeight += img1.Height;
						}

						float cmsWidth, cmsHeight;
						// The pixel sizes are passed through graphics.BlendBrushes with
						// MeasureUnit.Pixel. The fitting below compares the results directly with
						// pdfWidth and pdfHeight.
						cmsHeight = graphics.BlendBrushes(pdfPageHeight, MeasureUnit.Pixel, graphics.GetBrush());
						cmsWidth = graphics.BlendBrushes(pdfPageWidth, MeasureUnit.Pixel, graphics.GetBrush());

						float pdfCmsWidth;
						pdfCmsWidth = graphics.BlendBrushes((float)image.Width, MeasureUnit.Pixel, graphics.GetBrush());

						rectSize = new SizeF(cmsWidth, cmsHeight);
						// With a height limit and both fit modes active, there are four cases:
						// content fits, both sides too big, only width too big, or only height too
						// big.
						if (pdfHeight > 0 && (AutoFitWidth != HtmlToPdfPageFitMode.NoAdjustment) &&
							(AutoFitHeight != HtmlToPdfPageFitMode.NoAdjustment))
						{
							if (cmsWidth <= pdfWidth && cmsHeight <= pdfHeight)
							{
								// Under ShrinkOnly, content that already fits keeps its size.
								// Under AutoFit it is enlarged until one side meets the box. For
								// example, 400x300 in a 500x600 box gives r1 = 2 and r2 = 500/401
								// ≈ 1.247, so the result is about 498.8x374.1. The +1 keeps the
								// width just inside the box.
								if (AutoFitWidth == HtmlToPdfPageFitMode.AutoFit)
								{
									//resize just a bit
									float r1 = pdfHeight / cmsHeight;
									float r2 = pdfWidth / (cmsWidth + 1);
									float ratio = Math.Min(r1, r2);
									float wr = cmsWidth * ratio;
									float hr = cmsHeight * ratio;
									rectSize = new SizeF(wr, hr);
								}
							}
							else if (cmsWidth > pdfWidth && cmsHeight > pdfHeight)
							{
								// Shrinks by the larger ratio so both sides fit. For example,
								// 1000x2000 in a 500x800 box gives r1 = 2001/800 ≈ 2.501 and r2 =
								// 2, so the result is about 399.8x799.6. The +1 keeps the height
								// just under the limit.
								float r1 = (cmsHeight + 1) / pdfHeight;
								float r2 = cmsWidth / pdfWidth;
								float ratio = Math.Max(r1, r2);
								float wr = cmsWidth / ratio;
								float hr = cmsHeight / ratio;
								rectSize = new SizeF(wr, hr);
							}
							else if (cmsWidth > pdfWidth)
							{
								// Only the width overflows, so the width lands exactly on pdfWidth
								// and the height scales by the same ratio.
								float ratio = cmsWidth / pdfWidth;
								float wr = cmsWidth / ratio;
								float hr = cmsHeight / ratio;
								rectSize = new SizeF(wr, hr);
							}
							else
							{
								// Reached when the width fits and the height overflows. The height
								// ends just under pdfHeight because of the +1.
								float ratio = (cmsHeight + 1) / pdfHeight;
								float wr = cmsWidth / ratio;
								float hr = cmsHeight / ratio;
								rectSize = new SizeF(wr, hr);
							}
						}
						else if (pdfHeight > 0 && (AutoFitHeight != HtmlToPdfPageFitMode.NoAdjustment))
						{
							// Height-only fitting shrinks tall content and never enlarges it,
							// whatever the height fit mode.
							if (cmsHeight > pdfHeight)
							{
								float ratio = (cmsHeight + 1) / pdfHeight;
								float wr = cmsWidth / ratio;
								float hr = cmsHeight / ratio;
								rectSize = new SizeF(wr, hr);
							}
						}
						else if ((AutoFitWidth != HtmlToPdfPageFitMode.NoAdjustment))
						{
							// Width-only fitting sets the width to pdfWidth and takes the height
							// from the first strip's aspect ratio. For example, a 1200x800 strip
							// with a pdfWidth of 545 gives a height of 800/1200*545 ≈ 363.3.
							if (pdfCmsWidth > pdfWidth)
							{
								//shrink only 
								float wr = pdfWidth;
								float hr = (float)image.Size.Height / image.Size.Width * wr;
								rectSize = new SizeF(wr, hr);
							}
							else if (autoFitWidth == HtmlToPdfPageFitMode.AutoFit && pdfCmsWidth < pdfWidth)
							{
								float wr = pdfWidth;
								float hr = (float)image.Size.Height / image.Size.Width * wr;
								rectSize = new SizeF(wr, hr);
							}
						}

						// Caps the drawn width at the available width even if fitting produced
						// something wider.
						float renderMaxWidth = Math.Min(rectSize.Width, pdfWidth);

						float initPdfRectHeight;
						// -1 tells DrawImageSequence there is no height limit, so it may continue
						// onto further pages.
						initPdfRectHeight = pdfHeight <= 0 ? -1 : pdfHeight;

						float wMulti;
						wMulti = 1;
						// wMulti is the horizontal scale applied. wOff is 0, so the width passed
						// to DrawImageSequence equals rectSize.Width.
						if (cmsWidth > 0)
							wMulti = rectSize.Width / cmsWidth;

						float wOff;
						wOff = 0;
						try
						{
							// Draws all strips from point p and reports the last page index
							// touched, the last rectangle used and the rectangle placed on each
							// page.
							graphics.DrawImageSequence(p, images, rectSize.Width + wOff * wMulti, initPdfRectHeight,
								renderMaxWidth, renderingProperties, RectangleF.Empty, out pageIndex, 
								out lastRectangle, out rectangles);
						}
						catch (Exception ex)
						{
							// Any drawing failure is rethrown as HtmlToPdfException carrying only
							// the original message.
							throw new HtmlToPdfException(string.Format("Rendering engine internal error: {0}", ex.Message));
						}
					}
					finally
					{
						// Frees the bitmaps as soon as drawing ends. Entries are set to null so
						// the outer finally does not dispose them again.
						for (int i = 0; i < images.Length; i++)
						{
							if (images[i] != null)
							{
								images[i].Dispose();
								images[i] = null;
							}
						}
					}
				}
				else
				{
					// Zero strips is treated as a failed conversion. The outer finally still
					// disposes everything and releases the slot.
					throw new HtmlToPdfException("The url/html could not be rendered. No image created.");
				}

				// Assigned only after a successful draw, so a failed render leaves the previous
				// rectangles in place.
				pdfPageRectangles = rectangles;
			}
			finally
			{
				if (webPageImages != null)
				{
					for (int i = 0; i < webPageImages.Length; i++)
					{
						if (webPageImages[i] != null)
						{
							webPageImages[i].Dispose();
							webPageImages[i] = null;
						}
					}
				}
				if (webPageFormFields != null)
				{
					for (int i = 0; i < webPageFormFields.Length; i++)
					{
						if (webPageFormFields[i] != null)
						{
							webPageFormFields[i].Dispose();
							webPageFormFields[i] = null;
						}
					}
				}
				if (images != null)
				{
					for (int i = 0; i < images.Length; i++)
					{
						if (images[i] != null)
						{
							images[i].Dispose();
							images[i] = null;
						}
					}
				}
				// The slot is released only when it was actually acquired. Release errors are
				// swallowed so they cannot hide the render's own exception.
				if (!s)
				{
					try
					{
						HtmlToPdf.AcquireConversionSlot().Release();
					}
					catch
					{
					}
				}
			}

			// web elements mapping
			if (renderingProperties.WebPageInformation != null && renderingProperties.WebPageInformation.GetRecords() != null)
			{
				for (int i = 0; i < renderingProperties.WebPageInformation.GetRecords().Count; i++)
				{
					TextItem item = (TextItem)renderingProperties.WebPageInformation.GetRecords().GetByIndex(i);
					if (item.GetItems().Count != 0)
					{
						WebElementPdfRectangle[] elementRectangles = new WebElementPdfRectangle[item.GetItems().Count];
						for (int j = 0; j < item.GetItems().Count; j++)
						{
							elementRectangles[j] = new WebElementPdfRectangle((int)item.GetItems()[j], (RectangleF)item.GetMarkers()[j]);
						}
						WebElement element = new WebElement(item.GetText(), elementRectangles, item.GetLabel(), item.GetStyle(), item.GetFormat(), item.GetTooltip());
						webElementsMappingOptions.Result.AddElement(element);
					}
				}
			}

			logger.LogTrace("Rendering internal completed.");
			// Returns the page index and last rectangle reported by DrawImageSequence, so the next
			// element can continue below this one.
			return new PdfRenderingResult(pageIndex, lastRectangle);
        }

		/// <summary>
		/// The restricted engine returns the page as one PDF stream. Its pages are drawn as layout
		/// content onto this document's pages. Links, anchors and element positions are then
		/// rebuilt from the layout data, scaled into PDF coordinates and clipped to the page.
		/// </summary>
		private PdfRenderingResult RenderInternalNoDll(PdfCanvas canvas)
		{
			logger.LogTrace("Rendering internal started.");

			if (isStringHtml)
			{
				if (html == null)
				{
					throw new HtmlToPdfException("Trying to perform HTML conversion. No HTML content provided.");
				}
			}

			if (!isStringHtml)
			{
				if (externalUrl == null)
				{
					throw new HtmlToPdfException("Trying to perform HTML conversion. No url provided.");
				}
			}

			PdfPage pdfPage = canvas as PdfPage;
			PdfGraphics graphics = canvas.CurrentState;
			TextDrawOptions renderingProperties;
			renderingProperties = defaultRenderingProperties;

			PdfRenderContext document = null;
			if (pdfPage != null)
				document = pdfPage.Document.InternalDocument;

			RectangleF[] rectangles = null;
			RectangleF lastRectangle = RectangleF.Empty;
			float offsetX = x;
			float offsetY = y;

			// The size is truncated to int. Zero or negative values take the visible area left
			// after x or y. For example, a visible height of 842 with y of 700 gives 142.
			int availableWidth = (int)width;
			if (width <= 0)
				availableWidth = (int)(graphics.GetVisibleBounds().Width - x);
			int availableHeight = (int)height;
			if (height <= 0)
				availableHeight = (int)(graphics.GetVisibleBounds().Height - y);

			int firstPageIndex = 0;
			int pageIndex = -1;
			if (pdfPage != null)
			{
				PdfPageCollection pages = pdfPage.Document.Pages;
				int currentIndex = pages.IndexOf(pdfPage);
				// With 5 or fewer units of height left, the content moves to the next page, or to
				// a newly added page when this page is the last one. It then starts at the top
				// with the full visible height.
				if (availableHeight <= 5)
				{
					// not enough room left, continue on the next page
					canvas = currentIndex == pages.Count - 1 ? pdfPage.Document.AddPage() : pages[currentIndex + 1];
					pdfPage = canvas as PdfPage;
					graphics = canvas.CurrentState;
					renderingProperties = defaultRenderingProperties;
					document = pdfPage.Document.InternalDocument;
					offsetY = 0;
					availableHeight = (int)graphics.GetVisibleBounds().Height;
					currentIndex++;
				}
				pageIndex = currentIndex;
				firstPageIndex = currentIndex;
			}

			// Computed after any page move, so content pushed to a new page at offset 0 still
			// counts as dynamic when width and height are both -1. Dynamic mode lets the engine
			// choose its size (FitWidth and FitHeight of 0) and places all of its pages. Otherwise
			// only the first page is drawn.
			bool useDynamicSize = offsetY == 0 && width == -1 && height == -1;

			SetDefaultParamsBasedOnHtmlToPdfProperties(graphics);

			renderingProperties.DrawBackColor = true;
			renderingProperties.TextLinesTogether = textLinesTogether;
			renderingProperties.RenderWatermarksAndPageInfo = true;
			renderingProperties.ConvertingOption = TextBreakMode.Cropping;
			renderingProperties.KeepTextsTogether = keepTextsTogether;
			renderingProperties.KeepImagesTogether = keepImagesTogether;
			renderingProperties.EmbedFonts = embedFonts;
			renderingProperties.ExternalLinksEnabled = externalLinksEnabled;
			renderingProperties.InternalLinksEnabled = InternalLinksEnabled;
			renderingProperties.ImageZoom = imageZoom;
			renderingProperties.DrawBackground = DrawBackground;
			renderingProperties.ImageQuality = imageQuality;
			renderingProperties.ImageHeight = imageHeight;
			renderingProperties.DetectImageFormat = detectImageFormat;
			renderingProperties.RenderSelection = renderSelection;
			renderingProperties.FitPageWidth = fitPageWidth;
			renderingProperties.PageDisplayOptions = new RenderOptions4();
			renderingProperties.PageDisplayOptions.editable = DisplayHeaderOnEvenPages;
			renderingProperties.PageDisplayOptions.printable = DisplayHeaderOnOddPages;
			renderingProperties.PageDisplayOptions.scalable = DisplayFooterOnEvenPages;
			renderingProperties.PageDisplayOptions.resizable = DisplayFooterOnOddPages;

			if (pdfPage != null)
			{
				renderingProperties.PageDisplayOptions.visible = pdfPage.DisplayHeader;
				renderingProperties.PageDisplayOptions.selectable = pdfPage.DisplayFooter;
			}

			renderingProperties.PageDisplayOptions.exportable = adaptWebPageWidthToCssColumnWidth;
			renderingProperties.PageDisplayOptions.embed = displayCutText;
			renderingProperties.PageDisplayOptions.flatten = pageBreaksEnhancedAlgorithm;

			HtmlToImage img;
			img = new HtmlToImage(webPageWidth, WebPageHeight);
            img.LogFileName = LogFileName;
			img.SetLoggerFactory(loggerFactory);
			img.AvailableWidth = availableWidth;
			img.AvailableHeight = availableHeight;
			img.FitWidth = 1;
			img.FitHeight = 1;
			if (useDynamicSize)
			{
				img.FitWidth = 0;
				img.FitHeight = 0;
			}
            
			img.WebPageFixedSize = WebPageFixedSize;
			img.WebPageWidth = webPageWidth;
			img.WebPageHeight = webPageHeight;

			img.StartupMode = startupMode;
			img.StartupScript = startupScript;

            img.SetVisibleWebElement(VisibleWebElementID, visibleWebElementSelector);

			img.MinPageLoadTime = minLoadTime;
			img.MaxPageLoadTime = maxLoadTime;
			img.SecureProtocol = this.secureProtocol;
			img.ProxyOptions.HostName = proxyOptions.HostName;
			img.ProxyOptions.Username = proxyOptions.Username;
			img.ProxyOptions.Password = proxyOptions.Password;
			img.ProxyOptions.PortNumber = proxyOptions.PortNumber;
			img.ProxyOptions.Type = proxyOptions.Type;
			img.AdditionalParams.Cookies.Add(HttpCookies);
			img.AdditionalParams.Headers.Add(HttpHeaders);
			img.AdditionalParams.Posts.Add(HttpPostParameters);
			img.AdditionalParams.JavaScriptEnabled = javaScriptEnabled;
			img.AdditionalParams.PluginsEnabled = pluginsEnabled;
			img.AdditionalParams.AllowContentHeightResize = allowContentHeightResize;
			img.AdditionalParams.RenderPageOnTimeout = renderOnTimeout;
			img.AdditionalParams.ScaleImages = scaleImages;
			img.AdditionalParams.DenyLocalFileAccess = denyLocalFileAccess;
			img.AdditionalParams.CssMediaTypePrint = cssMediaType == HtmlToPdfCssMediaType.Print;
			img.AdditionalParams.ScriptsExecutionDelay = scriptsExecutionDelay;
			img.AdditionalParams.MaxIFrameHeight = maxIFrameHeight;
			img.AdditionalParams.Username = authenticationOptions.Username;
			img.AdditionalParams.Password = authenticationOptions.Password;
			img.AdditionalParams.LazyImagesEnabled = true;
			img.AdditionalParams.ForeignPageName = externalUrlBaseUrl;
			img.AdditionalParams.BookmarkOptions.CssSelectors = pdfBookmarkOptions.CssSelectors;
			img.AdditionalParams.MappingOptions.CssSelectors = webElementsMappingOptions.CssSelectors;
			img.AdditionalParams.HiddenElements.CssSelectors = hiddenWebElements.CssSelectors;

			if ((Rotated || Translated || Scaled))
			{
				renderingProperties.TextLinesTogether = false;
				renderingProperties.ImageBlocksTogether = true;
			}
						
			// Same slot bookkeeping as the WebKit path: a failed WaitOne means no Release later.
			bool s = false;

            try
            {
				HtmlToPdf.AcquireConversionSlot().WaitOne();
            }
            catch
            {
				s = true;
            }

			ImageHolder[] webPageImages;
			LayoutDocument webPageInformation;

			webPageImages = null;
			webPageInformation = null;
			string consoleLog = null;
			int pageCount = 1;
			try
			{
				if (isStringHtml)
				{
					webPageImages = img.GetWebPageImages(html, out webPageInformation, out consoleLog);
				}
				else
				{
					webPageImages = img.GetWebPageImages(externalUrl, externalUrlBaseUrl, externalUrlBaseUrl, out webPageInformation,
                        out consoleLog);
				}

				this.consoleLog = consoleLog;

				// Only a single returned stream is treated as a PDF to draw. With any other count
				// nothing is drawn, rectangles stays null, and pageCount stays 1.
				if (webPageImages.Length == 1)
				{
					MemoryStream ms = new MemoryStream();
					TextUtilities.CopyStream(webPageImages[0].GetStream(), ms);
					PdfRenderContext renderedDocument = new PdfRenderContext(ms);

					// Multiple pages are taken only when drawing on a page in dynamic mode.
					// Otherwise pageCount stays 1 and later passes ignore content from page 2
					// onward.
					if (pdfPage != null & useDynamicSize)
						pageCount = renderedDocument.GetPageTree().Count;

					rectangles = new RectangleF[pageCount];
					for (int i = 0; i < pageCount; i++)
					{
						// pageCount is above 1 only when pdfPage is non-null. Each further
						// rendered page goes onto the next existing page or a newly added one,
						// starting at the top.
						if (i > 0)
						{
							PdfPageCollection pages = pdfPage.Document.Pages;
							int currentIndex = pages.IndexOf(pdfPage);
							canvas = currentIndex == pages.Count - 1 ? pdfPage.Document.AddPage() : pages[currentIndex + 1];
							pdfPage = canvas as PdfPage;
							graphics = canvas.CurrentState;
							renderingProperties = defaultRenderingProperties;
							document = pdfPage.Document.InternalDocument;
							offsetY = 0;
							currentIndex++;
							pageIndex = currentIndex;
						}

						ContentBlock content = renderedDocument.GetPageTree()[i].GetContent();
						PointF pp = new PointF(offsetX, offsetY);
						// Draws the page content at its natural size, with no scaling. The
						// rectangle recorded matches that placement exactly.
						graphics.DrawLayoutSized(pp, content.GetSize(), content);
						rectangles[i] = new RectangleF(pp, content.GetSize());
					}
				}

				if (webPageInformation != null)
				{
					this.webPageInformation = new WebPageInformation();
					this.webPageInformation.Title = webPageInformation.GetFirstText();
					this.webPageInformation.Keywords = webPageInformation.GetSecondText();
					this.webPageInformation.Description = webPageInformation.GetThirdText();
				}
				// Points renderingProperties at the same layout object, so the later passes reach
				// the same entries through either name.
				renderingProperties.WebPageInformation = webPageInformation;
			}
			finally
			{
				if (webPageImages != null)
				{
					for (int i = 0; i < webPageImages.Length; i++)
					{
						if (webPageImages[i] != null)
						{
							webPageImages[i].Dispose();
							webPageImages[i] = null;
						}
					}
				}
				if (!s)
				{
					try
					{
						HtmlToPdf.AcquireConversionSlot().Release();
					}
					catch
					{
					}
				}
			}

			if (webPageInformation != null)
			{
				// Converts engine layout coordinates to PDF coordinates. Every bound below is
				// multiplied by it before offsets are added. For example, 500/1000 gives 0.5, so a
				// link at x = 200 lands at 100 + offsetX.
				float scale = (float)webPageInformation.GetWidthLimit() / (float)webPageInformation.GetOffsetX();

				bool linksNotAllowed = false;
				bool internalLinksNotAllowed = false;
				if (document != null)
				{
					// PDF/X-1a and PDF/A conformance suppress both external and internal links.
					linksNotAllowed = document.GetConformanceLevel() == PdfConformance2.Pdf_X_1a || document.GetConformanceLevel() == PdfConformance2.Pdf_A;
					internalLinksNotAllowed = document.GetConformanceLevel() == PdfConformance2.Pdf_X_1a || document.GetConformanceLevel() == PdfConformance2.Pdf_A;
				}

				// external links
				if (!linksNotAllowed && webPageInformation.GetItems() != null && renderingProperties.ExternalLinksEnabled)
				{
					// The clip is the client area of the canvas currently in use, which after a
					// multi-page draw is the last page.
					RectangleF clip = new RectangleF(0f, 0f, canvas.ClientRectangle.Width, canvas.ClientRectangle.Height);
					foreach (TextRegion3 link in renderingProperties.WebPageInformation.GetItems())
					{
						// GetIndex is a 1-based page number in the rendered document. Links on
						// pages that were not placed are skipped.
						if (link.GetIndex() > 0 && link.GetIndex() <= pageCount)
						{
							RectangleF bounds = link.GetBounds();
							double top = bounds.Y * scale + offsetY;
							double linkHeight = bounds.Height * scale;
							double left = bounds.X * scale + offsetX;
							double linkWidth = bounds.Width * scale;
							double clipTop = clip.Y;
							double clipHeight = clip.Height;
							double clipLeft = clip.X;
							double clipWidth = clip.Width;

							// A box overlaps the clip when its start lies inside, its end lies
							// inside, or it spans the whole clip. The same test is repeated for
							// each axis.
							bool verticalOverlap = (top >= clipTop && top <= clipTop + clipHeight) ||
								(top + linkHeight >= clipTop && top + linkHeight <= clipTop + clipHeight) ||
								(top < clipTop && top + linkHeight > clipTop + clipHeight);
							bool horizontalOverlap = (left >= clipLeft && left <= clipLeft + clipWidth) ||
								(left + linkWidth >= clipLeft && left + linkWidth <= clipLeft + clipWidth) ||
								(left < clipLeft && left + linkWidth > clipLeft + clipWidth);

							if (verticalOverlap && horizontalOverlap)
							{
								string url = link.GetText();

								double newTop = top;
								double newHeight = linkHeight;
								// Clips the box to the area. For example, with a clip height of
								// 842, top 800 and height 100, the overflow is 58 and the height
								// becomes 42. With top -30 and height 100, the box becomes top 0
								// and height 70.
								if (top >= clipTop && top <= clipTop + clipHeight)
								{
									double overflow = top + linkHeight - (clip.Y + clip.Height);
									newHeight = overflow > 0 ? linkHeight - overflow : linkHeight;
								}
								else if (top + linkHeight >= clipTop && top + linkHeight <= clipTop + clipHeight)
								{
									newTop = clipTop;
									newHeight = top + linkHeight - clipTop;
								}
								else
								{
									newTop = clipTop;
									newHeight = clipHeight;
								}

								double newLeft = left;
								double newWidth = linkWidth;
								if (left >= clipLeft && left <= clipLeft + clipWidth)
								{
									double overflow = left + linkWidth - (clipLeft + clipWidth);
									newWidth = overflow > 0 ? linkWidth - overflow : linkWidth;
								}
								else if (left + linkWidth >= clipLeft && left + linkWidth <= clipLeft + clipWidth)
								{
									newLeft = clipLeft;
									newWidth = left + linkWidth - newLeft;
								}
								else
								{
									newLeft = clipLeft;
									newWidth = clipWidth;
								}

								RectangleF linkRectangle = new RectangleF((float)newLeft, (float)newTop, (float)newWidth, (float)newHeight);
								// The target page is firstPageIndex plus the 0-based rendered
								// page. For example, starting on page index 2 with a link on
								// rendered page 3 gives index 4.
								int linkPage = link.GetIndex() - 1;
								if (pdfPage != null)
								{
									PdfPage2 page = document.GetPageTree()[firstPageIndex + linkPage];
									document.AddShape(page, linkRectangle, url);
								}
								else
								{
									// On a non-page canvas, graphics must be a DocumentLayout,
									// because the explicit cast throws otherwise. When its host is
									// not a DrawingElement, the link is dropped.
									DrawingElement element = ((DocumentLayout)graphics).Host() as DrawingElement;
									if (element != null)
									{
										element.GetTexts().Add(new PositionedText(linkRectangle, url));
									}
								}
							}
						}
					}
				}

				// Internal links, destinations and element mapping all need the document's page
				// tree, so they run only when drawing on a page.
				if (pdfPage != null)
				{
					// internal links
					if (!internalLinksNotAllowed && webPageInformation.GetLinkedEntries() != null && renderingProperties.InternalLinksEnabled)
					{
						RectangleF clip = new RectangleF(0f, 0f, canvas.ClientRectangle.Width, canvas.ClientRectangle.Height);
						for (int i = 0; i < renderingProperties.WebPageInformation.GetLinkedEntries().Count; i++)
						{
							PageLayout7 link = (PageLayout7)renderingProperties.WebPageInformation.GetLinkedEntries().GetByIndex(i);
							// Both the page holding the link and the page of its target must be
							// among the placed pages.
							if (link.GetPageNumber() > 0 && link.GetStyle().GetSortOrder() > 0 &&
								link.GetPageNumber() <= pageCount && link.GetStyle().GetSortOrder() <= pageCount)
							{
								RectangleF bounds = link.GetBounds();
								// Excluded regions are tested with the unscaled layout bounds,
								// before scale and offsets are applied.
								if (!renderingProperties.ExcludedRegions.Intersects((double)bounds.X, (double)bounds.Y, (double)bounds.Width, (double)bounds.Height))
								{
									double top = bounds.Y * scale + offsetY;
									double linkHeight = bounds.Height * scale;
									double left = bounds.X * scale + offsetX;
									double linkWidth = bounds.Width * scale;
									double clipTop = clip.Y;
									double clipHeight = clip.Height;
									double clipLeft = clip.X;
									double clipWidth = clip.Width;

									bool verticalOverlap = (top >= clipTop && top <= clipTop + clipHeight) ||
										(top + linkHeight >= clipTop && top + linkHeight <= clipTop + clipHeight) ||
										(top < clipTop && top + linkHeight > clipTop + clipHeight);
									bool horizontalOverlap = (left >= clipLeft && left <= clipLeft + clipWidth) ||
										(left + linkWidth >= clipLeft && left + linkWidth <= clipLeft + clipWidth) ||
										(left < clipLeft && left + linkWidth > clipLeft + clipWidth);

									if (verticalOverlap && horizontalOverlap)
									{
										double newTop = top;
										double newHeight = linkHeight;
										if (top >= clipTop && top <= clipTop + clipHeight)
										{
											double overflow = top + linkHeight - (clip.Y + clip.Height);
											newHeight = overflow > 0 ? linkHeight - overflow : linkHeight;
										}
										else if (top + linkHeight >= clipTop && top + linkHeight <= clipTop + clipHeight)
										{
											newTop = clipTop;
											newHeight = top + linkHeight - clipTop;
										}
										else
										{
											newTop = clipTop;
											newHeight = clipHeight;
										}

										double newLeft = left;
										double newWidth = linkWidth;
										if (left >= clipLeft && left <= clipLeft + clipWidth)
										{
											double overflow = left + linkWidth - (clipLeft + clipWidth);
											newWidth = overflow > 0 ? linkWidth - overflow : linkWidth;
										}
										else if (left + linkWidth >= clipLeft && left + linkWidth <= clipLeft + clipWidth)
										{
											newLeft = clipLeft;
											newWidth = left + linkWidth - newLeft;
										}
										else
										{
											newLeft = clipLeft;
											newWidth = clipWidth;
										}

										RectangleF linkRectangle = new RectangleF((float)newLeft, (float)newTop, (float)newWidth, (float)newHeight);
										int linkPage = link.GetPageNumber() - 1;
										// Annotations and items grow in step, so entry j holds one
										// clipped rectangle and the page index it sits on.
										link.GetAnnotations().Add(linkRectangle);
										link.GetItems().Add(firstPageIndex + linkPage);
									}
								}
							}
						}

						// link targets
						for (int i = 0; i < renderingProperties.WebPageInformation.GetFnmEntries().Count; i++)
						{
							PlacedText target = (PlacedText)renderingProperties.WebPageInformation.GetFnmEntries().GetByIndex(i);
							if (target.GetSortOrder() > 0 && target.GetSortOrder() <= pageCount)
							{
								RectangleF bounds = target.GetBounds();
								double top = bounds.Y * scale + offsetY;
								top = Math.Round(top, 3);
								double left = bounds.X * scale + offsetX;
								int targetPage = target.GetSortOrder() - 1;

								// Uses half-open bounds, so a target exactly on the clip's bottom
								// or right edge is not placed. Unplaced targets keep their
								// previous origin and anchor index.
								if (top >= clip.Y && top < clip.Y + clip.Height &&
									left >= clip.X && left < clip.X + clip.Width)
								{
									target.SetOrigin(new PointF((float)left, (float)top));
									target.SetAnchorIndex(firstPageIndex + targetPage);
								}
							}
						}

						// create the internal links
						for (int i = 0; i < webPageInformation.GetLinkedEntries().Count; i++)
						{
							PageLayout7 link = (PageLayout7)webPageInformation.GetLinkedEntries().GetByIndex(i);
							if (link.GetPageNumber() > 0 && link.GetStyle().GetSortOrder() > 0 &&
								link.GetPageNumber() <= pageCount && link.GetStyle().GetSortOrder() <= pageCount)
							{
								// Failures are swallowed per link and per rectangle, so one bad
								// entry does not stop the others.
								try
								{
									if (link.GetItems().Count > 0 && link.GetStyle().GetAnchorIndex() >= 0)
									{
										PointF origin = link.GetStyle().GetOrigin();
										PdfPage2 targetPage = document.GetPageTree()[link.GetStyle().GetAnchorIndex()];
										// One destination per link is created and shared by all of
										// that link's rectangles.
										ActionTarget destination = document.AddPathPointPair(targetPage, origin);
										for (int j = 0; j < link.GetItems().Count; j++)
										{
											RectangleF linkRectangle = (RectangleF)link.GetAnnotations()[j];
											PdfPage2 linkPage = document.GetPageTree()[(int)link.GetItems()[j]];
											try
											{
												document.AddTextBlock(linkPage, destination, linkRectangle);
											}
											catch
											{
											}
										}
									}
								}
								catch
								{
								}
							}
						}
					}

					// named destinations
					if (webPageInformation.GetGlyphs() != null)
					{
						// Each anchor on a placed page becomes a named destination at its scaled
						// position plus the offsets, under the anchor's own text.
						for (int i = 0; i < webPageInformation.GetGlyphs().Count; i++)
						{
							TextRegion2 anchor = (TextRegion2)webPageInformation.GetGlyphs().GetByIndex(i);
							if (anchor.GetPriority() > 0 && anchor.GetPriority() <= pageCount)
							{
								RectangleF bounds = anchor.GetBounds();
								float top = bounds.Y * scale + offsetY;
								float left = bounds.X * scale + offsetX;
								int anchorPage = anchor.GetPriority() - 1;
								PdfPage2 page = document.GetPageTree()[firstPageIndex + anchorPage];
								ActionTarget destination = document.AddPathPointPair(page, new PointF(left, top));
								document.AddNamedReference(anchor.GetText(), destination);
							}
						}
					}

					// web elements mapping
					if (webPageInformation.GetRecords() != null)
					{
						RectangleF clip = new RectangleF(0f, 0f, canvas.ClientRectangle.Width, canvas.ClientRectangle.Height);
						for (int i = 0; i < webPageInformation.GetRecords().Count; i++)
						{
							TextItem item = (TextItem)webPageInformation.GetRecords().GetByIndex(i);
							// GetAlignment serves as the element's 1-based page number. Elements
							// outside the placed pages are not mapped.
							if (item.GetAlignment() > 0 && item.GetAlignment() <= pageCount)
							{
								RectangleF bounds = item.GetBounds();
								double top = bounds.Y * scale + offsetY;
								double itemHeight = bounds.Height * scale;
								double left = bounds.X * scale + offsetX;
								double itemWidth = bounds.Width * scale;
								double clipTop = clip.Y;
								double clipHeight = clip.Height;
								double clipLeft = clip.X;
								double clipWidth = clip.Width;
								int itemPage = item.GetAlignment() - 1;

								bool verticalOverlap = (top >= clipTop && top <= clipTop + clipHeight) ||
									(top + itemHeight >= clipTop && top + itemHeight <= clipTop + clipHeight) ||
									(top < clipTop && top + itemHeight > clipTop + clipHeight);
								bool horizontalOverlap = (left >= clipLeft && left <= clipLeft + clipWidth) ||
									(left + itemWidth >= clipLeft && left + itemWidth <= clipLeft + clipWidth) ||
									(left < clipLeft && left + itemWidth > clipLeft + clipWidth);

								if (verticalOverlap && horizontalOverlap)
								{
									double newTop = top;
									double newHeight = itemHeight;
									if (top >= clipTop && top <= clipTop + clipHeight)
									{
										double overflow = top + itemHeight - (clip.Y + clip.Height);
										newHeight = overflow > 0 ? itemHeight - overflow : itemHeight;
									}
									else if (top + itemHeight >= clipTop && top + itemHeight <= clipTop + clipHeight)
									{
										newTop = clipTop;
										newHeight = top + itemHeight - clipTop;
									}
									else
									{
										newTop = clipTop;
										newHeight = clipHeight;
									}

									double newLeft = left;
									double newWidth = itemWidth;
									if (left >= clipLeft && left <= clipLeft + clipWidth)
									{
										double overflow = left + itemWidth - (clipLeft + clipWidth);
										newWidth = overflow > 0 ? itemWidth - overflow : itemWidth;
									}
									else if (left + itemWidth >= clipLeft && left + itemWidth <= clipLeft + clipWidth)
									{
										newLeft = clipLeft;
										newWidth = left + itemWidth - newLeft;
									}
									else
									{
										newLeft = clipLeft;
										newWidth = clipWidth;
									}

									RectangleF itemRectangle = new RectangleF((float)newLeft, (float)newTop, (float)newWidth, (float)newHeight);
									// Boxes that clip to zero or negative size are discarded, so
									// every mapped rectangle has area.
									if (itemRectangle.Height > 0 && itemRectangle.Width > 0)
									{
										item.GetItems().Add(firstPageIndex + itemPage);
										item.GetMarkers().Add(itemRectangle);
									}
								}
							}
						}

						// Builds public WebElement entries from the pairs collected above.
						// Elements with no visible rectangle are left out.
						for (int i = 0; i < webPageInformation.GetRecords().Count; i++)
						{
							TextItem item = (TextItem)webPageInformation.GetRecords().GetByIndex(i);
							if (item.GetItems().Count != 0)
							{
								WebElementPdfRectangle[] elementRectangles = new WebElementPdfRectangle[item.GetItems().Count];
								for (int j = 0; j < item.GetItems().Count; j++)
								{
									elementRectangles[j] = new WebElementPdfRectangle((int)item.GetItems()[j], (RectangleF)item.GetMarkers()[j]);
								}
								WebElement element = new WebElement(item.GetText(), elementRectangles, item.GetLabel(), item.GetStyle(), item.GetFormat(), item.GetTooltip());
								webElementsMappingOptions.Result.AddElement(element);
							}
						}
					}
				}
			}

			// Results are published only when a page received drawn content. lastRectangle is the
			// rectangle on the final page.
			if (pdfPage != null && rectangles != null)
			{
				lastRectangle = rectangles[rectangles.Length - 1];
				pdfPageRectangles = rectangles;
			}

			logger.LogTrace("Rendering internal completed.");
			return new PdfRenderingResult(pageIndex, lastRectangle);
		}

        /// <summary>
        /// Sends the conversion to the Blink engine through ApiRequestHelper and receives PDF bytes
        /// plus layout data. AnnotationLayout.LayoutBlocks then places those pages on the target,
        /// starting at the bounds computed by LayoutBounds.
        /// </summary>
        private PdfRenderingResult RenderWithBlink(PdfCanvas canvas)
        {
			logger.LogTrace("InternalWebKit started.");
			 
			if (isStringHtml)
			{
				if (html == null)
				{
					throw new HtmlToPdfException("Trying to perform HTML conversion. No HTML content provided.");
				}
			}
			
			if (!isStringHtml)
			{
				if (externalUrl == null)
				{
					throw new HtmlToPdfException("Trying to perform HTML conversion. No url provided.");
				}
			}
			
			// PageEnumerator wraps the canvas, and LayoutBounds.Create derives the drawing box
			// from x, y, width and height the same way for both browser engines.
			PageEnumerator pageContext = new PageEnumerator(canvas);
			LayoutBounds pdfSize = LayoutBounds.Create(pageContext, x, y, width, height);
			
			// Writes the field, so y stays 0 for later renders of this element. That also feeds
			// the dynamic width check below.
			if (pdfSize.ForceZeroMargin)
			{
				y = 0;
			}

			PdfGraphics graphics = pageContext.CurrentState;
			PdfRenderContext document = pageContext.Target;
			SetDefaultParamsBasedOnHtmlToPdfProperties(graphics);

			if (WebPageWidth <= 0)
				WebPageWidth = 1024;

			bool useDynamicWidth = (y == 0 && width == -1 && height == -1);

			ClientOptions options = new ClientOptions();
			// An empty Note marks dynamic mode. Otherwise a catalog string is sent.
			options.Note = useDynamicWidth ? string.Empty : MessageCatalog.Decode(-75684756);
			// Uses the same condition that makes CheckDisplayTableCell throw on the WebKit paths.
			// Here it is passed to the engine instead.
			options.Verbose = (tagged || (document != null && document.GetEmbedsFiles())) && !graphics.IsDisposedState();
			options.Trim = GlobalProperties.ForceDenyLocalFileAccess || denyLocalFileAccess;
			// The load time limits travel in the options' Width and Height members.
			options.Width = MinPageLoadTime;
			options.Height = MaxPageLoadTime;
			options.Host = BlinkEnginePath;
			options.Username = BlinkEngineTemporaryFilesPath;
			options.ImageSize = new Size(WebPageWidth, WebPageHeight);
			options.UseCache = WebPageFixedSize;
			options.AllowZoom = CssMediaType != HtmlToPdfCssMediaType.Screen;
			options.Comment = string.Empty;
			options.Header = visibleWebElementSelector;
			options.Validate = JavaScriptEnabled;
			options.EnableDebug = false;
			options.Compress = WebGlEnabled;
			// Carries the PDF box size computed by LayoutBounds, not the web page size, which goes
			// in ImageSize.
			options.ScaleFactor = new SizeF((float)pdfSize.Width, (float)pdfSize.Height);
			options.Normalize = LazyImagesLoadingEnabled;
			options.BatchSize = LazyImagesLoadingDelay;
			options.TimeoutMs = BlinkEngineLaunchTimeout;
			options.MaxRetries = BlinkEngineLaunchMaxTries;
			options.RetryDelayMs = BlinkMaxThreadPoolWorkers;
			options.Tags = ClickElementsSelectors;
			options.QueueLimit = ClickElementsDelayBefore;
			options.MaxItems = ClickElementsDelayAfter;
			options.Aliases = HiddenWebElements.CssSelectors;
			options.Excludes = PdfBookmarkOptions.CssSelectors;
			options.Title = StartupScript;
			options.Subtitle = PostLoadingScript;
			options.PoolSize = PostLoadingScriptDelayAfter;
			options.Footer = CustomCSS;
			options.Pretty = StartupMode == HtmlToPdfStartupMode.Manual;
			if (LoginOptions != null)
			{
				options.Prefix = LoginOptions.LoginPage;
				options.Suffix = LoginOptions.UsernameFieldSelector;
				options.Separator = LoginOptions.PasswordFieldSelector;
				options.Culture = LoginOptions.SubmitButtonSelector;
				options.TimeZone = LoginOptions.Username;
				options.Encoding = LoginOptions.Password;
				options.Retries = LoginOptions.DelayBefore;
				options.Offset = LoginOptions.DelayAfter;
			}
			options.Password = ExternalBrowserEndpoint;
			options.KeepAlive = DrawBackground;
			options.Locale = ProxyOptions.HostName;
			options.Level = ProxyOptions.PortNumber;
			options.Scheme = ProxyOptions.Username;
			options.Realm = ProxyOptions.Password;
			options.Headers = HttpCookies;
			options.Cookies = HttpHeaders;
			options.QueryParams = HttpPostParameters;
			options.Referrer = Authentication.Username;
			options.UserAgent = Authentication.Password;
			options.UseProxy = AllowContentHeightResize;
			// The slot is not waited on here. The gate object itself goes with the request.
			options.ConcurrencyGate = HtmlToPdf.AcquireConversionSlot();
			// Engine messages go to this element's logger at trace level.
			options.LogSink = new LogSink(LogEngineMessage);

			WebPageRenderer renderer = new WebPageRenderer(loggerFactory, false);
			// Must run before SendRequest, which performs the conversion with the same options and
			// renderer.
			ApiRequestHelper.WriteRequest(options, renderer);

			LayoutDocument layout;
			string log;
			byte[] pdf = ApiRequestHelper.SendRequest(options, renderer, isStringHtml, html, externalUrl, externalUrlBaseUrl, out layout, out log);
			consoleLog = log;

			RegionSet regions;
			try
			{
				PdfRenderContext renderedDocument = new PdfRenderContext(new MemoryStream(pdf));
				ElementOptions elementOptions = new ElementOptions();
				elementOptions.Left = pdfSize.X;
				elementOptions.Top = pdfSize.Y;
				elementOptions.Columns = pdfSize.Width;
				// New pages are created only when drawing on a page in dynamic mode.
				elementOptions.CreatePages = pageContext.CurrentPage != null & useDynamicWidth;
				elementOptions.ExternalLinksEnabled = ExternalLinksEnabled;
				// True whenever bookmark selectors were supplied.
				elementOptions.IsItalic = PdfBookmarkOptions.CssSelectors != null && PdfBookmarkOptions.CssSelectors.Length != 0;
				// These values are read from the renderer after SendRequest, so they reflect the
				// finished conversion.
				elementOptions.FixedHeight = renderer.CanRenderImage();
				elementOptions.MinimumValue = renderer.GetHeightInPoints();
				elementOptions.Indices = renderer.GetPageIndices();
				elementOptions.Title = MessageCatalog.Decode(-75726991);
				regions = AnnotationLayout.LayoutBlocks(renderedDocument, pageContext, elementOptions);

				if (layout != null)
				{
					this.webPageInformation = new WebPageInformation();
					this.webPageInformation.Title = layout.GetFirstText();
					this.webPageInformation.Keywords = layout.GetSecondText();
					this.webPageInformation.Description = layout.GetThirdText();
				}
			}
			catch (Exception ex)
			{
				// The rethrown exception keeps only the message. The original type and stack trace
				// are lost.
				throw new Exception(ex.Message);
			}

			RectangleF lastRectangle = RectangleF.Empty;
			if (pageContext.CurrentPage != null && regions.PageRectangles != null)
			{
				lastRectangle = regions.PageRectangles[regions.PageRectangles.Length - 1];
				pdfPageRectangles = regions.PageRectangles;
			}

			logger.LogTrace(MessageCatalog.Decode(-75909082));
            // PageIndex comes from pageContext after layout, so it points at the last page used.
            return new PdfRenderingResult(pageContext.PageIndex, lastRectangle);
        }
    
		/// <summary>
		/// Same flow as the Blink path through RequestBuilder, with managed content trimming added.
		/// When content starts partway down a page or would overflow it, the engine renders at full
		/// page height. The layout step is told how much height to skip and whether to add pages.
		/// </summary>
		private PdfRenderingResult RenderWithChromium(PdfCanvas canvas)
        {
			logger.LogTrace("RenderWithChromium started.");
			 
			if (isStringHtml)
			{
				if (html == null)
				{
					throw new HtmlToPdfException("Trying to perform HTML conversion. No HTML content provided.");
				}
			}
			
			if (!isStringHtml)
			{
				if (externalUrl == null)
				{
					throw new HtmlToPdfException("Trying to perform HTML conversion. No url provided.");
				}
			}

			PageEnumerator pageContext = new PageEnumerator(canvas);
			LayoutBounds pdfSize = LayoutBounds.Create(pageContext, x, y, width, height);

			if (pdfSize.ForceZeroMargin)
			{
				y = 0;
			}

			PdfGraphics graphics = pageContext.CurrentState;
			PdfRenderContext document = pageContext.Target;
			bool hasPage = pageContext.CurrentPage != null;
			int viewportHeight = pdfSize.Height;
			SetDefaultParamsBasedOnHtmlToPdfProperties(graphics);

			if (WebPageWidth <= 0)
				WebPageWidth = 1024;

			bool useDynamicWidth = (y == 0 && width == -1 && height == -1);
			// A fixed web page size with a positive height disables trimming.
			bool fixedHeight = WebPageFixedSize && WebPageHeight > 0;
			bool trimming = ManagedContentTrimming;

			// True when an explicit height does not fit below pdfSize.Y, with a 0.5 tolerance. For
			// example, a visible height of 842, a top of 100 and a height of 800 give 800 > 742.5,
			// which is true.
			bool heightExceedsPage;
			if (trimming && hasPage && !fixedHeight && height > 0)
				heightExceedsPage = height > graphics.GetVisibleBounds().Height - pdfSize.Y + 0.5f;
			else
				heightExceedsPage = false;

			// The requested height is kept only when it overflows the page. It is passed to layout
			// as LineSpacing.
			float trimmedHeight = heightExceedsPage ? height : 0f;
			// Trimming applies when it is enabled, a page is present, the height is not fixed, and
			// the height is either automatic or overflows the page.
			bool trimContent = trimming && hasPage && !fixedHeight && (height <= 0 || heightExceedsPage);
			// Pages may be added for trimmed content as well as in dynamic mode.
			bool addPages = hasPage && (trimContent || useDynamicWidth);

			int skippedHeight = 0;
			// When trimming starts partway down the page, the first viewport height is recorded as
			// skipped and the engine renders at full page height. For example, a remaining height
			// of 500 on an 842 page gives a skipped height of 500 and a viewport of 842.
			if (trimContent && pdfSize.Y > 0)
			{
				skippedHeight = viewportHeight;
				viewportHeight = (int)graphics.GetVisibleBounds().Height;
			}

			ClientOptions options = new ClientOptions();
			options.DefaultName = MessageCatalog.Decode(-75755816);
			options.Note = addPages ? string.Empty : MessageCatalog.Decode(-75684756);
			options.Persistent = trimming;
			// Async is set only in Ink trimming mode.
			options.Async = trimming && this.ManagedContentTrimmingMode == SelectPdf.ManagedContentTrimmingMode.Ink;
			options.Priority = skippedHeight;
			options.Verbose = (tagged || (document != null && document.GetEmbedsFiles())) && !graphics.IsDisposedState();
			options.Normalize = LazyImagesLoadingEnabled;
			options.BatchSize = LazyImagesLoadingDelay;
			options.Compress = WebGlEnabled;
			options.EnableDebug = false;
			options.Comment = string.Empty;
			options.Header = visibleWebElementSelector;
			options.Trim = GlobalProperties.ForceDenyLocalFileAccess || denyLocalFileAccess;
			options.Width = MinPageLoadTime;
			options.Height = MaxPageLoadTime;
			options.Secure = renderOnTimeout;
			options.Limit = MaxConversionTime;
			options.Host = CefEnginePath;
			options.Username = CefEngineTemporaryFilesPath;
			options.ImageSize = new Size(WebPageWidth, WebPageHeight);
			options.UseCache = WebPageFixedSize;
			options.AllowZoom = CssMediaType != HtmlToPdfCssMediaType.Screen;
			options.Validate = JavaScriptEnabled;
			options.ScaleFactor = new SizeF((float)pdfSize.Width, (float)viewportHeight);
			options.Tags = ClickElementsSelectors;
			options.QueueLimit = ClickElementsDelayBefore;
			options.MaxItems = ClickElementsDelayAfter;
			options.Aliases = HiddenWebElements.CssSelectors;
			options.Excludes = PdfBookmarkOptions.CssSelectors;
			options.Title = StartupScript;
			options.Subtitle = PostLoadingScript;
			options.PoolSize = PostLoadingScriptDelayAfter;
			options.Footer = CustomCSS;
			options.Pretty = StartupMode == HtmlToPdfStartupMode.Manual;
			options.KeepAlive = DrawBackground;
			options.Locale = ProxyOptions.HostName;
			options.Level = ProxyOptions.PortNumber;
			options.Scheme = ProxyOptions.Username;
			options.Realm = ProxyOptions.Password;
			options.Headers = HttpCookies;
			options.Cookies = HttpHeaders;
			options.QueryParams = HttpPostParameters;
			options.Referrer = Authentication.Username;
			options.UserAgent = Authentication.Password;
			
			// Without LoginOptions, the login members of the options are left at their defaults.
			if (LoginOptions != null)
			{
				options.Prefix = LoginOptions.LoginPage;
				options.Suffix = LoginOptions.UsernameFieldSelector;
				options.Separator = LoginOptions.PasswordFieldSelector;
				options.Culture = LoginOptions.SubmitButtonSelector;
				options.TimeZone = LoginOptions.Username;
				options.Encoding = LoginOptions.Password;
				options.Retries = LoginOptions.DelayBefore;
				options.Offset = LoginOptions.DelayAfter;
			}

			options.UseProxy = AllowContentHeightResize;
			options.Mode = LogFileName;
			options.ConcurrencyGate = HtmlToPdf.AcquireConversionSlot();
			options.LogSink = new LogSink(LogBrowserMessage);

			HtmlRenderer renderer = new HtmlRenderer();
			RequestBuilder.SerializeSettings(options, renderer);
			// Normalises the value the renderer holds after SerializeSettings filled it.
			renderer.Author(ArgumentHelper.Normalize(renderer.Author()));

			LayoutDocument layout;
			string log;
			byte[] pdf = RequestBuilder.ExecuteRequest(options, renderer, isStringHtml, html, externalUrl, externalUrlBaseUrl, out layout, out log);
			consoleLog = log;

			RegionSet regions;
			try
			{
				PdfRenderContext renderedDocument = new PdfRenderContext(new MemoryStream(pdf));
				bool ready = renderer.CheckReady();
				// When the renderer is not ready after a trimmed render, the skipped height is
				// handed to layout and page creation is turned off.
				bool skipTrimmed = !ready && skippedHeight > 0;

				ElementOptions elementOptions = new ElementOptions();
				elementOptions.Left = pdfSize.X;
				elementOptions.Top = pdfSize.Y;
				elementOptions.Columns = pdfSize.Width;
				elementOptions.CreatePages = addPages && !skipTrimmed;
				elementOptions.ExternalLinksEnabled = ExternalLinksEnabled;
				elementOptions.IsItalic = PdfBookmarkOptions.CssSelectors != null && PdfBookmarkOptions.CssSelectors.Length != 0;
				elementOptions.IsUnderlined = true;
				// When the renderer is not ready, 0 replaces the scale here and in Spacing.
				elementOptions.AnchorPosition = PageLayoutHelper.FindAnchorPosition(renderedDocument, renderer.Range(), renderer.IsLoaded(), ready ? (float)renderer.Scale() : 0f);
				elementOptions.AllowContentHeightResize = AllowContentHeightResize;
				elementOptions.Spacing = ready ? (float)renderer.Scale() : 0f;
				elementOptions.LineSpacing = trimmedHeight;
				elementOptions.SkippedHeight = skipTrimmed ? skippedHeight : 0;
				elementOptions.FixedHeight = renderer.IsFixedHeightEnabled();
				elementOptions.MinimumValue = renderer.GetScaledHeight();
				elementOptions.MarginTop = renderer.MarginTop();
				elementOptions.MarginRight = renderer.MarginRight();
				elementOptions.Indices = renderer.SplitPages();
				elementOptions.Title = MessageCatalog.Decode(-75755785);
				regions = AnnotationLayout.LayoutBlocks(renderedDocument, pageContext, elementOptions);

				if (layout != null)
				{
					this.webPageInformation = new WebPageInformation();
					this.webPageInformation.Title = layout.GetFirstText();
					this.webPageInformation.Keywords = layout.GetSecondText();
					this.webPageInformation.Description = layout.GetThirdText();
				}
			}
			catch (Exception ex)
			{
				// As with Blink, only the message of a layout failure survives the rethrow.
				throw new Exception(ex.Message);
			}

			RectangleF lastRectangle = RectangleF.Empty;
			// Publishes page rectangles only when drawing on a page. The last one becomes the
			// rectangle the next element continues from.
			if (hasPage && regions.PageRectangles != null)
			{
				lastRectangle = regions.PageRectangles[regions.PageRectangles.Length - 1];
				pdfPageRectangles = regions.PageRectangles;
			}

			logger.LogTrace(MessageCatalog.Decode(-75908729));
			return new PdfRenderingResult(pageContext.PageIndex, lastRectangle);
        }

		/// <summary>
		/// Log sink for the Blink engine.
		/// </summary>
		private void LogEngineMessage(string message)
		{
			logger.LogTrace(message);
		}

		/// <summary>
		/// Log sink for the Chromium engine. It writes to the same logger at trace level.
		/// </summary>
		private void LogBrowserMessage(string message)
		{
			logger.LogTrace(message);
		}
	}
}
