/*
 * A mutable bag of conversion settings: each setting lives in a private field with its default set
 * by an initializer and is read back through a public property or an internal Get/Set pair. Nearly
 * every setter stores its value unchanged; only the JPEG level, the static concurrency limit and
 * the inverted cut-text flag transform input. Nested option objects and the HTTP collections are
 * built once per instance and handed out by reference, so callers configure them in place. The
 * content URL and content HTML fields are kept paired by their setters. Nothing here runs a
 * conversion; it only holds the values that other code reads.
 */
using System.Collections.Specialized;
using System.Drawing;

namespace SelectPdf
{
	public class HtmlToPdfOptions
	{
		/// <summary>
		/// Every field carries DebuggerBrowsable Never, so a debugger shows only the properties and
		/// not these backing fields. The four margins are plain ints with no range check anywhere
		/// in this class, so negative or very large values are kept as given.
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
		/// Starts at Normal; the setter accepts any enum value, including one outside the defined
		/// members.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfCompressionLevel pdfCompressionLevel = PdfCompressionLevel.Normal;

		/// <summary>
		/// JPEG compression is on by default at level 10; the property setter keeps any later level
		/// within 0 to 100.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool jpegCompressionEnabled = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int jpegCompressionLevel = 10;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool displayHeader;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool displayFooter;

		/// <summary>
		/// SizeF is a struct, so this field holds its own copy of DefaultValues.PageCustomSize
		/// taken when the instance is built.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private SizeF pdfPageCustomSize = DefaultValues.PageCustomSize;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfPageSize pdfPageSize = PdfPageSize.A4;

		/// <summary>
		/// No initializer, so orientation starts at the enum's zero value; autoFitHeight,
		/// secureProtocol, cssMediaType, startupMode, pdfStandard and colorSpace start the same
		/// way.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfPageOrientation pdfPageOrientation;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool embedFonts;

		/// <summary>
		/// Width fitting defaults to ShrinkOnly, while autoFitHeight below is left at the enum's
		/// zero value, so the two axes start with different modes.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfPageFitMode autoFitWidth = HtmlToPdfPageFitMode.ShrinkOnly;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfPageFitMode autoFitHeight;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool externalLinksEnabled = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool internalLinksEnabled = true;

		/// <summary>
		/// pageBreakEnabled, waitForLoadEnabled, pageScriptText and pageStyleText are reachable
		/// only through the internal Get/Set pairs, so code outside this assembly cannot read or
		/// change them.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool pageBreakEnabled;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool waitForLoadEnabled;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string pageScriptText;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string pageStyleText;

		/// <summary>
		/// Width starts at 1024 while webPageHeight starts at 0; neither property checks for zero
		/// or negative values.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int webPageWidth = 1024;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int webPageHeight;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool webPageFixedSize;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool drawBackground = true;

		/// <summary>
		/// minPageLoadTime starts at 0 and maxPageLoadTime at 60; no code here keeps the minimum
		/// below the maximum, so a minimum of 90 with a maximum of 60 is stored as is.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int minPageLoadTime;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int maxPageLoadTime = 60;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private SecureProtocol secureProtocol;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool keepTextsTogether = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool keepImagesTogether;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool javaScriptEnabled = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool pluginsEnabled = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool renderPageOnTimeout;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool scaleImages;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool denyLocalFileAccess;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfCssMediaType cssMediaType;

		/// <summary>
		/// The three collections are created per instance and exposed through get-only properties,
		/// so callers can add entries but never swap the collection; NameValueCollection.Add
		/// appends to an existing key, so adding the same name twice keeps both values.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private NameValueCollection httpHeaders = new NameValueCollection();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private NameValueCollection httpCookies = new NameValueCollection();

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private NameValueCollection httpPostParameters = new NameValueCollection();

		/// <summary>
		/// contentUrl and contentHtml are written together by SetContentUrl and SetContentHtml,
		/// which keeps them describing the same source.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string contentUrl;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string contentHtml;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private HtmlToPdfStartupMode startupMode;

		/// <summary>
		/// Starts as an empty string rather than null, so GetClientState returns a non-null value
		/// until SetClientState stores something else.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string clientState = string.Empty;

		/// <summary>
		/// These nested option objects are built eagerly per instance, and every one except
		/// loginOptions has no setter, so their getters never return null.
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
		private PdfExtraOptions extraOptions = new PdfExtraOptions();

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

		/// <summary>
		/// Off by default; PageBreaksEnhancedAlgorithm reads and writes it with no checks.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool pageBreaksEnhancedAlgorithm;

		/// <summary>
		/// Stored as the opposite of the public DisplayCutText property; starting at true means
		/// DisplayCutText reads false by default.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool hideCutText = true;

		/// <summary>
		/// Static, so one limit of 4 is shared by every HtmlToPdfOptions instance in the app
		/// domain; setting it through any code path changes it for all of them.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private static int maximumConcurrentConversions = 4;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool allowContentHeightResize = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool sandboxEnabled;

		/// <summary>
		/// Defaults to WebKit; the Blink and CEF path fields further down are stored on their own
		/// and nothing here ties them to this choice.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private RenderingEngine renderingEngine = SelectPdf.RenderingEngine.WebKit;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int maxConversionTime = 60;

		/// <summary>
		/// lfn and lfnb are only stored and returned by LFN and LFNB; no code in this class reads
		/// them.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string lfn;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool lfnb;

		/// <summary>
		/// Managed content trimming is on by default, with the mode set to Ink.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool managedContentTrimming = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private ManagedContentTrimmingMode managedContentTrimmingMode = SelectPdf.ManagedContentTrimmingMode.Ink;

		/// <summary>
		/// Lazy image loading is on by default with a delay of 50, and the delay property accepts
		/// any int.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool lazyImagesLoadingEnabled = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int lazyImagesLoadingDelay = 50;

		/// <summary>
		/// pageRanges and windowStatus start as empty strings, not null.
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
		/// The Blink launch settings default to 5000, 5 and 1000; their properties store any int
		/// without bounds checks.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int blinkEngineLaunchTimeout = 5000;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int blinkEngineLaunchMaxTries = 5;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int blinkMaxThreadPoolWorkers = 1000;

		/// <summary>
		/// Starts as an empty array, so readers can iterate it without a null check unless a caller
		/// later assigns null.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string[] clickElementsSelectors = new string[0];

		/// <summary>
		/// The click step defaults to 20 before and 200 after.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int clickElementsDelayBefore = 20;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int clickElementsDelayAfter = 200;

		/// <summary>
		/// postLoadingScript starts as null, and its following delay defaults to 20.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string postLoadingScript;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int postLoadingScriptDelayAfter = 20;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string customCss;

		/// <summary>
		/// Created eagerly like the other nested options, but unlike them it has a setter, so the
		/// whole object can be replaced.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private LoginOptions loginOptions = new LoginOptions();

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

		public int MarginLeft
		{
			get
			{
				return marginLeft;
			}
			set
			{
				marginLeft = value;
			}
		}

		public int MarginRight
		{
			get
			{
				return marginRight;
			}
			set
			{
				marginRight = value;
			}
		}

		public int MarginTop
		{
			get
			{
				return marginTop;
			}
			set
			{
				marginTop = value;
			}
		}

		public int MarginBottom
		{
			get
			{
				return marginBottom;
			}
			set
			{
				marginBottom = value;
			}
		}

		public PdfCompressionLevel PdfCompressionLevel
		{
			get
			{
				return pdfCompressionLevel;
			}
			set
			{
				pdfCompressionLevel = value;
			}
		}

		public bool JpegCompressionEnabled
		{
			get
			{
				return jpegCompressionEnabled;
			}
			set
			{
				jpegCompressionEnabled = value;
			}
		}

		/// <summary>
		/// The setter clamps to 0 to 100 instead of rejecting input; the getter returns the clamped
		/// value.
		/// </summary>
		public int JpegCompressionLevel
		{
			get
			{
				return jpegCompressionLevel;
			}
			set
			{
				// The two checks are independent: -5 becomes 0, 150 becomes 100 and 55 passes both
				// unchanged.
				if (value < 0)
				{
					value = 0;
				}
				if (value > 100)
				{
					value = 100;
				}
				jpegCompressionLevel = value;
			}
		}

		public PdfPageSize PdfPageSize
		{
			get
			{
				return pdfPageSize;
			}
			set
			{
				pdfPageSize = value;
			}
		}

		public SizeF PdfPageCustomSize
		{
			get
			{
				return pdfPageCustomSize;
			}
			set
			{
				pdfPageCustomSize = value;
			}
		}

		/// <summary>
		/// Width and height fitting are separate settings; changing one leaves the other untouched.
		/// </summary>
		public HtmlToPdfPageFitMode AutoFitWidth
		{
			get
			{
				return autoFitWidth;
			}
			set
			{
				autoFitWidth = value;
			}
		}

		public HtmlToPdfPageFitMode AutoFitHeight
		{
			get
			{
				return autoFitHeight;
			}
			set
			{
				autoFitHeight = value;
			}
		}

		public PdfPageOrientation PdfPageOrientation
		{
			get
			{
				return pdfPageOrientation;
			}
			set
			{
				pdfPageOrientation = value;
			}
		}

		public bool DisplayHeader
		{
			get
			{
				return displayHeader;
			}
			set
			{
				displayHeader = value;
			}
		}

		public bool DisplayFooter
		{
			get
			{
				return displayFooter;
			}
			set
			{
				displayFooter = value;
			}
		}

		public bool EmbedFonts
		{
			get
			{
				return embedFonts;
			}
			set
			{
				embedFonts = value;
			}
		}

		public bool ExternalLinksEnabled
		{
			get
			{
				return externalLinksEnabled;
			}
			set
			{
				externalLinksEnabled = value;
			}
		}

		public bool InternalLinksEnabled
		{
			get
			{
				return internalLinksEnabled;
			}
			set
			{
				internalLinksEnabled = value;
			}
		}

		public int WebPageWidth
		{
			get
			{
				return webPageWidth;
			}
			set
			{
				webPageWidth = value;
			}
		}

		public int WebPageHeight
		{
			get
			{
				return webPageHeight;
			}
			set
			{
				webPageHeight = value;
			}
		}

		public bool WebPageFixedSize
		{
			get
			{
				return webPageFixedSize;
			}
			set
			{
				webPageFixedSize = value;
			}
		}

		/// <summary>
		/// Returns null after SetContentHtml, because that method clears the URL.
		/// </summary>
		internal string GetContentUrl()
		{
			return contentUrl;
		}

		/// <summary>
		/// Stores the URL first, then replaces contentHtml with whatever ContentHelper.ReadContent
		/// returns for it, so any HTML set earlier through SetContentHtml is discarded.
		/// </summary>
		internal void SetContentUrl(string value)
		{
			contentUrl = value;
			contentHtml = ContentHelper.ReadContent(value);
		}

		/// <summary>
		/// Reads the same field as GetContentUrl, so the two always return the same value.
		/// </summary>
		internal string GetHtmlUrl()
		{
			return contentUrl;
		}

		internal string GetContentHtml()
		{
			return contentHtml;
		}

		/// <summary>
		/// Clearing the URL keeps the pair from mixing a URL from one source with HTML from
		/// another; a later SetContentUrl refills both fields.
		/// </summary>
		internal void SetContentHtml(string value)
		{
			contentHtml = value;
			contentUrl = null;
		}

		internal HtmlToPdfStartupMode GetStartupMode()
		{
			return startupMode;
		}

		/// <summary>
		/// Only an internal setter exists, so the startup mode can be changed only from inside this
		/// assembly.
		/// </summary>
		internal void SetStartupMode(HtmlToPdfStartupMode value)
		{
			startupMode = value;
		}

		internal string GetClientState()
		{
			return clientState;
		}

		/// <summary>
		/// Accepts any string, including null, which would replace the empty-string default.
		/// </summary>
		internal void SetClientState(string value)
		{
			clientState = value;
		}

		public bool KeepTextsTogether
		{
			get
			{
				return keepTextsTogether;
			}
			set
			{
				keepTextsTogether = value;
			}
		}

		public bool KeepImagesTogether
		{
			get
			{
				return keepImagesTogether;
			}
			set
			{
				keepImagesTogether = value;
			}
		}

		public bool JavaScriptEnabled
		{
			get
			{
				return javaScriptEnabled;
			}
			set
			{
				javaScriptEnabled = value;
			}
		}

		public bool PluginsEnabled
		{
			get
			{
				return pluginsEnabled;
			}
			set
			{
				pluginsEnabled = value;
			}
		}

		public HtmlToPdfCssMediaType CssMediaType
		{
			get
			{
				return cssMediaType;
			}
			set
			{
				cssMediaType = value;
			}
		}

		public bool RenderPageOnTimeout
		{
			get
			{
				return renderPageOnTimeout;
			}
			set
			{
				renderPageOnTimeout = value;
			}
		}

		public bool ScaleImages
		{
			get
			{
				return scaleImages;
			}
			set
			{
				scaleImages = value;
			}
		}

		public bool DenyLocalFileAccess
		{
			get
			{
				return denyLocalFileAccess;
			}
			set
			{
				denyLocalFileAccess = value;
			}
		}

		public bool DrawBackground
		{
			get
			{
				return drawBackground;
			}
			set
			{
				drawBackground = value;
			}
		}

		/// <summary>
		/// Returns the live collection owned by this instance, so entries a caller adds are seen by
		/// every later read of the property.
		/// </summary>
		public NameValueCollection HttpCookies
		{
			get
			{
				return httpCookies;
			}
		}

		public NameValueCollection HttpHeaders
		{
			get
			{
				return httpHeaders;
			}
		}

		public NameValueCollection HttpPostParameters
		{
			get
			{
				return httpPostParameters;
			}
		}

		public int MinPageLoadTime
		{
			get
			{
				return minPageLoadTime;
			}
			set
			{
				minPageLoadTime = value;
			}
		}

		public int MaxPageLoadTime
		{
			get
			{
				return maxPageLoadTime;
			}
			set
			{
				maxPageLoadTime = value;
			}
		}

		public int MaxConversionTime
		{
			get
			{
				return maxConversionTime;
			}
			set
			{
				maxConversionTime = value;
			}
		}

		public SecureProtocol SecureProtocol
		{
			get
			{
				return secureProtocol;
			}
			set
			{
				secureProtocol = value;
			}
		}

		/// <summary>
		/// Get-only, so the authentication object stays the one built with this instance and is
		/// configured by setting its own members.
		/// </summary>
		public HtmlToPdfAuthenticationOptions Authentication
		{
			get
			{
				return authentication;
			}
		}

		/// <summary>
		/// Like Authentication, SecurityOptions and PdfBookmarkOptions, this always returns the
		/// same instance-owned object, never a copy.
		/// </summary>
		public HtmlToPdfDocumentInformation PdfDocumentInformation
		{
			get
			{
				return documentInformation;
			}
		}

		public PdfSecurityOptions SecurityOptions
		{
			get
			{
				return securityOptions;
			}
		}

		public PdfBookmarkOptions PdfBookmarkOptions
		{
			get
			{
				return bookmarkOptions;
			}
		}

		/// <summary>
		/// Internal accessor for the hidden-elements object; it returns the single instance created
		/// with these options.
		/// </summary>
		internal HiddenWebElements GetHiddenWebElements()
		{
			return hiddenWebElements;
		}

		public HtmlToPdfViewerPreferences ViewerPreferences
		{
			get
			{
				return viewerPreferences;
			}
		}

		/// <summary>
		/// Returns the instance-owned proxy options object, so settings made on it persist for this
		/// HtmlToPdfOptions.
		/// </summary>
		public HtmlToPdfProxyOptions ProxyOptions
		{
			get
			{
				return proxyOptions;
			}
		}

		public PdfStandard PdfStandard
		{
			get
			{
				return pdfStandard;
			}
			set
			{
				pdfStandard = value;
			}
		}

		public PdfColorSpace ColorSpace
		{
			get
			{
				return colorSpace;
			}
			set
			{
				colorSpace = value;
			}
		}

		/// <summary>
		/// A static property, so it can be read and set without an instance, and a change applies
		/// to all instances.
		/// </summary>
		public static int MaximumConcurrentConversions
		{
			get
			{
				return maximumConcurrentConversions;
			}
			set
			{
				// Zero or a negative value removes the practical limit: 0 or -3 stores
				// int.MaxValue (2147483647), while 8 is stored as 8.
				if (value <= 0)
				{
					maximumConcurrentConversions = int.MaxValue;
				}
				else
				{
					maximumConcurrentConversions = value;
				}
			}
		}

		internal bool GetPageBreakEnabled()
		{
			return pageBreakEnabled;
		}

		internal void SetPageBreakEnabled(bool value)
		{
			pageBreakEnabled = value;
		}

		internal bool GetWaitForLoadEnabled()
		{
			return waitForLoadEnabled;
		}

		internal void SetWaitForLoadEnabled(bool value)
		{
			waitForLoadEnabled = value;
		}

		internal string GetPageScriptText()
		{
			return pageScriptText;
		}

		internal void SetPageScriptText(string value)
		{
			pageScriptText = value;
		}

		internal string GetPageStyleText()
		{
			return pageStyleText;
		}

		internal void SetPageStyleText(string value)
		{
			pageStyleText = value;
		}

		/// <summary>
		/// Internal access to the extra options object; as with the other nested objects, the
		/// caller gets the same instance every time.
		/// </summary>
		internal PdfExtraOptions GetExtraOptions()
		{
			return extraOptions;
		}

		public bool PageBreaksEnhancedAlgorithm
		{
			get
			{
				return pageBreaksEnhancedAlgorithm;
			}
			set
			{
				pageBreaksEnhancedAlgorithm = value;
			}
		}

		/// <summary>
		/// Inverts the stored flag both ways, so DisplayCutText and hideCutText can never agree.
		/// </summary>
		public bool DisplayCutText
		{
			get
			{
				// With the default hideCutText of true this returns false.
				return !hideCutText;
			}
			set
			{
				// Setting true stores false in hideCutText, and setting false stores true.
				hideCutText = !value;
			}
		}

		public RenderingEngine RenderingEngine
		{
			get
			{
				return renderingEngine;
			}
			set
			{
				renderingEngine = value;
			}
		}

		public string LFN
		{
			get
			{
				return lfn;
			}
			set
			{
				lfn = value;
			}
		}

		public bool LFNB
		{
			get
			{
				return lfnb;
			}
			set
			{
				lfnb = value;
			}
		}

		public bool AllowContentHeightResize
		{
			get
			{
				return allowContentHeightResize;
			}
			set
			{
				allowContentHeightResize = value;
			}
		}

		/// <summary>
		/// ManagedContentTrimming and ManagedContentTrimmingMode are stored separately; setting the
		/// mode does not turn trimming on.
		/// </summary>
		public bool ManagedContentTrimming
		{
			get
			{
				return managedContentTrimming;
			}
			set
			{
				managedContentTrimming = value;
			}
		}

		public ManagedContentTrimmingMode ManagedContentTrimmingMode
		{
			get
			{
				return managedContentTrimmingMode;
			}
			set
			{
				managedContentTrimmingMode = value;
			}
		}

		/// <summary>
		/// Sandbox state has only internal accessors and starts false.
		/// </summary>
		internal bool GetSandboxEnabled()
		{
			return sandboxEnabled;
		}

		internal void SetSandboxEnabled(bool value)
		{
			sandboxEnabled = value;
		}

		public bool LazyImagesLoadingEnabled
		{
			get
			{
				return lazyImagesLoadingEnabled;
			}
			set
			{
				lazyImagesLoadingEnabled = value;
			}
		}

		public int LazyImagesLoadingDelay
		{
			get
			{
				return lazyImagesLoadingDelay;
			}
			set
			{
				lazyImagesLoadingDelay = value;
			}
		}

		/// <summary>
		/// Stored as free text; this class does not parse or validate the range syntax.
		/// </summary>
		public string PageRanges
		{
			get
			{
				return pageRanges;
			}
			set
			{
				pageRanges = value;
			}
		}

		/// <summary>
		/// Any string is accepted, and the empty-string default is kept until a caller assigns
		/// another value.
		/// </summary>
		public string WindowStatus
		{
			get
			{
				return windowStatus;
			}
			set
			{
				windowStatus = value;
			}
		}

		public bool EnableOfflineMode
		{
			get
			{
				return enableOfflineMode;
			}
			set
			{
				enableOfflineMode = value;
			}
		}

		public bool WebGlEnabled
		{
			get
			{
				return webGlEnabled;
			}
			set
			{
				webGlEnabled = value;
			}
		}

		/// <summary>
		/// No lower bound is enforced, so zero or negative timeouts and try counts are stored as
		/// given.
		/// </summary>
		public int BlinkEngineLaunchTimeout
		{
			get
			{
				return blinkEngineLaunchTimeout;
			}
			set
			{
				blinkEngineLaunchTimeout = value;
			}
		}

		public int BlinkEngineLaunchMaxTries
		{
			get
			{
				return blinkEngineLaunchMaxTries;
			}
			set
			{
				blinkEngineLaunchMaxTries = value;
			}
		}

		public int BlinkMaxThreadPoolWorkers
		{
			get
			{
				return blinkMaxThreadPoolWorkers;
			}
			set
			{
				blinkMaxThreadPoolWorkers = value;
			}
		}

		/// <summary>
		/// Arrays are reference types, so the setter keeps the caller's array itself; later edits
		/// to that array's elements show through this property.
		/// </summary>
		public string[] ClickElementsSelectors
		{
			get
			{
				return clickElementsSelectors;
			}
			set
			{
				clickElementsSelectors = value;
			}
		}

		/// <summary>
		/// The delay before and the delay after a click are separate ints with no bounds checks.
		/// </summary>
		public int ClickElementsDelayBefore
		{
			get
			{
				return clickElementsDelayBefore;
			}
			set
			{
				clickElementsDelayBefore = value;
			}
		}

		public int ClickElementsDelayAfter
		{
			get
			{
				return clickElementsDelayAfter;
			}
			set
			{
				clickElementsDelayAfter = value;
			}
		}

		/// <summary>
		/// The script text is stored verbatim; nothing here checks or runs it.
		/// </summary>
		public string PostLoadingScript
		{
			get
			{
				return postLoadingScript;
			}
			set
			{
				postLoadingScript = value;
			}
		}

		public int PostLoadingScriptDelayAfter
		{
			get
			{
				return postLoadingScriptDelayAfter;
			}
			set
			{
				postLoadingScriptDelayAfter = value;
			}
		}

		public string CustomCSS
		{
			get
			{
				return customCss;
			}
			set
			{
				customCss = value;
			}
		}

		/// <summary>
		/// Replaces the whole login object with no null check, so assigning null makes the getter
		/// return null from then on.
		/// </summary>
		public LoginOptions LoginOptions
		{
			get
			{
				return loginOptions;
			}
			set
			{
				loginOptions = value;
			}
		}

		/// <summary>
		/// Stored as given; this class neither parses nor checks the endpoint string.
		/// </summary>
		public string ExternalBrowserEndpoint
		{
			get
			{
				return externalBrowserEndpoint;
			}
			set
			{
				externalBrowserEndpoint = value;
			}
		}

		/// <summary>
		/// The Blink and CEF path properties only store strings and never check that the paths
		/// exist.
		/// </summary>
		public string BlinkEnginePath
		{
			get
			{
				return blinkEnginePath;
			}
			set
			{
				blinkEnginePath = value;
			}
		}

		public string BlinkEngineTemporaryFilesPath
		{
			get
			{
				return blinkEngineTemporaryFilesPath;
			}
			set
			{
				blinkEngineTemporaryFilesPath = value;
			}
		}

		public string CefEnginePath
		{
			get
			{
				return cefEnginePath;
			}
			set
			{
				cefEnginePath = value;
			}
		}

		public string CefEngineTemporaryFilesPath
		{
			get
			{
				return cefEngineTemporaryFilesPath;
			}
			set
			{
				cefEngineTemporaryFilesPath = value;
			}
		}
	}
}
