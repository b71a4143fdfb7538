/*
 * Keeps the HTML-to-PDF conversion settings in private fields, each given its default where it is
 * declared, and exposes them through properties that mostly store and return values unchanged. A
 * few properties do more than that. JpegCompressionLevel clamps its value, the element id and
 * selector setters overwrite each other, and DisplayCutText is the inverse of the hideCutText
 * field. MaximumConcurrentConversions is static and turns zero or negative values into no limit.
 * The nested option objects and the three name-value collections are created once per instance and
 * exposed without setters, so callers fill them in place. No setter checks one setting against
 * another.
 */
using System.Drawing;
using System.Collections.Specialized;


namespace SelectPdf
{
	public class HtmlToPdfOptions
	{
		/// <summary>
		/// Every backing field has DebuggerBrowsable(Never), which hides it from debugger variable
		/// windows so that only the matching property is shown. The margins start at zero and are
		/// stored without any range check, so negative values are kept as given.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int marginLeft;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int marginBottom;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int marginTop;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int marginRight;

		/// <summary>
		/// Defaults to Normal, while JPEG compression starts enabled with level 10. The level's
		/// initializer skips the clamping setter, but 10 already lies inside 0..100.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfCompressionLevel pdfCompressionLevel = PdfCompressionLevel.Normal;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool jpegCompressionEnabled = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int jpegCompressionLevel = 10;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool displayHeader;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool displayFooter;

		/// <summary>
		/// The custom size and the enum page size both default to A4 and are kept in separate
		/// fields. No setter ties them together, so changing one leaves the other as it was.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private SizeF pdfPageCustomSize = PaperSizes.A4;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfPageSize pdfPageSize = PdfPageSize.A4;

		/// <summary>
		/// Gets the zero value of PdfPageOrientation by default, as autoFitHeight, startupMode,
		/// cssMediaType, secureProtocol, pdfStandard and colorSpace do for their own enums.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfPageOrientation pdfPageOrientation;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool embedFonts;

		/// <summary>
		/// Width fitting starts at ShrinkOnly, while height fitting takes the zero value of the
		/// same enum, so the two axes start out with different modes.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfPageFitMode autoFitWidth = HtmlToPdfPageFitMode.ShrinkOnly;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfPageFitMode autoFitHeight;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool externalLinksEnabled = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool internalLinksEnabled = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool generateSinglePagePdf;

		/// <summary>
		/// The height starts at zero and the width at 1024. Neither setter validates its value, so
		/// zero or negative widths are stored as given.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int webPageHeight;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int webPageWidth = 1024;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool webPageFixedSize;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool denyLocalFileAccess;

		/// <summary>
		/// Both start as null. They are kept in step only through their two property setters, which
		/// each overwrite the other field.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string visibleWebElementId;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string visibleWebElementSelector;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool drawBackground = true;

		/// <summary>
		/// Starts as an empty string rather than null, so reading it before any assignment never
		/// gives null. A setter can still store null.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string startupScript = string.Empty;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfStartupMode startupMode;

		/// <summary>
		/// The maximum starts at 60 and the minimum at zero. No setter compares the two values.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int maxPageLoadTime = 60;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool keepTextsTogether = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool keepImagesTogether;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool pluginsEnabled = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool javaScriptEnabled = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool renderPageOnTimeout;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool scaleImages;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfCssMediaType cssMediaType;

		/// <summary>
		/// Each instance gets its own three collections. The properties expose them without
		/// setters, so the references never change and all edits go into these objects.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private NameValueCollection httpHeaders = new NameValueCollection();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private NameValueCollection httpCookies = new NameValueCollection();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private NameValueCollection httpPostParameters = new NameValueCollection();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int minPageLoadTime;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private SecureProtocol secureProtocol;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool tagged;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string title;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string language;

		/// <summary>
		/// Nested option objects are created with the instance and returned by reference. Only
		/// loginOptions has a public setter.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfDocumentInformation documentInformation = new HtmlToPdfDocumentInformation();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfSecurityOptions securityOptions = new PdfSecurityOptions();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfAuthenticationOptions authentication = new HtmlToPdfAuthenticationOptions();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfBookmarkOptions bookmarkOptions = new PdfBookmarkOptions();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private WebElementsMappingOptions webElementsMappingOptions = new WebElementsMappingOptions();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HiddenWebElements hiddenWebElements = new HiddenWebElements();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfViewerPreferences viewerPreferences = new HtmlToPdfViewerPreferences();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfProxyOptions proxyOptions = new HtmlToPdfProxyOptions();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfStandard pdfStandard;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfColorSpace colorSpace;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool pageBreaksEnhancedAlgorithm;

		/// <summary>
		/// Stored as the inverse of DisplayCutText. With the default of true, DisplayCutText reads
		/// false until it is set.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool hideCutText = true;

		/// <summary>
		/// Static, so one value is shared by every instance and every thread. It starts at 4.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private static int maximumConcurrentConversions = 4;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool demoMode;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool allowContentHeightResize = true;

		/// <summary>
		/// WebKit is the default engine. maxConversionTime, declared just below, starts at 60 and
		/// is stored without any range check.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private RenderingEngine renderingEngine = RenderingEngine.WebKit;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int maxConversionTime = 60;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string lfn;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool lfnb;

		/// <summary>
		/// Trimming starts enabled, in Ink mode.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool managedContentTrimming = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private ManagedContentTrimmingMode managedContentTrimmingMode = ManagedContentTrimmingMode.Ink;

		/// <summary>
		/// Lazy image loading starts enabled, with a delay value of 50.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool lazyImagesLoadingEnabled = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int lazyImagesLoadingDelay = 50;

		/// <summary>
		/// Both start as empty strings and are stored as given. Neither property parses or
		/// validates its text.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string pageRanges = string.Empty;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string windowStatus = string.Empty;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool enableOfflineMode;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool webGlEnabled;

		/// <summary>
		/// Blink launch defaults are a timeout of 5000, at most 5 tries and 1000 pool workers. None
		/// of the three setters checks its value.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int blinkEngineLaunchTimeout = 5000;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int blinkEngineLaunchMaxTries = 5;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int blinkMaxThreadPoolWorkers = 1000;

		/// <summary>
		/// Starts as an empty array, not null, so it can be enumerated without a null check until a
		/// caller assigns null.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string[] clickElementsSelectors = new string[0];

		/// <summary>
		/// The delays before and after clicking start at 20 and 200. The delay after the
		/// post-loading script starts at 20.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int clickElementsDelayBefore = 20;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int clickElementsDelayAfter = 200;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string postLoadingScript;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int postLoadingScriptDelayAfter = 20;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string customCss;

		/// <summary>
		/// The endpoint and the four engine path fields start as null and are stored unchanged by
		/// their setters.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string externalBrowserEndpoint;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string blinkEnginePath;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string blinkEngineTemporaryFilesPath;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string cefEnginePath;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string cefEngineTemporaryFilesPath;

		/// <summary>
		/// The only nested option object that callers can replace, because its property has a
		/// setter.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private LoginOptions loginOptions = new LoginOptions();

		public int MarginLeft
		{
			get
			{
				return this.marginLeft;
			}
			set
			{
				this.marginLeft = value;
			}
		}

		public int MarginRight
		{
			get
			{
				return this.marginRight;
			}
			set
			{
				this.marginRight = value;
			}
		}

		public int MarginTop
		{
			get
			{
				return this.marginTop;
			}
			set
			{
				this.marginTop = value;
			}
		}

		public int MarginBottom
		{
			get
			{
				return this.marginBottom;
			}
			set
			{
				this.marginBottom = value;
			}
		}

		public PdfCompressionLevel PdfCompressionLevel
		{
			get
			{
				return this.pdfCompressionLevel;
			}
			set
			{
				this.pdfCompressionLevel = value;
			}
		}

		public bool JpegCompressionEnabled
		{
			get
			{
				return this.jpegCompressionEnabled;
			}
			set
			{
				this.jpegCompressionEnabled = value;
			}
		}

		/// <summary>
		/// Reads the stored value. The setter keeps it within 0..100 for any input.
		/// </summary>
		public int JpegCompressionLevel
		{
			get
			{
				return this.jpegCompressionLevel;
			}
			set
			{
				// Out-of-range values are clamped, not rejected. Setting -5 stores 0, setting 150
				// stores 100, and setting 75 stores 75. No exception is thrown.
				if (value < 0)
				{
					value = 0;
				}
				if (value > 100)
				{
					value = 100;
				}
				this.jpegCompressionLevel = value;
			}
		}

		public PdfPageSize PdfPageSize
		{
			get
			{
				return this.pdfPageSize;
			}
			set
			{
				this.pdfPageSize = value;
			}
		}

		/// <summary>
		/// The SizeF is stored exactly as given, with no check for zero or negative dimensions.
		/// </summary>
		public SizeF PdfPageCustomSize
		{
			get
			{
				return this.pdfPageCustomSize;
			}
			set
			{
				this.pdfPageCustomSize = value;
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

		public PdfPageOrientation PdfPageOrientation
		{
			get
			{
				return this.pdfPageOrientation;
			}
			set
			{
				this.pdfPageOrientation = value;
			}
		}

		public bool DisplayHeader
		{
			get
			{
				return this.displayHeader;
			}
			set
			{
				this.displayHeader = value;
			}
		}

		public bool DisplayFooter
		{
			get
			{
				return this.displayFooter;
			}
			set
			{
				this.displayFooter = value;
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
		/// Stored without validation. Only the field initializer supplies the default of 1024.
		/// </summary>
		public int WebPageWidth
		{
			get
			{
				return this.webPageWidth;
			}
			set
			{
				this.webPageWidth = value;
			}
		}

		public int WebPageHeight
		{
			get
			{
				return this.webPageHeight;
			}
			set
			{
				this.webPageHeight = value;
			}
		}

		public bool WebPageFixedSize
		{
			get
			{
				return this.webPageFixedSize;
			}
			set
			{
				this.webPageFixedSize = value;
			}
		}

		/// <summary>
		/// Setting the id also replaces the selector, so whichever of this setter and
		/// VisibleWebElementSelector ran last decides the stored pair.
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
				// The selector is derived from the new id through StringUtil.ypx, which discards
				// any selector set earlier.
				this.visibleWebElementSelector = StringUtil.ypx(value);
			}
		}

		/// <summary>
		/// Returns the same field as the VisibleWebElementId getter. It reads null once a selector
		/// has been set directly.
		/// </summary>
		internal string GetVisibleWebElementId()
		{
			return this.visibleWebElementId;
		}

		public string VisibleWebElementSelector
		{
			get
			{
				return this.visibleWebElementSelector;
			}
			set
			{
				this.visibleWebElementSelector = value;
				// The id is cleared so that the id and the selector can never describe different
				// elements. After this line VisibleWebElementId reads null and the selector keeps
				// the new value.
				this.visibleWebElementId = null;
			}
		}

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

		/// <summary>
		/// Has no setter, so cookies are added to the returned collection itself.
		/// NameValueCollection.Add appends another value under an existing name, while the indexer
		/// replaces it.
		/// </summary>
		public NameValueCollection HttpCookies
		{
			get
			{
				return this.httpCookies;
			}
		}

		/// <summary>
		/// The same in-place rule applies to headers and to the POST parameters below. Clearing the
		/// returned collection empties this instance's settings.
		/// </summary>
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

		/// <summary>
		/// Stored without comparison to MaxPageLoadTime. A minimum of 90 with a maximum of 60 is
		/// kept as given.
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
		/// Returns the instance's own options object, so changes made through it persist in these
		/// settings. The document information, security, bookmark, hidden-element, viewer, proxy
		/// and mapping properties below behave the same way.
		/// </summary>
		public HtmlToPdfAuthenticationOptions Authentication
		{
			get
			{
				return this.authentication;
			}
		}

		public HtmlToPdfDocumentInformation PdfDocumentInformation
		{
			get
			{
				return this.documentInformation;
			}
		}

		public PdfSecurityOptions SecurityOptions
		{
			get
			{
				return this.securityOptions;
			}
		}

		public PdfBookmarkOptions PdfBookmarkOptions
		{
			get
			{
				return this.bookmarkOptions;
			}
		}

		public HiddenWebElements HiddenWebElements
		{
			get
			{
				return this.hiddenWebElements;
			}
		}

		public HtmlToPdfViewerPreferences ViewerPreferences
		{
			get
			{
				return this.viewerPreferences;
			}
		}

		public HtmlToPdfProxyOptions ProxyOptions
		{
			get
			{
				return this.proxyOptions;
			}
		}

		public PdfStandard PdfStandard
		{
			get
			{
				return this.pdfStandard;
			}
			set
			{
				this.pdfStandard = value;
			}
		}

		public PdfColorSpace ColorSpace
		{
			get
			{
				return this.colorSpace;
			}
			set
			{
				this.colorSpace = value;
			}
		}

		/// <summary>
		/// Static property backed by the shared field, so a value set through it applies to all
		/// instances at once.
		/// </summary>
		public static int MaximumConcurrentConversions
		{
			get
			{
				return HtmlToPdfOptions.maximumConcurrentConversions;
			}
			set
			{
				// Zero or negative means no limit. The setter stores int.MaxValue and returns
				// early, so setting 0 and reading back gives 2147483647.
				if (value <= 0)
				{
					HtmlToPdfOptions.maximumConcurrentConversions = int.MaxValue;
					return;
				}
				HtmlToPdfOptions.maximumConcurrentConversions = value;
			}
		}

		public bool GenerateSinglePagePdf
		{
			get
			{
				return this.generateSinglePagePdf;
			}
			set
			{
				this.generateSinglePagePdf = value;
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

		public string Title
		{
			get
			{
				return this.title;
			}
			set
			{
				this.title = value;
			}
		}

		public string Language
		{
			get
			{
				return this.language;
			}
			set
			{
				this.language = value;
			}
		}

		public WebElementsMappingOptions WebElementsMappingOptions
		{
			get
			{
				return this.webElementsMappingOptions;
			}
		}

		public bool PageBreaksEnhancedAlgorithm
		{
			get
			{
				return this.pageBreaksEnhancedAlgorithm;
			}
			set
			{
				this.pageBreaksEnhancedAlgorithm = value;
			}
		}

		/// <summary>
		/// Exposes the inverse of hideCutText. Setting true stores false in the field, and the
		/// getter negates it again.
		/// </summary>
		public bool DisplayCutText
		{
			get
			{
				return !this.hideCutText;
			}
			set
			{
				this.hideCutText = !value;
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

		public string LFN
		{
			get
			{
				return this.lfn;
			}
			set
			{
				this.lfn = value;
			}
		}

		public bool LFNB
		{
			get
			{
				return this.lfnb;
			}
			set
			{
				this.lfnb = value;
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

		public bool DemoMode
		{
			get
			{
				return this.demoMode;
			}
			set
			{
				this.demoMode = value;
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

		/// <summary>
		/// The range text is stored as given. Its format is neither parsed nor checked here.
		/// </summary>
		public string PageRanges
		{
			get
			{
				return this.pageRanges;
			}
			set
			{
				this.pageRanges = value;
			}
		}

		public string WindowStatus
		{
			get
			{
				return this.windowStatus;
			}
			set
			{
				this.windowStatus = value;
			}
		}

		public bool EnableOfflineMode
		{
			get
			{
				return this.enableOfflineMode;
			}
			set
			{
				this.enableOfflineMode = value;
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

		/// <summary>
		/// Stores and returns the array reference itself, so later changes to the caller's array
		/// elements show through this property.
		/// </summary>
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

		/// <summary>
		/// Starts as null, unlike StartupScript, which starts as an empty string.
		/// </summary>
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

		/// <summary>
		/// Can be replaced, including with null. Code that reads it cannot rely on the non-null
		/// default once a caller has assigned it.
		/// </summary>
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

		/// <summary>
		/// The Blink and CEF path properties store whatever string they are given, with no
		/// existence or format check.
		/// </summary>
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
	}
}
