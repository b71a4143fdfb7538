/*
 * Places a rendered web page or HTML string into a rectangle of a PDF page, picking one of four
 * rendering routes when the element is bound. The public properties only store settings;
 * BindElement reads them at render time and copies them into the chosen engine's inputs. The two
 * WebKit routes turn the page into images or a one-page PDF and draw the result directly. The
 * Blink and Chromium routes build a ClientOptions through CreateClientOptions and GetLayoutBounds,
 * send a request, and lay out the returned PDF bytes with AnnotationLayout. Every route stores the
 * page's console text in consoleLog, and a width or height of zero or less means "use the rest of
 * the visible area from the origin".
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using Microsoft.Extensions.Logging;


namespace SelectPdf
{

	/// <summary>
	/// Section element whose content comes from either a URL or an HTML string; which one is fixed
	/// by the private constructor that built it and recorded in isHtmlInput.
	/// </summary>
	public class PdfHtmlSection : global::SelectPdf.PdfSectionElement
	{
		/// <summary>
		/// Left edge of the section in page coordinates. It is also subtracted from the visible
		/// width when no target width is given.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal float OriginX;

		/// <summary>
		/// Top edge of the section. It is subtracted from the visible height when the target height
		/// is zero or less.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal float OriginY;

		/// <summary>
		/// Width of the target area; zero or less means the remaining visible width. Example:
		/// visible width 595 and OriginX 50 give 545.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal float TargetWidth = -1f;

		/// <summary>
		/// Height of the target area. In the plain WebKit route a value of zero or less turns off
		/// height fitting and passes -1 as the height limit. The other routes replace it with the
		/// remaining visible height.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal float TargetHeight = -1f;
		/// <summary>
		/// Browser viewport width in pixels. Blink and Chromium reset it to 1024 through
		/// WebPageWidth when it is zero or less.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal int ViewportWidth = 1024;

		/// <summary>
		/// Browser viewport height in pixels, 0 by default. It is passed unchanged to HtmlToImage
		/// and to ClientOptions.ImageSize.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal int ViewportHeight;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal bool FixedPageSize;

		/// <summary>
		/// HTML source used when isHtmlInput is true. Every route throws HtmlToPdfException if it
		/// is null in that mode.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal string HtmlContent;

		/// <summary>
		/// Address used when isHtmlInput is false. Every route throws if it is null in that mode.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal string PageUrl;

		/// <summary>
		/// Base address for resolving relative links. The WebKit routes pass it only for URL input,
		/// as both of the two matching Render arguments; Blink and Chromium pass it in both modes.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal string BaseUrl;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool keepImagesTogether;
		/// <summary>
		/// True for the HTML-string constructor and false for the URL constructor. It selects which
		/// Render overload or request arguments are used.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal bool isHtmlInput = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool keepTextsTogether = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool javaScriptEnabled = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool pluginsEnabled = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool allowContentHeightResize = true;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool renderPageOnTimeout;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool scaleImages;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool denyLocalFileAccess;

		/// <summary>
		/// Tolerance copied into the WebKit settings as ScaleTolerance.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float scaleTolerance = 0.1f;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfCssMediaType cssMediaType;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int renderDelay;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool externalLinksEnabled = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool internalLinksEnabled = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool embedFonts;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfPageFitMode autoFitWidth = HtmlToPdfPageFitMode.ShrinkOnly;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfPageFitMode autoFitHeight;

		/// <summary>
		/// Copied into the WebKit render context through Configure(float).
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float scaleAdjustment;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool drawBackground = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfAuthenticationOptions authentication;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int qualityLevel = 100;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int compressionLevel = 75;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool imageSmoothing = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool textSmoothing = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int minPageLoadTime;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int maxPageLoadTime = 60;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private SecureProtocol secureProtocol;

		/// <summary>
		/// Stored inverted: DisplayCutText returns its negation. The WebKit routes copy it into
		/// RenderOptions.exportable.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool cutTextHidden = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool embedContent;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool flattenContent;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool advancedRendering;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool tagged;

		/// <summary>
		/// Created once per instance and exposed read-only. The WebKit routes copy its entries,
		/// while CreateClientOptions hands over the collection itself.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private NameValueCollection httpHeaders;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private NameValueCollection httpCookies;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private NameValueCollection httpPostParameters;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfProxyOptions proxyOptions;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string visibleWebElementId;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string visibleWebElementSelector;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfStartupMode startupMode;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string startupScript = string.Empty;

		/// <summary>
		/// Its CssSelectors reach only the Blink and Chromium routes, through CreateClientOptions.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HiddenWebElements hiddenWebElements = new HiddenWebElements();

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string logFileName;

		/// <summary>
		/// Replaced by SetLoggerFactory. LogFileName adds providers to whichever factory is current
		/// at that moment.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ILoggerFactory loggerFactory;

		/// <summary>
		/// Always created from loggerFactory, so it must be rebuilt whenever the factory changes.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ILogger logger;

		/// <summary>
		/// Overwritten with the engine's console text by each render. It stays empty until a render
		/// runs.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string consoleLog = string.Empty;
		/// <summary>
		/// Read by the Chromium route only, as ClientOptions.Limit.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int maxConversionTime = 60;
		/// <summary>
		/// Default engine. BindElement sends WebKit to the restricted route instead when
		/// GlobalProperties reports that route available.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private RenderingEngine renderingEngine = RenderingEngine.WebKit;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool managedContentTrimming = true;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ManagedContentTrimmingMode managedContentTrimmingMode = ManagedContentTrimmingMode.Ink;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool lazyImagesLoadingEnabled = true;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int lazyImagesLoadingDelay = 50;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool webGlEnabled;
		/// <summary>
		/// The Blink launch fields are copied into ClientOptions by RenderWithBlink;
		/// blinkMaxThreadPoolWorkers goes into RetryDelayMs.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int blinkEngineLaunchTimeout = 5000;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int blinkEngineLaunchMaxTries = 5;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int blinkMaxThreadPoolWorkers = 1000;
		/// <summary>
		/// Starts as an empty array rather than null, so CreateClientOptions passes an empty
		/// selector list by default.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string[] clickElementsSelectors = new string[0];
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int clickElementsDelayBefore = 20;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int clickElementsDelayAfter = 200;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string postLoadingScript;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int postLoadingScriptDelayAfter = 20;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string customCss;
		/// <summary>
		/// Created by default. The Blink and Chromium routes skip the login fields when it is null.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private LoginOptions loginOptions = new LoginOptions();
		/// <summary>
		/// Passed by RenderWithBlink as ClientOptions.Password.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string externalBrowserEndpoint;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string blinkEnginePath;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string blinkEngineTemporaryFilesPath;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string cefEnginePath;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string cefEngineTemporaryFilesPath;

		/// <summary>
		/// Builds a URL-input section. HtmlContent stays null and isHtmlInput becomes false, so
		/// rendering reads PageUrl and BaseUrl. Each instance gets its own collections, proxy and
		/// authentication objects, and a fresh LoggerFactory.
		/// </summary>
		private PdfHtmlSection(float x, float y, float width, float height, string url, string baseUrl, int webPageWidth, int webPageHeight)
		{
			this.authentication = new HtmlToPdfAuthenticationOptions();
			this.ViewportWidth = webPageWidth;
			this.ViewportHeight = webPageHeight;
			this.OriginX = x;
			this.OriginY = y;
			this.TargetWidth = width;
			this.TargetHeight = height;
			this.PageUrl = url;
			this.BaseUrl = baseUrl;
			this.isHtmlInput = false;
			this.httpCookies = new NameValueCollection();
			this.httpHeaders = new NameValueCollection();
			this.httpPostParameters = new NameValueCollection();
			this.proxyOptions = new HtmlToPdfProxyOptions();
			this.logFileName = null;
			this.loggerFactory = new LoggerFactory();
			this.logger = LoggerFactoryExtensions.CreateLogger<PdfHtmlSection>(this.loggerFactory);
		}

		/// <summary>
		/// Builds an HTML-input section. PageUrl and BaseUrl stay null and isHtmlInput is true. The
		/// rest of the setup matches the URL constructor.
		/// </summary>
		private PdfHtmlSection(float x, float y, float width, float height, string html, int webPageWidth, int webPageHeight)
		{
			this.authentication = new HtmlToPdfAuthenticationOptions();
			this.ViewportWidth = webPageWidth;
			this.ViewportHeight = webPageHeight;
			this.OriginX = x;
			this.OriginY = y;
			this.TargetWidth = width;
			this.TargetHeight = height;
			this.HtmlContent = html;
			this.isHtmlInput = true;
			this.httpCookies = new NameValueCollection();
			this.httpHeaders = new NameValueCollection();
			this.httpPostParameters = new NameValueCollection();
			this.proxyOptions = new HtmlToPdfProxyOptions();
			this.logFileName = null;
			this.loggerFactory = new LoggerFactory();
			this.logger = LoggerFactoryExtensions.CreateLogger<PdfHtmlSection>(this.loggerFactory);
		}

		public int WebPageWidth
		{
			get
			{
				return this.ViewportWidth;
			}
			set
			{
				this.ViewportWidth = value;
			}
		}

		public int WebPageHeight
		{
			get
			{
				return this.ViewportHeight;
			}
			set
			{
				this.ViewportHeight = value;
			}
		}

		public bool WebPageFixedSize
		{
			get
			{
				return this.FixedPageSize;
			}
			set
			{
				this.FixedPageSize = value;
			}
		}

		/// <summary>
		/// Setting an id also replaces the selector with StringUtil.ToIdSelector(value), so the id
		/// and the selector stay in step.
		/// </summary>
		public string VisibleWebElementId
		{
			get
			{
				return this.visibleWebElementId;
			}
			set
			{
				this.visibleWebElementId = value;
				// Overwrites any selector set earlier; whichever of the two properties is set last
				// wins.
				this.visibleWebElementSelector = StringUtil.ToIdSelector(value);
			}
		}

		/// <summary>
		/// Setting a selector clears the id. The WebKit routes then receive a null id with this
		/// selector, and CreateClientOptions sends only the selector.
		/// </summary>
		public string VisibleWebElementSelector
		{
			get
			{
				return this.visibleWebElementSelector;
			}
			set
			{
				this.visibleWebElementSelector = value;
				this.visibleWebElementId = null;
			}
		}

		/// <summary>
		/// Manual mode sets ClientOptions.Pretty for Blink and Chromium; the WebKit routes copy the
		/// value directly.
		/// </summary>
		public HtmlToPdfStartupMode StartupMode
		{
			get
			{
				return this.startupMode;
			}
			set
			{
				this.startupMode = value;
			}
		}

		public string StartupScript
		{
			get
			{
				return this.startupScript;
			}
			set
			{
				this.startupScript = value;
			}
		}

		public bool KeepTextsTogether
		{
			get
			{
				return this.keepTextsTogether;
			}
			set
			{
				this.keepTextsTogether = value;
			}
		}

		public bool KeepImagesTogether
		{
			get
			{
				return this.keepImagesTogether;
			}
			set
			{
				this.keepImagesTogether = value;
			}
		}

		public HtmlToPdfPageFitMode AutoFitWidth
		{
			get
			{
				return this.autoFitWidth;
			}
			set
			{
				this.autoFitWidth = value;
			}
		}

		public HtmlToPdfPageFitMode AutoFitHeight
		{
			get
			{
				return this.autoFitHeight;
			}
			set
			{
				this.autoFitHeight = value;
			}
		}

		public bool DrawBackground
		{
			get
			{
				return this.drawBackground;
			}
			set
			{
				this.drawBackground = value;
			}
		}

		public bool JavaScriptEnabled
		{
			get
			{
				return this.javaScriptEnabled;
			}
			set
			{
				this.javaScriptEnabled = value;
			}
		}

		public bool PluginsEnabled
		{
			get
			{
				return this.pluginsEnabled;
			}
			set
			{
				this.pluginsEnabled = value;
			}
		}

		/// <summary>
		/// The WebKit routes use print media only for Print. CreateClientOptions sets AllowZoom for
		/// every value other than Screen.
		/// </summary>
		public HtmlToPdfCssMediaType CssMediaType
		{
			get
			{
				return this.cssMediaType;
			}
			set
			{
				this.cssMediaType = value;
			}
		}

		public bool EmbedFonts
		{
			get
			{
				return this.embedFonts;
			}
			set
			{
				this.embedFonts = value;
			}
		}

		/// <summary>
		/// Copied to HtmlToImage for WebKit and into ClientOptions.Width for Blink and Chromium.
		/// </summary>
		public int MinPageLoadTime
		{
			get
			{
				return this.minPageLoadTime;
			}
			set
			{
				this.minPageLoadTime = value;
			}
		}

		/// <summary>
		/// Copied to HtmlToImage for WebKit and into ClientOptions.Height for Blink and Chromium.
		/// </summary>
		public int MaxPageLoadTime
		{
			get
			{
				return this.maxPageLoadTime;
			}
			set
			{
				this.maxPageLoadTime = value;
			}
		}

		public int MaxConversionTime
		{
			get
			{
				return this.maxConversionTime;
			}
			set
			{
				this.maxConversionTime = value;
			}
		}

		public SecureProtocol SecureProtocol
		{
			get
			{
				return this.secureProtocol;
			}
			set
			{
				this.secureProtocol = value;
			}
		}

		/// <summary>
		/// Read-only reference; callers add cookies to this collection before binding.
		/// </summary>
		public NameValueCollection HttpCookies
		{
			get
			{
				return this.httpCookies;
			}
		}

		public NameValueCollection HttpHeaders
		{
			get
			{
				return this.httpHeaders;
			}
		}

		public NameValueCollection HttpPostParameters
		{
			get
			{
				return this.httpPostParameters;
			}
		}

		public HtmlToPdfProxyOptions ProxyOptions
		{
			get
			{
				return this.proxyOptions;
			}
		}

		public bool ExternalLinksEnabled
		{
			get
			{
				return this.externalLinksEnabled;
			}
			set
			{
				this.externalLinksEnabled = value;
			}
		}

		public bool InternalLinksEnabled
		{
			get
			{
				return this.internalLinksEnabled;
			}
			set
			{
				this.internalLinksEnabled = value;
			}
		}

		/// <summary>
		/// Username and password go to the WebKit settings, or to ClientOptions Referrer and
		/// UserAgent for Blink and Chromium.
		/// </summary>
		public HtmlToPdfAuthenticationOptions Authentication
		{
			get
			{
				return this.authentication;
			}
		}

		public bool RenderPageOnTimeout
		{
			get
			{
				return this.renderPageOnTimeout;
			}
			set
			{
				this.renderPageOnTimeout = value;
			}
		}

		public bool ScaleImages
		{
			get
			{
				return this.scaleImages;
			}
			set
			{
				this.scaleImages = value;
			}
		}

		public bool DenyLocalFileAccess
		{
			get
			{
				return this.denyLocalFileAccess;
			}
			set
			{
				this.denyLocalFileAccess = value;
			}
		}

		/// <summary>
		/// Inverse view of cutTextHidden: true here means the field is false.
		/// </summary>
		public bool DisplayCutText
		{
			get
			{
				return !this.cutTextHidden;
			}
			set
			{
				this.cutTextHidden = !value;
			}
		}

		public HiddenWebElements HiddenWebElements
		{
			get
			{
				return this.hiddenWebElements;
			}
		}

		public RenderingEngine RenderingEngine
		{
			get
			{
				return this.renderingEngine;
			}
			set
			{
				this.renderingEngine = value;
			}
		}

		public bool Tagged
		{
			get
			{
				return this.tagged;
			}
			set
			{
				this.tagged = value;
			}
		}

		/// <summary>
		/// A null factory is replaced by a new LoggerFactory, so the logger is never built from
		/// null. Any provider added earlier by LogFileName stays with the old factory.
		/// </summary>
		internal void SetLoggerFactory(ILoggerFactory factory)
		{
			this.loggerFactory = ((factory == null) ? new LoggerFactory() : factory);
			this.logger = LoggerFactoryExtensions.CreateLogger<PdfHtmlSection>(this.loggerFactory);
		}

		/// <summary>
		/// Each new non-empty name adds another PrefixLoggerProvider to the current factory, and
		/// assigning the current name again does nothing. A null or empty value adds nothing and
		/// removes none.
		/// </summary>
		public string LogFileName
		{
			get
			{
				return this.logFileName;
			}
			set
			{
				if (string.Equals(this.logFileName, value)) {
					return;
				}
				this.logFileName = value;
				// Set this after SetLoggerFactory; otherwise the new factory replaces the one
				// holding the provider.
				if (!string.IsNullOrEmpty(this.logFileName)) {
					this.loggerFactory.AddProvider(new PrefixLoggerProvider(this.logFileName));
				}
			}
		}

		/// <summary>
		/// Holds the console text from the most recent render of this section.
		/// </summary>
		public string ConsoleLog
		{
			get
			{
				return this.consoleLog;
			}
		}

		public bool AllowContentHeightResize
		{
			get
			{
				return this.allowContentHeightResize;
			}
			set
			{
				this.allowContentHeightResize = value;
			}
		}

		public bool ManagedContentTrimming
		{
			get
			{
				return this.managedContentTrimming;
			}
			set
			{
				this.managedContentTrimming = value;
			}
		}

		public ManagedContentTrimmingMode ManagedContentTrimmingMode
		{
			get
			{
				return this.managedContentTrimmingMode;
			}
			set
			{
				this.managedContentTrimmingMode = value;
			}
		}

		public bool LazyImagesLoadingEnabled
		{
			get
			{
				return this.lazyImagesLoadingEnabled;
			}
			set
			{
				this.lazyImagesLoadingEnabled = value;
			}
		}

		public int LazyImagesLoadingDelay
		{
			get
			{
				return this.lazyImagesLoadingDelay;
			}
			set
			{
				this.lazyImagesLoadingDelay = value;
			}
		}

		public bool WebGlEnabled
		{
			get
			{
				return this.webGlEnabled;
			}
			set
			{
				this.webGlEnabled = value;
			}
		}

		public int BlinkEngineLaunchTimeout
		{
			get
			{
				return this.blinkEngineLaunchTimeout;
			}
			set
			{
				this.blinkEngineLaunchTimeout = value;
			}
		}

		public int BlinkEngineLaunchMaxTries
		{
			get
			{
				return this.blinkEngineLaunchMaxTries;
			}
			set
			{
				this.blinkEngineLaunchMaxTries = value;
			}
		}

		public int BlinkMaxThreadPoolWorkers
		{
			get
			{
				return this.blinkMaxThreadPoolWorkers;
			}
			set
			{
				this.blinkMaxThreadPoolWorkers = value;
			}
		}

		public string[] ClickElementsSelectors
		{
			get
			{
				return this.clickElementsSelectors;
			}
			set
			{
				this.clickElementsSelectors = value;
			}
		}

		public int ClickElementsDelayBefore
		{
			get
			{
				return this.clickElementsDelayBefore;
			}
			set
			{
				this.clickElementsDelayBefore = value;
			}
		}

		public int ClickElementsDelayAfter
		{
			get
			{
				return this.clickElementsDelayAfter;
			}
			set
			{
				this.clickElementsDelayAfter = value;
			}
		}

		public string PostLoadingScript
		{
			get
			{
				return this.postLoadingScript;
			}
			set
			{
				this.postLoadingScript = value;
			}
		}

		public int PostLoadingScriptDelayAfter
		{
			get
			{
				return this.postLoadingScriptDelayAfter;
			}
			set
			{
				this.postLoadingScriptDelayAfter = value;
			}
		}

		public string CustomCSS
		{
			get
			{
				return this.customCss;
			}
			set
			{
				this.customCss = value;
			}
		}

		public LoginOptions LoginOptions
		{
			get
			{
				return this.loginOptions;
			}
			set
			{
				this.loginOptions = value;
			}
		}

		public string ExternalBrowserEndpoint
		{
			get
			{
				return this.externalBrowserEndpoint;
			}
			set
			{
				this.externalBrowserEndpoint = value;
			}
		}

		public string BlinkEnginePath
		{
			get
			{
				return this.blinkEnginePath;
			}
			set
			{
				this.blinkEnginePath = value;
			}
		}

		public string BlinkEngineTemporaryFilesPath
		{
			get
			{
				return this.blinkEngineTemporaryFilesPath;
			}
			set
			{
				this.blinkEngineTemporaryFilesPath = value;
			}
		}

		public string CefEnginePath
		{
			get
			{
				return this.cefEnginePath;
			}
			set
			{
				this.cefEnginePath = value;
			}
		}
		public string CefEngineTemporaryFilesPath
		{
			get
			{
				return this.cefEngineTemporaryFilesPath;
			}
			set
			{
				this.cefEngineTemporaryFilesPath = value;
			}
		}

		/// <summary>
		/// Called when the section is bound to a page. Blink and Chromium are checked first. Next
		/// comes the restricted WebKit route, taken when it is chosen explicitly or whenever
		/// GlobalProperties reports it available, even if plain WebKit was chosen. Plain WebKit
		/// runs only when neither applies.
		/// </summary>
		internal override void BindElement(object graphicsObject, object documentObject)
		{
			if (this.RenderingEngine == RenderingEngine.Blink) {
				this.RenderWithBlink(graphicsObject, documentObject);
				return;
			}
			if (this.RenderingEngine == RenderingEngine.Chromium) {
				this.RenderWithChromium(graphicsObject, documentObject);
				return;
			}
			// The support check runs before any rendering, so an unsupported document fails early.
			if (this.RenderingEngine == RenderingEngine.WebKitRestricted || GlobalProperties.IsRestrictedEngineAvailable()) {
				this.CheckRestrictedEngineSupport(documentObject);
				this.RenderWithRestrictedWebKit(graphicsObject, documentObject);
				return;
			}
			this.RenderWithWebKit(graphicsObject, documentObject);
		}

		/// <summary>
		/// Throws HtmlToPdfException when the document embeds files or uses one of the listed PDF/A
		/// conformance levels. Any object that is not a Document2 passes without a check.
		/// </summary>
		private void CheckRestrictedEngineSupport(object documentObject)
		{
			Document2 document = documentObject as Document2;
			if (document != null) {
				bool isPdfA = document.GetConformanceLevel() == PdfConformance2.Pdf_A_1b
					|| document.GetConformanceLevel() == PdfConformance2.Pdf_A_2b
					|| document.GetConformanceLevel() == PdfConformance2.Pdf_A_3b
					|| document.GetConformanceLevel() == PdfConformance2.Pdf_A_3u
					|| document.GetConformanceLevel() == PdfConformance2.Pdf_A_3a;
				if (document.GetEmbedsFiles() || isPdfA) {
					throw new HtmlToPdfException(StringResolver.Decode(-75908682));
				}
			}
		}

		/// <summary>
		/// Renders through HtmlToImage into images, sizes them against the target area, draws them
		/// as a sequence, and always disposes the images, holders and memory files.
		/// </summary>
		private void RenderWithWebKit(object graphicsObject, object documentObject)
		{
			IGraphicsContext graphics = graphicsObject as IGraphicsContext;
			Document2 document = documentObject as Document2;
			this.logger.LogTrace(StringResolver.Decode(-75909453), Array.Empty<object>());
			// If either argument has the wrong type, the method returns quietly and draws nothing.
			if (graphics == null || document == null) {
				return;
			}
			if (this.isHtmlInput && this.HtmlContent == null) {
				throw new HtmlToPdfException(StringResolver.Decode(-75909530));
			}
			if (!this.isHtmlInput && this.PageUrl == null) {
				throw new HtmlToPdfException(StringResolver.Decode(-75909591));
			}
			// The render context is set to HTML mode, no automatic paging and cropping before any
			// section options are applied. The later image drawing uses this context.
			RenderContext2 renderContext = graphics.GetTransform();
			renderContext.EnableHtmlMode(true);
			renderContext.SetAutoPaging(false);
			renderContext.Configure(true);
			renderContext.Configure(RenderMode.Cropping);
			renderContext.SetKeepTextsTogether(this.keepTextsTogether);
			renderContext.SetImageOption(this.keepImagesTogether);
			renderContext.SetEmbedFonts(this.embedFonts);
			renderContext.ExternalLinksEnabled(this.externalLinksEnabled);
			renderContext.SetInternalLinksEnabled(this.InternalLinksEnabled);
			renderContext.Configure(this.scaleAdjustment);
			renderContext.SetDrawBackground(this.DrawBackground);
			renderContext.SetImageOption(this.compressionLevel);
			renderContext.SetQuality(this.qualityLevel);
			renderContext.SetImageSmoothing(this.imageSmoothing);
			renderContext.SetTextSmoothing(this.textSmoothing);
			renderContext.SetAdvancedRendering(this.advancedRendering);
			// A fresh RenderOptions4 must be installed before the three flags below are written
			// into it.
			renderContext.Configure(new RenderOptions4());
			renderContext.GetRenderOptions().exportable = this.cutTextHidden;
			renderContext.GetRenderOptions().embed = this.embedContent;
			renderContext.GetRenderOptions().flatten = this.flattenContent;
			// The viewport sizes go both to the constructor and to the properties, so both places
			// agree.
			HtmlToImage htmlToImage = new HtmlToImage(this.ViewportWidth, this.ViewportHeight);
			htmlToImage.LogFileName = this.LogFileName;
			htmlToImage.SetLoggerFactory(this.loggerFactory);
			htmlToImage.WebPageFixedSize = this.WebPageFixedSize;
			htmlToImage.WebPageWidth = this.ViewportWidth;
			htmlToImage.WebPageHeight = this.ViewportHeight;
			htmlToImage.StartupMode = this.startupMode;
			htmlToImage.StartupScript = this.startupScript;
			htmlToImage.SetVisibleElement(this.visibleWebElementId, this.visibleWebElementSelector);
			htmlToImage.ProxyOptions.HostName = this.ProxyOptions.HostName;
			htmlToImage.ProxyOptions.Username = this.ProxyOptions.Username;
			htmlToImage.ProxyOptions.Password = this.ProxyOptions.Password;
			htmlToImage.ProxyOptions.PortNumber = this.ProxyOptions.PortNumber;
			htmlToImage.ProxyOptions.Type = this.ProxyOptions.Type;
			htmlToImage.MinPageLoadTime = this.MinPageLoadTime;
			htmlToImage.MaxPageLoadTime = this.MaxPageLoadTime;
			htmlToImage.SecureProtocol = this.SecureProtocol;
			// NameValueCollection.Add copies the entries. When a key is already present, the
			// values are joined rather than replaced.
			htmlToImage.GetSettings().Cookies.Add(this.HttpCookies);
			htmlToImage.GetSettings().Headers.Add(this.HttpHeaders);
			htmlToImage.GetSettings().PostParameters.Add(this.HttpPostParameters);
			htmlToImage.GetSettings().JavaScriptEnabled = this.javaScriptEnabled;
			htmlToImage.GetSettings().PluginsEnabled = this.PluginsEnabled;
			htmlToImage.GetSettings().AllowContentHeightResize = this.allowContentHeightResize;
			htmlToImage.GetSettings().RenderPageOnTimeout = this.renderPageOnTimeout;
			htmlToImage.GetSettings().ScaleImages = this.scaleImages;
			htmlToImage.GetSettings().DenyLocalFileAccess = this.denyLocalFileAccess;
			htmlToImage.GetSettings().UsePrintMedia = (this.CssMediaType == HtmlToPdfCssMediaType.Print);
			htmlToImage.GetSettings().ScaleTolerance = this.scaleTolerance;
			htmlToImage.GetSettings().RenderDelay = this.renderDelay;
			htmlToImage.GetSettings().AuthUsername = this.authentication.Username;
			htmlToImage.GetSettings().AuthPassword = this.authentication.Password;
			// Tells HtmlToImage that it is rendering a section rather than a whole document.
			htmlToImage.GetSettings().SectionMode = true;
			// Declared before the try so the finally block can dispose whatever was created, even
			// after a failure.
			Image[] images = null;
			ImageHolder[] imageHolders = null;
			MemoryFileHandle[] files = null;
			string consoleText = null;
			try {
				LayoutDocument layout = null;
				if (this.isHtmlInput) {
					// HTML input uses the string overload; URL input passes BaseUrl for both base
					// arguments.
					imageHolders = htmlToImage.Render(this.HtmlContent, out files, out layout, out consoleText);
				} else {
					imageHolders = htmlToImage.Render(this.PageUrl, this.BaseUrl, this.BaseUrl, out files, out layout, out consoleText);
				}
				this.consoleLog = consoleText;
				// One Image per holder, in the same order. These images are drawn top to bottom as
				// one sequence.
				images = new Image[imageHolders.Length];
				for (int i = 0; i < images.Length; i++) {
					images[i] = imageHolders[i].GetImage();
				}
				// Memory files are keyed by file name for the render context. A repeated name
				// makes Hashtable.Add throw.
				Hashtable fileTable = new Hashtable();
				if (files != null) {
					for (int j = 0; j < files.Length; j++) {
						fileTable.Add(files[j].GetFileName(), files[j]);
					}
				}
				renderContext.Configure(fileTable);
				renderContext.Configure(layout);
				// Only the width gets a default here. A non-positive height stays non-positive and
				// turns off height fitting below.
				float availableWidth = this.TargetWidth;
				float availableHeight = this.TargetHeight;
				if (this.TargetWidth <= 0f) {
					availableWidth = graphics.GetVisibleBounds().Width - this.OriginX;
				}
				if (images != null && images.Length > 0) {
					Image firstImage = images[0];
					try {
						PointF location = new PointF(this.OriginX, this.OriginY);
						SizeF drawSize = default(SizeF);
						// Width is taken from the first image only, while the heights of all
						// images are summed. Example: images of 1024x900 and 1024x500 px give
						// 1024x1400.
						float widthPx = (float)firstImage.Width;
						float heightPx = 0f;
						foreach (Image image in images) {
							heightPx += (float)image.Height;
						}
						// The pixel sizes go through BlendBrushes with MeasureUnit.Pixel before
						// being compared with availableWidth and availableHeight.
						float contentHeight = graphics.BlendBrushes(heightPx, MeasureUnit.Pixel, graphics.GetBrush());
						float contentWidth = graphics.BlendBrushes(widthPx, MeasureUnit.Pixel, graphics.GetBrush());
						float firstImageWidth = graphics.BlendBrushes((float)firstImage.Width, MeasureUnit.Pixel, graphics.GetBrush());
						drawSize = new SizeF(contentWidth, contentHeight);
						// Fits on both axes when a height is given and neither fit mode is
						// NoAdjustment.
						if (availableHeight > 0f && this.AutoFitWidth != HtmlToPdfPageFitMode.NoAdjustment && this.AutoFitHeight != HtmlToPdfPageFitMode.NoAdjustment) {
							// Content that already fits grows only under AutoFit; ShrinkOnly keeps
							// the natural size.
							if (contentWidth <= availableWidth && contentHeight <= availableHeight) {
								if (this.AutoFitWidth == HtmlToPdfPageFitMode.AutoFit) {
									// The +1 on the width keeps the result just inside the area.
									// Example: available 500x700, content 250x300: ratios 2.333
									// and 500/251=1.992, so 1.992 gives 498x597.6.
									float heightRatio = availableHeight / contentHeight;
									float widthRatio = availableWidth / (contentWidth + 1f);
									float ratio = Math.Min(heightRatio, widthRatio);
									float scaledWidth = contentWidth * ratio;
									float scaledHeight = contentHeight * ratio;
									drawSize = new SizeF(scaledWidth, scaledHeight);
								}
							} else if (contentWidth > availableWidth && contentHeight > availableHeight) {
								// Both sides overflow, so the larger ratio is used. Example:
								// content 1000x1400 in 500x700: ratios 1401/700=2.0014 and 2, so
								// 2.0014 gives about 499.6x699.5.
								float heightRatio = (contentHeight + 1f) / availableHeight;
								float widthRatio = contentWidth / availableWidth;
								float ratio = Math.Max(heightRatio, widthRatio);
								float scaledWidth = contentWidth / ratio;
								float scaledHeight = contentHeight / ratio;
								drawSize = new SizeF(scaledWidth, scaledHeight);
							} else if (contentWidth > availableWidth) {
								// Only the width overflows: the width becomes exactly
								// availableWidth and the height shrinks by the same ratio.
								float ratio = contentWidth / availableWidth;
								float scaledWidth = contentWidth / ratio;
								float scaledHeight = contentHeight / ratio;
								drawSize = new SizeF(scaledWidth, scaledHeight);
							} else {
								// Only the height overflows; the +1 leaves the scaled height just
								// below availableHeight.
								float ratio = (contentHeight + 1f) / availableHeight;
								float scaledWidth = contentWidth / ratio;
								float scaledHeight = contentHeight / ratio;
								drawSize = new SizeF(scaledWidth, scaledHeight);
							}
						} else if (availableHeight > 0f && this.AutoFitHeight != HtmlToPdfPageFitMode.NoAdjustment) {
							if (contentHeight > availableHeight) {
								float ratio = (contentHeight + 1f) / availableHeight;
								float scaledWidth = contentWidth / ratio;
								float scaledHeight = contentHeight / ratio;
								drawSize = new SizeF(scaledWidth, scaledHeight);
							}
						} else if (this.AutoFitWidth != HtmlToPdfPageFitMode.NoAdjustment) {
							if (firstImageWidth > availableWidth) {
								// Example: first image 1024x2000 px, availableWidth 500: height
								// 2000/1024*500 = 976.6.
								float scaledHeight = (float)firstImage.Size.Height / (float)firstImage.Size.Width * availableWidth;
								drawSize = new SizeF(availableWidth, scaledHeight);
							} else if (this.AutoFitWidth == HtmlToPdfPageFitMode.AutoFit && firstImageWidth < availableWidth) {
								float scaledHeight = (float)firstImage.Size.Height / (float)firstImage.Size.Width * availableWidth;
								drawSize = new SizeF(availableWidth, scaledHeight);
							}
						}
						// Never wider than the area. A maxHeight of -1 passes on "no height limit"
						// when TargetHeight was zero or less.
						float drawWidth = Math.Min(drawSize.Width, availableWidth);
						float maxHeight = (availableHeight <= 0f) ? -1f : availableHeight;
						float scale = 1f;
						// Guards against dividing by zero when the content width is zero. The
						// scale then stays 1.
						if (contentWidth > 0f) {
							scale = drawSize.Width / contentWidth;
						}
						// The offset is 0, so the width argument equals drawSize.Width.
						float offset = 0f;
						int drawnCount;
						RectangleF lastBounds;
						RectangleF[] pageBounds;
						try {
							graphics.DrawImageSequence(location, images, drawSize.Width + offset * scale, maxHeight, drawWidth, renderContext, RectangleF.Empty, out drawnCount, out lastBounds, out pageBounds);
						} catch (Exception ex) {
							throw new HtmlToPdfException(string.Format(StringResolver.Decode(-75909144), ex.Message));
						}
					}
					finally {
						// Each entry is disposed and set to null, so the outer finally skips
						// images already released.
						for (int k = 0; k < images.Length; k++) {
							if (images[k] != null) {
								images[k].Dispose();
								images[k] = null;
							}
						}
					}
				} else {
					// A render that returns no images is treated as an error, not as an empty
					// section.
					throw new HtmlToPdfException(StringResolver.Decode(-75909241));
				}
			} finally {
				// Runs on success and on failure: holders, memory files and any remaining images
				// are released.
				if (imageHolders != null) {
					for (int l = 0; l < imageHolders.Length; l++) {
						if (imageHolders[l] != null) {
							imageHolders[l].Dispose();
							imageHolders[l] = null;
						}
					}
				}
				if (files != null) {
					for (int m = 0; m < files.Length; m++) {
						if (files[m] != null) {
							files[m].Dispose();
							files[m] = null;
						}
					}
				}
				if (images != null) {
					for (int n = 0; n < images.Length; n++) {
						if (images[n] != null) {
							images[n].Dispose();
							images[n] = null;
						}
					}
				}
			}
			this.logger.LogTrace(StringResolver.Decode(-75909300), Array.Empty<object>());
		}

		/// <summary>
		/// Restricted route. HtmlToImage is given the target size, its single result is read as a
		/// PDF, the first page's content is drawn at the origin, and then link-text regions visible
		/// on the page are added.
		/// </summary>
		private void RenderWithRestrictedWebKit(object graphicsObject, object documentObject)
		{
			IGraphicsContext graphics = graphicsObject as IGraphicsContext;
			Document2 document = documentObject as Document2;
			this.logger.LogTrace(StringResolver.Decode(-75909262), Array.Empty<object>());
			if (graphics == null || document == null) {
				return;
			}
			if (this.isHtmlInput && this.HtmlContent == null) {
				throw new HtmlToPdfException(StringResolver.Decode(-75909530));
			}
			if (!this.isHtmlInput && this.PageUrl == null) {
				throw new HtmlToPdfException(StringResolver.Decode(-75909591));
			}
			RenderContext2 renderContext = graphics.GetTransform();
			renderContext.EnableHtmlMode(true);
			renderContext.SetAutoPaging(false);
			renderContext.Configure(true);
			renderContext.Configure(RenderMode.Cropping);
			renderContext.SetKeepTextsTogether(this.keepTextsTogether);
			renderContext.SetImageOption(this.keepImagesTogether);
			renderContext.SetEmbedFonts(this.embedFonts);
			renderContext.ExternalLinksEnabled(this.externalLinksEnabled);
			renderContext.SetInternalLinksEnabled(this.InternalLinksEnabled);
			renderContext.Configure(this.scaleAdjustment);
			renderContext.SetDrawBackground(this.DrawBackground);
			renderContext.SetImageOption(this.compressionLevel);
			renderContext.SetQuality(this.qualityLevel);
			renderContext.SetImageSmoothing(this.imageSmoothing);
			renderContext.SetTextSmoothing(this.textSmoothing);
			renderContext.SetAdvancedRendering(this.advancedRendering);
			renderContext.Configure(new RenderOptions4());
			renderContext.GetRenderOptions().exportable = this.cutTextHidden;
			renderContext.GetRenderOptions().embed = this.embedContent;
			renderContext.GetRenderOptions().flatten = this.flattenContent;
			HtmlToImage htmlToImage = new HtmlToImage(this.ViewportWidth, this.ViewportHeight);
			htmlToImage.LogFileName = this.LogFileName;
			htmlToImage.SetLoggerFactory(this.loggerFactory);
			// Non-positive targets become the remaining visible area, truncated to int. Example:
			// width 545.7 becomes 545.
			htmlToImage.TargetWidth = (int)this.TargetWidth;
			if (this.TargetWidth <= 0f) {
				htmlToImage.TargetWidth = (int)(graphics.GetVisibleBounds().Width - this.OriginX);
			}
			htmlToImage.TargetHeight = (int)this.TargetHeight;
			if (this.TargetHeight <= 0f) {
				htmlToImage.TargetHeight = (int)(graphics.GetVisibleBounds().Height - this.OriginY);
			}
			// Scale is fixed at 1 on both axes; the target size is passed instead.
			htmlToImage.ScaleX = 1;
			htmlToImage.ScaleY = 1;
			htmlToImage.WebPageFixedSize = this.WebPageFixedSize;
			htmlToImage.WebPageWidth = this.ViewportWidth;
			htmlToImage.WebPageHeight = this.ViewportHeight;
			htmlToImage.StartupMode = this.startupMode;
			htmlToImage.StartupScript = this.startupScript;
			htmlToImage.SetVisibleElement(this.visibleWebElementId, this.visibleWebElementSelector);
			htmlToImage.ProxyOptions.HostName = this.ProxyOptions.HostName;
			htmlToImage.ProxyOptions.Username = this.ProxyOptions.Username;
			htmlToImage.ProxyOptions.Password = this.ProxyOptions.Password;
			htmlToImage.ProxyOptions.PortNumber = this.ProxyOptions.PortNumber;
			htmlToImage.ProxyOptions.Type = this.ProxyOptions.Type;
			htmlToImage.MinPageLoadTime = this.MinPageLoadTime;
			htmlToImage.MaxPageLoadTime = this.MaxPageLoadTime;
			htmlToImage.SecureProtocol = this.SecureProtocol;
			htmlToImage.GetSettings().Cookies.Add(this.HttpCookies);
			htmlToImage.GetSettings().Headers.Add(this.HttpHeaders);
			htmlToImage.GetSettings().PostParameters.Add(this.HttpPostParameters);
			htmlToImage.GetSettings().JavaScriptEnabled = this.javaScriptEnabled;
			htmlToImage.GetSettings().PluginsEnabled = this.PluginsEnabled;
			htmlToImage.GetSettings().AllowContentHeightResize = this.allowContentHeightResize;
			htmlToImage.GetSettings().RenderPageOnTimeout = this.renderPageOnTimeout;
			htmlToImage.GetSettings().ScaleImages = this.scaleImages;
			htmlToImage.GetSettings().DenyLocalFileAccess = this.denyLocalFileAccess;
			htmlToImage.GetSettings().UsePrintMedia = (this.CssMediaType == HtmlToPdfCssMediaType.Print);
			htmlToImage.GetSettings().ScaleTolerance = this.scaleTolerance;
			htmlToImage.GetSettings().RenderDelay = this.renderDelay;
			htmlToImage.GetSettings().AuthUsername = this.authentication.Username;
			htmlToImage.GetSettings().AuthPassword = this.authentication.Password;
			htmlToImage.GetSettings().SectionMode = true;
			ImageHolder[] results = null;
			string consoleText = null;
			try {
				LayoutDocument layout = null;
				if (this.isHtmlInput) {
					results = htmlToImage.Render(this.HtmlContent, out layout, out consoleText);
				} else {
					results = htmlToImage.Render(this.PageUrl, this.BaseUrl, this.BaseUrl, out layout, out consoleText);
				}
				this.consoleLog = consoleText;
				// Content is drawn only when exactly one result comes back. Otherwise nothing is
				// drawn, but the link pass below still runs.
				if (results.Length == 1) {
					MemoryStream memoryStream = new MemoryStream();
					// The result stream is copied into memory before Document2 reads it.
					TextUtilities.CopyStream(results[0].GetStream(), memoryStream);
					Document2 renderedDocument = new Document2(memoryStream);
					// Only the first page of the rendered PDF is drawn. An empty page tree draws
					// nothing.
					if (renderedDocument.GetPageTree().Count > 0) {
						ContentBlock content = renderedDocument.GetPageTree()[0].GetContentBlock();
						graphics.DrawLayout(new PointF(this.OriginX, this.OriginY), content);
					}
				}
				// The layout is installed even when it is null; the link pass below needs a
				// non-null layout.
				renderContext.Configure(layout);
				if (layout != null) {
					float scaleY;
					float scaleX;
					// One factor serves both axes. Example: a width limit of 545 and an offset of
					// 1090 give 0.5.
					scaleY = (scaleX = (float)layout.GetWidthLimit() / (float)layout.GetOffsetX());
					// Skipped for the PDF/X-1a and Pdf_SiqQ_a conformance levels, when the layout
					// has no items, or when external links are off.
					if (document.GetConformanceLevel() != PdfConformance2.Pdf_X_1a && document.GetConformanceLevel() != PdfConformance2.Pdf_SiqQ_a && layout.GetItems() != null && renderContext.ExternalLinksEnabled()) {
						RectangleF visibleBounds = graphics.GetVisibleBounds();
						foreach (TextRegion3 region in renderContext.GetLayoutDocument().GetItems()) {
							// Only regions whose index lies in the range above 0 and up to 1 are
							// handled.
							if (region.GetIndex() > 0 && region.GetIndex() <= 1) {
								RectangleF regionBounds = region.GetBounds();
								// Layout coordinates are mapped to page coordinates. Example:
								// region Y 100, scale 0.5, OriginY 40 give top 90.
								double top = regionBounds.Y * scaleY + this.OriginY;
								double height = regionBounds.Height * scaleY;
								double left = regionBounds.X * scaleX + this.OriginX;
								double width = regionBounds.Width * scaleX;
								double visibleTop = (double)visibleBounds.Y;
								double visibleHeight = (double)visibleBounds.Height;
								double visibleLeft = (double)visibleBounds.X;
								double visibleWidth = (double)visibleBounds.Width;
								// Vertical overlap with the visible bounds: the top is inside, the
								// bottom is inside, or the region spans the whole visible height.
								if ((top >= visibleTop && top <= visibleTop + visibleHeight) || (top + height >= visibleTop && top + height <= visibleTop + visibleHeight) || (top < visibleTop && top + height > visibleTop + visibleHeight)) {
									// The same three-way test, applied horizontally.
									if ((left >= visibleLeft && left <= visibleLeft + visibleWidth) || (left + width >= visibleLeft && left + width <= visibleLeft + visibleWidth) || (left < visibleLeft && left + width > visibleLeft + visibleWidth)) {
										string text = region.GetText();
										double clippedTop = top;
										double clippedHeight = height;
										// Top inside: only the part below the visible bottom is
										// cut off. Example: visible 0..800, top 750, height 100:
										// overflow 50 leaves height 50.
										if (top >= visibleTop && top <= visibleTop + visibleHeight) {
											double overflow = top + height - (double)(visibleBounds.Y + visibleBounds.Height);
											clippedHeight = ((overflow > 0.0) ? (height - overflow) : (double)(regionBounds.Height * scaleY));
										} else if (top + height >= visibleTop && top + height <= visibleTop + visibleHeight) {
											// Only the bottom is inside, so the rectangle starts
											// at the visible top and ends at the region's bottom.
											clippedTop = visibleTop;
											clippedHeight = top + height - clippedTop;
										} else {
											// The region spans the whole visible height, so it is
											// clamped to it.
											clippedTop = visibleTop;
											clippedHeight = visibleHeight;
										}
										double clippedLeft = left;
										double clippedWidth = width;
										// Horizontal clipping, matching the three vertical cases.
										if (left >= visibleLeft && left <= visibleLeft + visibleWidth) {
											double overflow = left + width - (visibleLeft + visibleWidth);
											clippedWidth = ((overflow > 0.0) ? (width - overflow) : width);
										} else if (left + width >= visibleLeft && left + width <= visibleLeft + visibleWidth) {
											clippedLeft = visibleLeft;
											clippedWidth = left + width - clippedLeft;
										} else {
											clippedLeft = visibleLeft;
											clippedWidth = visibleWidth;
										}
										RectangleF textRect = new RectangleF((float)clippedLeft, (float)clippedTop, (float)clippedWidth, (float)clippedHeight);
										// A page host gets the rectangle through
										// document.AddShape. A DrawingElement host gets a
										// PositionedText. Any other host gets nothing.
										if ((object)((DocumentLayout)graphics).Host() is PdfPage2) {
											document.AddShape((object)((DocumentLayout)graphics).Host() as PdfPage2, textRect, text);
										} else {
											DrawingElement element = (object)((DocumentLayout)graphics).Host() as DrawingElement;
											if (element != null) {
												element.GetPositionedTexts().Add(new PositionedText(textRect, text));
											}
										}
									}
								}
							}
						}
					}
				}
			} finally {
				// Result holders are disposed whether the render succeeded or failed.
				if (results != null) {
					for (int m = 0; m < results.Length; m++) {
						if (results[m] != null) {
							results[m].Dispose();
							results[m] = null;
						}
					}
				}
			}
			this.logger.LogTrace(StringResolver.Decode(-75909316), Array.Empty<object>());
		}

		/// <summary>
		/// Blink route. It builds ClientOptions, adds the engine launch and login fields, sends the
		/// request, and lays out the returned PDF bytes inside the section bounds.
		/// </summary>
		private void RenderWithBlink(object graphicsObject, object documentObject)
		{
			IGraphicsContext graphics = graphicsObject as IGraphicsContext;
			Document2 document = documentObject as Document2;
			this.logger.LogTrace(StringResolver.Decode(-75909895), Array.Empty<object>());
			if (graphics == null || document == null) {
				return;
			}
			if (this.isHtmlInput && this.HtmlContent == null) {
				throw new HtmlToPdfException(StringResolver.Decode(-75909530));
			}
			if (!this.isHtmlInput && this.PageUrl == null) {
				throw new HtmlToPdfException(StringResolver.Decode(-75909591));
			}
			// Wraps the graphics context and document for AnnotationLayout.LayoutBlocks.
			ReadOnlyWrapper wrapper = new ReadOnlyWrapper(graphics, document);
			// Bounds are computed before any options, because CreateClientOptions and
			// CreateElementOptions both read them.
			LayoutBounds bounds = this.GetLayoutBounds(graphics);
			// Writes through the property, so the 1024 fallback stays on the section after this
			// render.
			if (this.WebPageWidth <= 0) {
				this.WebPageWidth = 1024;
			}
			ClientOptions options = this.CreateClientOptions(graphics, document, bounds);
			// Engine path, temporary folder, launch timeout, tries and endpoint are copied into
			// these ClientOptions slots.
			options.Host = this.BlinkEnginePath;
			options.Username = this.BlinkEngineTemporaryFilesPath;
			options.TimeoutMs = this.BlinkEngineLaunchTimeout;
			options.MaxRetries = this.BlinkEngineLaunchMaxTries;
			options.RetryDelayMs = this.BlinkMaxThreadPoolWorkers;
			options.Password = this.ExternalBrowserEndpoint;
			// The login settings fill the remaining option slots in the same order as the Chromium
			// route.
			if (this.LoginOptions != null) {
				options.Prefix = this.LoginOptions.LoginPage;
				options.Suffix = this.LoginOptions.UsernameFieldSelector;
				options.Separator = this.LoginOptions.PasswordFieldSelector;
				options.Culture = this.LoginOptions.SubmitButtonSelector;
				options.TimeZone = this.LoginOptions.Username;
				options.Encoding = this.LoginOptions.Password;
				options.Retries = this.LoginOptions.DelayBefore;
				options.Offset = this.LoginOptions.DelayAfter;
			}
			WebPageRenderer renderer = new WebPageRenderer(this.loggerFactory, false);
			// The request is written into the renderer before SendRequest uses it.
			ApiRequestHelper.WriteRequest(options, renderer);
			string consoleText = null;
			LayoutDocument layout;
			// Runs outside the try, so failures while sending keep their original exception type.
			byte[] pdfBytes = ApiRequestHelper.SendRequest(options, renderer, this.isHtmlInput, this.HtmlContent, this.PageUrl, this.BaseUrl, out layout, out consoleText);
			this.consoleLog = consoleText;
			try {
				Document2 renderedDocument = new Document2(new MemoryStream(pdfBytes));
				ElementOptions elementOptions = this.CreateElementOptions(bounds);
				// Height and page-index data come from the renderer after the request has
				// completed.
				elementOptions.HasFixedHeight = renderer.CanRenderImage();
				elementOptions.MinimumValue = renderer.GetHeightInPoints();
				elementOptions.Indices = renderer.GetPageIndices();
				elementOptions.Title = StringResolver.Decode(-75909969);
				AnnotationLayout.LayoutBlocks(renderedDocument, wrapper, elementOptions);
			} catch (Exception ex) {
				// Callers get a plain Exception with the original message; the original type and
				// stack trace are not kept.
				throw new Exception(ex.Message);
			}
			this.logger.LogTrace(StringResolver.Decode(-75909965), Array.Empty<object>());
		}

		/// <summary>
		/// Chromium route. It uses the same flow as Blink but adds trimming, timeout and margin
		/// data and fills the login fields only when LoginOptions is not null.
		/// </summary>
		private void RenderWithChromium(object graphicsObject, object documentObject)
		{
			IGraphicsContext graphics = graphicsObject as IGraphicsContext;
			Document2 document = documentObject as Document2;
			this.logger.LogTrace(StringResolver.Decode(-75910048), Array.Empty<object>());
			if (graphics == null || document == null) {
				return;
			}
			if (this.isHtmlInput && this.HtmlContent == null) {
				throw new HtmlToPdfException(StringResolver.Decode(-75909530));
			}
			if (!this.isHtmlInput && this.PageUrl == null) {
				throw new HtmlToPdfException(StringResolver.Decode(-75909591));
			}
			ReadOnlyWrapper wrapper = new ReadOnlyWrapper(graphics, document);
			LayoutBounds bounds = this.GetLayoutBounds(graphics);
			if (this.WebPageWidth <= 0) {
				this.WebPageWidth = 1024;
			}
			ClientOptions options = this.CreateClientOptions(graphics, document, bounds);
			options.DefaultName = StringResolver.Decode(-75755816);
			options.Host = this.CefEnginePath;
			options.Username = this.CefEngineTemporaryFilesPath;
			// renderPageOnTimeout and MaxConversionTime go into the Secure and Limit slots.
			options.Secure = this.renderPageOnTimeout;
			options.Limit = this.MaxConversionTime;
			options.Persistent = this.ManagedContentTrimming;
			// Async is set only when trimming is on and its mode is Ink.
			options.Async = (this.ManagedContentTrimming && this.ManagedContentTrimmingMode == ManagedContentTrimmingMode.Ink);
			if (this.LoginOptions != null) {
				options.Prefix = this.LoginOptions.LoginPage;
				options.Suffix = this.LoginOptions.UsernameFieldSelector;
				options.Separator = this.LoginOptions.PasswordFieldSelector;
				options.Culture = this.LoginOptions.SubmitButtonSelector;
				options.TimeZone = this.LoginOptions.Username;
				options.Encoding = this.LoginOptions.Password;
				options.Retries = this.LoginOptions.DelayBefore;
				options.Offset = this.LoginOptions.DelayAfter;
			}
			HtmlRenderer renderer = new HtmlRenderer();
			// Settings are serialized into the renderer first; the author value is then read back,
			// normalized and stored again.
			RequestBuilder.SerializeSettings(options, renderer);
			renderer.Author(ArgumentHelper.Normalize(renderer.Author()));
			string consoleText = null;
			LayoutDocument layout;
			byte[] pdfBytes = RequestBuilder.ExecuteRequest(options, renderer, this.isHtmlInput, this.HtmlContent, this.PageUrl, this.BaseUrl, out layout, out consoleText);
			this.consoleLog = consoleText;
			try {
				Document2 renderedDocument = new Document2(new MemoryStream(pdfBytes));
				ElementOptions elementOptions = this.CreateElementOptions(bounds);
				// The anchor position is found in the rendered PDF from the renderer's range and
				// loaded state, with a start value of 0.
				elementOptions.AnchorPosition = PageLayoutHelper.FindAnchorPosition(renderedDocument, renderer.Range(), renderer.IsLoaded(), 0f);
				elementOptions.AllowHeightResize = this.AllowContentHeightResize;
				elementOptions.IsUnderlined = true;
				elementOptions.HasFixedHeight = renderer.IsFixedHeightEnabled();
				elementOptions.MinimumValue = renderer.GetScaledHeight();
				elementOptions.MarginTop = renderer.MarginTop();
				elementOptions.MarginRight = renderer.MarginRight();
				elementOptions.Indices = renderer.SplitPages();
				elementOptions.Title = StringResolver.Decode(-75910128);
				AnnotationLayout.LayoutBlocks(renderedDocument, wrapper, elementOptions);
			} catch (Exception ex) {
				throw new Exception(ex.Message);
			}
			this.logger.LogTrace(StringResolver.Decode(-75910106), Array.Empty<object>());
		}

		/// <summary>
		/// Target rectangle for the Blink and Chromium routes. A non-positive width or height is
		/// replaced by the remaining visible area, and the height is also capped at that remaining
		/// height.
		/// </summary>
		private LayoutBounds GetLayoutBounds(IGraphicsContext graphics)
		{
			LayoutBounds result = default(LayoutBounds);
			result.X = this.OriginX;
			result.Y = this.OriginY;
			// The width is not capped, so a TargetWidth larger than the visible area is kept as
			// given, truncated to int.
			result.Width = ((this.TargetWidth > 0f) ? ((int)this.TargetWidth) : ((int)(graphics.GetVisibleBounds().Width - this.OriginX)));
			result.Height = (int)this.TargetHeight;
			if (this.TargetHeight <= 0f) {
				result.Height = (int)(graphics.GetVisibleBounds().Height - this.OriginY);
			} else if (result.Height > graphics.GetVisibleBounds().Height - this.OriginY) {
				result.Height = (int)(graphics.GetVisibleBounds().Height - this.OriginY);
			}
			return result;
		}

		/// <summary>
		/// Copies the section settings shared by the Blink and Chromium routes into a new
		/// ClientOptions. Collections and arrays are handed over by reference, not copied.
		/// </summary>
		private ClientOptions CreateClientOptions(IGraphicsContext graphics, Document2 document, LayoutBounds bounds)
		{
			ClientOptions options = new ClientOptions();
			options.Note = StringResolver.Decode(-75684756);
			// Set when the section is tagged or the document embeds files, but never while the
			// graphics context reports a disposed state.
			options.Verbose = (this.tagged || (document != null && document.GetEmbedsFiles())) && !graphics.IsDisposedState();
			// The global setting can force this on even when the section allows local file access.
			options.Trim = (GlobalProperties.ForceDenyLocalFileAccess || this.denyLocalFileAccess);
			options.Width = this.MinPageLoadTime;
			options.Height = this.MaxPageLoadTime;
			options.ImageSize = new Size(this.WebPageWidth, this.WebPageHeight);
			options.UseCache = this.WebPageFixedSize;
			options.AllowZoom = (this.CssMediaType != HtmlToPdfCssMediaType.Screen);
			options.Comment = string.Empty;
			options.Header = this.VisibleWebElementSelector;
			options.Validate = this.JavaScriptEnabled;
			options.EnableDebug = false;
			options.Compress = this.WebGlEnabled;
			// Carries the section bounds, so the engine learns the available width and height in
			// points.
			options.ScaleFactor = new SizeF((float)bounds.Width, (float)bounds.Height);
			options.Normalize = this.LazyImagesLoadingEnabled;
			options.BatchSize = this.LazyImagesLoadingDelay;
			options.Tags = this.ClickElementsSelectors;
			options.QueueLimit = this.ClickElementsDelayBefore;
			// Wrapped as a nullable int, so it always carries a value.
			options.MaxItems = new int?(this.ClickElementsDelayAfter);
			options.Aliases = this.HiddenWebElements.CssSelectors;
			options.Title = this.StartupScript;
			options.Subtitle = this.PostLoadingScript;
			options.PoolSize = this.PostLoadingScriptDelayAfter;
			options.Footer = this.CustomCSS;
			options.Pretty = (this.StartupMode == HtmlToPdfStartupMode.Manual);
			options.KeepAlive = this.DrawBackground;
			options.Locale = this.ProxyOptions.HostName;
			options.Level = this.ProxyOptions.PortNumber;
			options.Scheme = this.ProxyOptions.Username;
			options.Realm = this.ProxyOptions.Password;
			options.Headers = this.HttpCookies;
			options.Cookies = this.HttpHeaders;
			options.Referrer = this.Authentication.Username;
			options.UserAgent = this.Authentication.Password;
			options.UseProxy = this.AllowContentHeightResize;
			// Engine log messages come back through WriteTrace into this section's logger.
			options.LogSink = new LogSink(this.WriteTrace);
			return options;
		}

		/// <summary>
		/// Placement for the returned PDF content: left, top and width from the bounds, fixed
		/// position, clipped to the bounds, links following ExternalLinksEnabled. The height is not
		/// set here.
		/// </summary>
		private ElementOptions CreateElementOptions(LayoutBounds bounds)
		{
			ElementOptions options = new ElementOptions();
			options.Left = bounds.X;
			options.Top = bounds.Y;
			options.Columns = bounds.Width;
			options.IsFloating = false;
			options.ClipToBounds = true;
			options.LinksEnabled = this.ExternalLinksEnabled;
			return options;
		}

		/// <summary>
		/// Forwards engine log lines at Trace level through the current logger.
		/// </summary>
		private void WriteTrace(string message)
		{
			this.logger.LogTrace(message, Array.Empty<object>());
		}
	}
}
