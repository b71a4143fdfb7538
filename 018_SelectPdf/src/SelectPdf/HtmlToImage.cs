/*
 * Holds the settings for turning a URL or an HTML string into an image and sends each conversion
 * down one of three rendering paths. Options live either in private fields or in a shared
 * BrowserOptions object, and nothing is read until a conversion runs, so properties can be set in
 * any order before ConvertUrl or ConvertHtmlString. The public Convert methods wait on the
 * semaphore from HtmlToPdf.GetConversionSemaphore and pick a renderer by RenderingEngine: a
 * BlinkRenderer, CEF converter settings, or a ConversionJob whose first page image is returned.
 * The internal Fetch methods build ConversionJob requests directly and return page images with
 * reports and compiled CSS for document building. Several of them also rewrite viewport fields on
 * this instance, and later calls keep seeing those values.
 */
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Drawing;
using System.IO;

namespace SelectPdf
{
	/// <summary>
	/// The instance has no lock of its own, and conversions write MaxViewportHeight, FitToPage and
	/// ViewportScale on it, so concurrent calls on one instance see each other's values.
	/// </summary>
	public class HtmlToImage
	{
		string additionalOptions;

		/// <summary>
		/// Page size in points, used by the CEF-format fetch requests and the render options;
		/// ApplyViewportScale falls back to this default when a value of zero or less is set.
		/// </summary>
		internal int PageWidthPoints = 595;

		internal int PageHeightPoints = 842;

		/// <summary>
		/// Clip margins are sent only by the WithLog fetch methods; every other request sends zeros
		/// in these positions.
		/// </summary>
		internal int ClipLeft = 0;

		internal int ClipTop = 0;

		internal int ClipRight = 0;

		internal int ClipBottom = 0;

		/// <summary>
		/// ApplyViewportScale sets this to 1 and nothing here resets it, so once any WithErrors or
		/// WithLog fetch has run, later WithLog requests on this instance keep fit-to-page on.
		/// </summary>
		internal int FitToPage = 0;

		/// <summary>
		/// Holds the last scale handed to ApplyViewportScale; it stays zero until one of those
		/// fetches runs.
		/// </summary>
		internal int ViewportScale = 0;

		/// <summary>
		/// The stored path is passed to conversion requests and CEF options; file logging itself
		/// comes from the provider that the LogFilePath setter adds.
		/// </summary>
		string logFilePath;

		ILoggerFactory loggerFactory;

		ILogger logger;

		/// <summary>
		/// The id and the selector are kept in step by the setters below: setting an id derives the
		/// selector, and setting a selector clears the id.
		/// </summary>
		string visibleElementId;

		string visibleElementSelector;

		HtmlToPdfStartupMode startupMode;

		private string startupScript = string.Empty;

		/// <summary>
		/// Browser window width, 1024 by default; ApplyViewportScale treats zero or less as 1024.
		/// </summary>
		int webPageWidth;

		int webPageHeight;

		/// <summary>
		/// Becomes true whenever a positive height is set through a constructor or WebPageHeight,
		/// but only WebPageFixedSize can turn it off again.
		/// </summary>
		bool webPageFixedSize;

		HtmlToPdfProxyOptions proxyOptions;

		bool drawBackground = true;

		/// <summary>
		/// Only CreateCefSettings copies this value; the other paths do not read it.
		/// </summary>
		int maxConversionTime = 60;

		/// <summary>
		/// Shared holder for browser settings. Many public properties are thin wrappers over it,
		/// and the Fetch methods overwrite its MaxViewportHeight.
		/// </summary>
		BrowserOptions browserOptions;

		private RenderingEngine renderingEngine;

		private bool lazyImagesLoadingEnabled = true;

		private int lazyImagesLoadingDelay = 50;

		private string windowStatus = string.Empty;

		private bool enableOfflineMode = false;

		private bool webGlEnabled = false;

		private int blinkEngineLaunchTimeout = 5000;

		private int blinkEngineLaunchMaxTries = 5;

		private int blinkMaxThreadPoolWorkers = 1000;

		/// <summary>
		/// Starts as an empty array rather than null; the setter accepts any value, null included,
		/// and hands it on unchanged.
		/// </summary>
		private string[] clickElementsSelectors = new string[0];

		private int clickElementsDelayBefore = 20;

		private int clickElementsDelayAfter = 200;

		private string postLoadingScript;

		private int postLoadingScriptDelayAfter = 20;

		private string customCss;

		/// <summary>
		/// Created up front so the login block in both option builders runs by default; assigning
		/// null makes them skip the login settings.
		/// </summary>
		private LoginOptions loginOptions = new LoginOptions();

		private string externalBrowserEndpoint;

		private string blinkEnginePath;

		private string blinkEngineTemporaryFilesPath;

		private string cefEnginePath;

		private string cefEngineTemporaryFilesPath;

		/// <summary>
		/// Sets the defaults, then builds a new LoggerFactory with no providers, so log output goes
		/// nowhere until LogFilePath or SetLoggerFactory supplies one.
		/// </summary>
		public HtmlToImage()
		{
			webPageWidth = 1024;
			webPageHeight = 0;
			webPageFixedSize = false;
			proxyOptions = new HtmlToPdfProxyOptions();
			browserOptions = new BrowserOptions();
			// WebKit is the default engine, and ConvertUrl and ConvertHtmlString send it down the
			// BlinkRenderer path.
			RenderingEngine = global::SelectPdf.RenderingEngine.WebKit;
			logFilePath = null;
			loggerFactory = new LoggerFactory();
			logger = loggerFactory.CreateLogger<HtmlToImage>();
		}

		/// <summary>
		/// The chained constructor runs first, so this width replaces its default of 1024 and every
		/// other default stays.
		/// </summary>
		public HtmlToImage(int webPageWidth)
		: this()
		{
			this.webPageWidth = webPageWidth;
		}

		public HtmlToImage(int webPageWidth, int webPageHeight)
		: this()
		{
			this.webPageHeight = webPageHeight;
			this.webPageWidth = webPageWidth;
			// A height of zero or less leaves the page height free; a positive height also fixes
			// the size.
			if (this.webPageHeight > 0)
			{
				webPageFixedSize = true;
			}
		}

		/// <summary>
		/// Derives a maximum viewport height from the page aspect ratio: the pixel height that
		/// matches the window width, times scale, minus 64, clamped to 1000..32000. With the
		/// defaults (width 1024, page 595 by 842), integer division gives 842*1024/595 = 1449, and
		/// scale 5 gives 5*1449-64 = 7181.
		/// </summary>
		private void ApplyViewportScale(int scale)
		{
			// Values of zero or less fall back to defaults, so the division below never divides by
			// zero.
			int num = ((webPageWidth <= 0) ? 1024 : webPageWidth);
			int num2 = ((PageWidthPoints <= 0) ? 595 : PageWidthPoints);
			int num3 = ((PageHeightPoints <= 0) ? 842 : PageHeightPoints);
			// The math is done in long so that large widths or scales cannot overflow int before
			// the clamp.
			long num4 = (long)num3 * (long)num / (long)num2;
			long num5 = (long)scale * num4 - 64;
			if (num5 < 1000)
			{
				num5 = 1000L;
			}
			if (num5 > 32000)
			{
				num5 = 32000L;
			}
			// The clamp makes this cast to int lossless. FitToPage and ViewportScale are set here
			// for the WithLog requests to send.
			browserOptions.MaxViewportHeight = (int)num5;
			FitToPage = 1;
			ViewportScale = scale;
		}

		/// <summary>
		/// Every WithErrors and WithLog fetch calls this, so each starts from scale 5 whatever was
		/// applied before.
		/// </summary>
		private void ApplyDefaultViewportScale()
		{
			ApplyViewportScale(5);
		}

		/// <summary>
		/// A null factory is replaced by an empty one, so logger is never null. Providers added
		/// earlier through LogFilePath belong to the old factory, so set LogFilePath after this
		/// call to keep file logging.
		/// </summary>
		internal void SetLoggerFactory(ILoggerFactory factory)
		{
			ILoggerFactory loggerFactory = factory;
			if (factory == null)
			{
				loggerFactory = new LoggerFactory();
			}
			this.loggerFactory = loggerFactory;
			logger = this.loggerFactory.CreateLogger<HtmlToImage>();
		}

		public string LogFilePath
		{
			get
			{
				return logFilePath;
			}
			set
			{
				// Assigning the current path again does nothing. Each new non-empty path adds
				// another FileLoggerProvider to the current factory. Assigning null or empty only
				// clears the stored path and leaves providers already added in place.
				if (string.Equals(logFilePath, value))
				{
					return;
				}
				logFilePath = value;
				if (!string.IsNullOrEmpty(logFilePath))
				{
					loggerFactory.AddProvider(new FileLoggerProvider(logFilePath));
				}
			}
		}

		public string VisibleWebElementId
		{
			get
			{
				return visibleElementId;
			}
			set
			{
				visibleElementId = value;
				// The selector is derived from the id so that the renderers can work from the
				// selector alone; CreateRenderOptions reads only the selector.
				visibleElementSelector = ContentHelper.GetSelector(value);
			}
		}

		/// <summary>
		/// Stores both values exactly as given, without deriving or clearing either one, unlike the
		/// two public setters.
		/// </summary>
		internal void SetVisibleElement(string elementId, string elementSelector)
		{
			visibleElementId = elementId;
			visibleElementSelector = elementSelector;
		}

		public string VisibleWebElementSelector
		{
			get
			{
				return visibleElementSelector;
			}
			set
			{
				visibleElementSelector = value;
				// Because the id is cleared, the selector set last is what GetSelector receives in
				// the Fetch requests.
				visibleElementId = null;
			}
		}

		public HtmlToPdfStartupMode StartupMode
		{
			get
			{
				return startupMode;
			}
			set
			{
				startupMode = value;
			}
		}

		/// <summary>
		/// Sent both in the ConversionJob requests and in the render options; the default is empty
		/// rather than null.
		/// </summary>
		public string StartupScript
		{
			get
			{
				return startupScript;
			}
			set
			{
				startupScript = value;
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
				// Setting zero or less leaves WebPageFixedSize as it was.
				if (webPageHeight > 0)
				{
					webPageFixedSize = true;
				}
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
		/// This and the similar properties below read and write browserOptions directly, so each
		/// value is shared with every request built from it.
		/// </summary>
		public bool JavaScriptEnabled
		{
			get
			{
				return browserOptions.JavaScriptEnabled;
			}
			set
			{
				browserOptions.JavaScriptEnabled = value;
			}
		}

		public bool PluginsEnabled
		{
			get
			{
				return browserOptions.PluginsEnabled;
			}
			set
			{
				browserOptions.PluginsEnabled = value;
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
		/// Internal accessors for the wait-for-render flag, which has no public property;
		/// CreateRenderOptions reads it through GetWaitForRender.
		/// </summary>
		internal bool GetWaitForRender()
		{
			return browserOptions.WaitForRender;
		}

		internal void SetWaitForRender(bool waitForRender)
		{
			browserOptions.WaitForRender = waitForRender;
		}

		/// <summary>
		/// Read-only: callers edit the returned object, and each conversion reads its host, port,
		/// user name and password at that moment.
		/// </summary>
		public HtmlToPdfProxyOptions ProxyOptions
		{
			get
			{
				return proxyOptions;
			}
		}

		public string AuthenticationUsername
		{
			get
			{
				return browserOptions.AuthenticationUsername;
			}
			set
			{
				browserOptions.AuthenticationUsername = value;
			}
		}

		public string AuthenticationPassword
		{
			get
			{
				return browserOptions.AuthenticationPassword;
			}
			set
			{
				browserOptions.AuthenticationPassword = value;
			}
		}

		public int MinPageLoadTime
		{
			get
			{
				return browserOptions.MinPageLoadTime;
			}
			set
			{
				browserOptions.MinPageLoadTime = value;
			}
		}

		public int MaxPageLoadTime
		{
			get
			{
				return browserOptions.MaxPageLoadTime;
			}
			set
			{
				browserOptions.MaxPageLoadTime = value;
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
				return browserOptions.SecureProtocol;
			}
			set
			{
				browserOptions.SecureProtocol = value;
			}
		}

		/// <summary>
		/// No setter: callers add entries to the collection held by browserOptions, and that same
		/// collection object is handed to the requests and to the render options.
		/// </summary>
		public NameValueCollection HttpCookies
		{
			get
			{
				return browserOptions.HttpCookies;
			}
		}

		public NameValueCollection HttpHeaders
		{
			get
			{
				return browserOptions.HttpHeaders;
			}
		}

		public NameValueCollection HttpPostParameters
		{
			get
			{
				return browserOptions.HttpPostParameters;
			}
		}

		/// <summary>
		/// Returns the live object, so changes the caller makes affect later conversions.
		/// </summary>
		internal BrowserOptions GetBrowserOptions()
		{
			return browserOptions;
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

		public bool DenyLocalFileAccess
		{
			get
			{
				return browserOptions.DenyLocalFileAccess;
			}
			set
			{
				browserOptions.DenyLocalFileAccess = value;
			}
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

		/// <summary>
		/// Waits on the HtmlToPdf semaphore, then renders with the engine chosen by
		/// RenderingEngine. Any engine value other than WebKit or Chromium goes through FetchPages
		/// and returns only the first page's image.
		/// </summary>
		public global::System.Drawing.Image ConvertUrl(string url)
		{
			global::System.Drawing.Image result = null;
			ConversionReport temp = null;
			bool rpt = false;
			// If waiting on the semaphore throws, rpt marks the slot as not taken. The conversion
			// still runs, but the finally block skips Release so it does not give back a count it
			// never took.
			try
			{
				HtmlToPdf.GetConversionSemaphore().WaitOne();
			}
			catch
			{
				rpt = true;
			}
			try
			{
				if (RenderingEngine == RenderingEngine.WebKit)
				{
					result = RenderUrlBlink(url);
				}
				else if (RenderingEngine == RenderingEngine.Chromium)
				{
					result = RenderUrlCef(url);
				}
				else
				{
					// FetchPages throws when the job fails or yields no pages, so index 0 always
					// exists here; the report it captures is discarded.
					result = FetchPages(url, true, out temp)[0].GetImage();
				}
			}
			finally
			{
				if (!rpt)
				{
					try
					{
						// Exceptions from Release are swallowed, so a renderer exception already
						// in flight still propagates and a successful result is still returned.
						HtmlToPdf.GetConversionSemaphore().Release();
					}
					catch
					{
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Passes an empty base URL to the two-argument overload, so the semaphore and engine
		/// handling live in one place.
		/// </summary>
		public global::System.Drawing.Image ConvertHtmlString(string htmlString)
		{
			return ConvertHtmlString(htmlString, string.Empty);
		}

		/// <summary>
		/// Same flow as ConvertUrl, but for markup. The base URL goes to the renderer, and in the
		/// fallback path it serves both as the page base and as the base for HTML elements.
		/// </summary>
		public global::System.Drawing.Image ConvertHtmlString(string htmlString, string baseUrl)
		{
			global::System.Drawing.Image result = null;
			ConversionReport temp = null;
			bool rpt = false;
			try
			{
				HtmlToPdf.GetConversionSemaphore().WaitOne();
			}
			catch
			{
				rpt = true;
			}
			try
			{
				if (RenderingEngine == RenderingEngine.WebKit)
				{
					result = RenderHtmlBlink(htmlString, baseUrl);
				}
				else if (RenderingEngine == RenderingEngine.Chromium)
				{
					result = RenderHtmlCef(htmlString, baseUrl);
				}
				else
				{
					result = FetchHtmlPages(htmlString, baseUrl, baseUrl, true, out temp)[0].GetImage();
				}
			}
			finally
			{
				if (!rpt)
				{
					try
					{
						HtmlToPdf.GetConversionSemaphore().Release();
					}
					catch
					{
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Runs one ConversionJob for a URL and returns every page it produced, copied into a new
		/// array. It sets MaxViewportHeight to 8000 on the shared browserOptions before building
		/// the request, and it sends zeros for page size, clip, fit and scale.
		/// </summary>
		internal PageImage[] FetchPages(string url, bool captureTemporarlyHtmlString, out ConversionReport temporarlyHtmlString)
		{
			// This overrides any height left by ApplyViewportScale from an earlier fetch, and the
			// new value stays on the instance.
			browserOptions.MaxViewportHeight = 8000;
			temporarlyHtmlString = null;
			// The first four arguments carry either a URL or HTML with its two base URLs. Load
			// times are multiplied by 1000, the selector is built from both the id and the
			// selector, and local file access is denied if either the global flag or the instance
			// option asks for it.
			ConversionJob job = new ConversionJob(new ConversionRequest(
				url, null, null, null,
				ContentHelper.GetSelector(visibleElementId, visibleElementSelector),
				(uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000,
				logFilePath, ImageFormat2.BLINK,
				WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled,
				browserOptions.Viewport, browserOptions.PrimaryNameGroups, browserOptions.SecondaryNameGroups,
				new Credentials(browserOptions.AuthenticationUsername, browserOptions.AuthenticationPassword),
				new ProxySettings2(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString()),
				HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath,
				browserOptions.WaitForRender, browserOptions.ScaleFactor, browserOptions.MaxViewportHeight,
				additionalOptions, startupMode.ToString().ToLower(), startupScript,
				browserOptions.SecondaryOption, browserOptions.ConversionTimeoutEnabled, HttpPostParameters, browserOptions.AuxiliaryOption,
				GlobalProperties.ForceDenyLocalFileAccess || browserOptions.DenyLocalFileAccess,
				(int)browserOptions.SecureProtocol, 0, 0, 0, 0, 0, 0, 0, 0), loggerFactory);
			job.Run();
			// Errors reported by the job surface as a plain Exception carrying its message, and an
			// empty page list is also treated as an error.
			if (job.HasError())
			{
				throw new Exception(job.GetErrorMessage());
			}
			if (job.GetPages().Count == 0)
			{
				throw new Exception(ErrorMessages.GetString(-1997758449));
			}
			PageImage[] pages = new PageImage[job.GetPages().Count];
			job.GetPages().CopyTo(pages);
			// The report is fetched only when asked for; otherwise the out value stays null.
			if (captureTemporarlyHtmlString)
			{
				temporarlyHtmlString = job.GetReport();
			}
			return pages;
		}

		/// <summary>
		/// Same steps as FetchPages, but for an HTML string, with separate base URLs for the page
		/// and for its elements.
		/// </summary>
		internal PageImage[] FetchHtmlPages(string html, string baseUrlPage, string baseUrlHtmlElements, bool captureTemporarlyHtmlString, out ConversionReport temporarlyHtmlString)
		{
			browserOptions.MaxViewportHeight = 8000;
			temporarlyHtmlString = null;
			ConversionJob job = new ConversionJob(new ConversionRequest(
				null, html, baseUrlPage, baseUrlHtmlElements,
				ContentHelper.GetSelector(visibleElementId, visibleElementSelector),
				(uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000,
				logFilePath, ImageFormat2.BLINK,
				WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled,
				browserOptions.Viewport, browserOptions.PrimaryNameGroups, browserOptions.SecondaryNameGroups,
				new Credentials(browserOptions.AuthenticationUsername, browserOptions.AuthenticationPassword),
				new ProxySettings2(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString()),
				HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath,
				browserOptions.WaitForRender, browserOptions.ScaleFactor, browserOptions.MaxViewportHeight,
				additionalOptions, startupMode.ToString().ToLower(), startupScript,
				browserOptions.SecondaryOption, browserOptions.ConversionTimeoutEnabled, HttpPostParameters, browserOptions.AuxiliaryOption,
				GlobalProperties.ForceDenyLocalFileAccess || browserOptions.DenyLocalFileAccess,
				(int)browserOptions.SecureProtocol, 0, 0, 0, 0, 0, 0, 0, 0), loggerFactory);
			job.Run();
			if (job.HasError())
			{
				throw new Exception(job.GetErrorMessage());
			}
			if (job.GetPages().Count == 0)
			{
				throw new Exception(ErrorMessages.GetString(-1997758449));
			}
			PageImage[] pages = new PageImage[job.GetPages().Count];
			job.GetPages().CopyTo(pages);
			if (captureTemporarlyHtmlString)
			{
				temporarlyHtmlString = job.GetReport();
			}
			return pages;
		}

		/// <summary>
		/// Runs a job in the WEBKIT format after resetting the viewport scale. It returns only the
		/// first page even if the job produced more, along with compiled CSS, the report and the
		/// GetUrlsHtml value.
		/// </summary>
		internal PageImage[] FetchUrlPagesWithErrors(string url, out PdfFileContent[] compiledCss, out ConversionReport temporarlyHtmlString, out string urls_html)
		{
			// This call sets MaxViewportHeight, which the request reads, so it must stay ahead of
			// the request built below. The page-size and fit fields it also sets are not sent
			// here, because this request passes zeros.
			ApplyDefaultViewportScale();
			compiledCss = null;
			temporarlyHtmlString = null;
			ConversionJob job = new ConversionJob(new ConversionRequest(
				url, null, null, null,
				ContentHelper.GetSelector(visibleElementId, visibleElementSelector),
				(uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000,
				logFilePath, ImageFormat2.WEBKIT,
				WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled,
				browserOptions.Viewport, browserOptions.PrimaryNameGroups, browserOptions.SecondaryNameGroups,
				new Credentials(browserOptions.AuthenticationUsername, browserOptions.AuthenticationPassword),
				new ProxySettings2(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString()),
				HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath,
				browserOptions.WaitForRender, browserOptions.ScaleFactor, browserOptions.MaxViewportHeight,
				additionalOptions, startupMode.ToString().ToLower(), startupScript,
				browserOptions.SecondaryOption, browserOptions.ConversionTimeoutEnabled, HttpPostParameters, browserOptions.AuxiliaryOption,
				GlobalProperties.ForceDenyLocalFileAccess || browserOptions.DenyLocalFileAccess,
				(int)browserOptions.SecureProtocol, 0, 0, 0, 0, 0, 0, 0, 0), loggerFactory);
			job.Run();
			if (job.HasError())
			{
				throw new Exception(job.GetErrorMessage());
			}
			if (job.GetPages().Count == 0)
			{
				throw new Exception(ErrorMessages.GetString(-1997758449));
			}
			// A one-element array, so pages after the first are not returned.
			PageImage[] pages = new PageImage[1];
			job.GetPages().CopyTo(0, pages, 0, 1);
			// compiledCss stays null rather than empty when the job compiled none, so callers must
			// check for null.
			if (job.GetCompiledCss().Count > 0)
			{
				compiledCss = new PdfFileContent[job.GetCompiledCss().Count];
				job.GetCompiledCss().CopyTo(compiledCss);
			}
			// Unlike FetchPages, this method always captures the report.
			temporarlyHtmlString = job.GetReport();
			urls_html = job.GetUrlsHtml();
			return pages;
		}

		/// <summary>
		/// HTML counterpart of FetchUrlPagesWithErrors; it throws with a different error message
		/// when no page comes back.
		/// </summary>
		internal PageImage[] FetchHtmlPagesWithErrors(string html, string baseUrlPage, string baseUrlHtmlElements, out PdfFileContent[] compiledCss, out ConversionReport temporarlyHtmlString, out string urls_html)
		{
			ApplyDefaultViewportScale();
			compiledCss = null;
			temporarlyHtmlString = null;
			ConversionJob job = new ConversionJob(new ConversionRequest(
				null, html, baseUrlPage, baseUrlHtmlElements,
				ContentHelper.GetSelector(visibleElementId, visibleElementSelector),
				(uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000,
				logFilePath, ImageFormat2.WEBKIT,
				WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled,
				browserOptions.Viewport, browserOptions.PrimaryNameGroups, browserOptions.SecondaryNameGroups,
				new Credentials(browserOptions.AuthenticationUsername, browserOptions.AuthenticationPassword),
				new ProxySettings2(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString()),
				HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath,
				browserOptions.WaitForRender, browserOptions.ScaleFactor, browserOptions.MaxViewportHeight,
				additionalOptions, startupMode.ToString().ToLower(), startupScript,
				browserOptions.SecondaryOption, browserOptions.ConversionTimeoutEnabled, HttpPostParameters, browserOptions.AuxiliaryOption,
				GlobalProperties.ForceDenyLocalFileAccess || browserOptions.DenyLocalFileAccess,
				(int)browserOptions.SecureProtocol, 0, 0, 0, 0, 0, 0, 0, 0), loggerFactory);
			job.Run();
			if (job.HasError())
			{
				throw new Exception(job.GetErrorMessage());
			}
			if (job.GetPages().Count == 0)
			{
				throw new Exception(ErrorMessages.GetString(-1997758225));
			}
			PageImage[] pages = new PageImage[1];
			job.GetPages().CopyTo(0, pages, 0, 1);
			if (job.GetCompiledCss().Count > 0)
			{
				compiledCss = new PdfFileContent[job.GetCompiledCss().Count];
				job.GetCompiledCss().CopyTo(compiledCss);
			}
			temporarlyHtmlString = job.GetReport();
			urls_html = job.GetUrlsHtml();
			return pages;
		}

		/// <summary>
		/// Runs a job in the CEF format and returns every page. It is the only kind of fetch that
		/// sends the page size, clip margins, FitToPage and ViewportScale, and
		/// ApplyDefaultViewportScale has just refreshed all of those except the clip margins.
		/// </summary>
		internal PageImage[] FetchUrlPagesWithLog(string url, out ConversionReport temporarlyHtmlString, out string urls_html)
		{
			ApplyDefaultViewportScale();
			temporarlyHtmlString = null;
			ConversionJob job = new ConversionJob(new ConversionRequest(
				url, null, null, null,
				ContentHelper.GetSelector(visibleElementId, visibleElementSelector),
				(uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000,
				logFilePath, ImageFormat2.CEF,
				WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled,
				browserOptions.Viewport, browserOptions.PrimaryNameGroups, browserOptions.SecondaryNameGroups,
				new Credentials(browserOptions.AuthenticationUsername, browserOptions.AuthenticationPassword),
				new ProxySettings2(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString()),
				HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath,
				browserOptions.WaitForRender, browserOptions.ScaleFactor, browserOptions.MaxViewportHeight,
				additionalOptions, startupMode.ToString().ToLower(), startupScript,
				browserOptions.SecondaryOption, browserOptions.ConversionTimeoutEnabled, HttpPostParameters, browserOptions.AuxiliaryOption,
				GlobalProperties.ForceDenyLocalFileAccess || browserOptions.DenyLocalFileAccess,
				(int)browserOptions.SecureProtocol, PageWidthPoints, PageHeightPoints, ClipLeft, ClipTop, ClipRight, ClipBottom, FitToPage, ViewportScale), loggerFactory);
			job.Run();
			if (job.HasError())
			{
				throw new Exception(job.GetErrorMessage());
			}
			if (job.GetPages().Count == 0)
			{
				throw new Exception(ErrorMessages.GetString(-1997758449));
			}
			PageImage[] pages = new PageImage[job.GetPages().Count];
			job.GetPages().CopyTo(pages);
			temporarlyHtmlString = job.GetReport();
			urls_html = job.GetUrlsHtml();
			return pages;
		}

		/// <summary>
		/// HTML counterpart of FetchUrlPagesWithLog, with separate base URLs for the page and its
		/// elements and its own no-page error message.
		/// </summary>
		internal PageImage[] FetchHtmlPagesWithLog(string html, string baseUrlPage, string baseUrlHtmlElements, out ConversionReport temporarlyHtmlString, out string urls_html)
		{
			ApplyDefaultViewportScale();
			temporarlyHtmlString = null;
			ConversionJob job = new ConversionJob(new ConversionRequest(
				null, html, baseUrlPage, baseUrlHtmlElements,
				ContentHelper.GetSelector(visibleElementId, visibleElementSelector),
				(uint)(MaxPageLoadTime * 1000), MinPageLoadTime * 1000,
				logFilePath, ImageFormat2.CEF,
				WebPageWidth, WebPageHeight, WebPageFixedSize, JavaScriptEnabled, PluginsEnabled,
				browserOptions.Viewport, browserOptions.PrimaryNameGroups, browserOptions.SecondaryNameGroups,
				new Credentials(browserOptions.AuthenticationUsername, browserOptions.AuthenticationPassword),
				new ProxySettings2(proxyOptions.HostName, proxyOptions.PortNumber, proxyOptions.Username, proxyOptions.Password, proxyOptions.Type.ToString()),
				HttpHeaders, HttpCookies, true, GlobalProperties.HtmlEngineFullPath,
				browserOptions.WaitForRender, browserOptions.ScaleFactor, browserOptions.MaxViewportHeight,
				additionalOptions, startupMode.ToString().ToLower(), startupScript,
				browserOptions.SecondaryOption, browserOptions.ConversionTimeoutEnabled, HttpPostParameters, browserOptions.AuxiliaryOption,
				GlobalProperties.ForceDenyLocalFileAccess || browserOptions.DenyLocalFileAccess,
				(int)browserOptions.SecureProtocol, PageWidthPoints, PageHeightPoints, ClipLeft, ClipTop, ClipRight, ClipBottom, FitToPage, ViewportScale), loggerFactory);
			job.Run();
			if (job.HasError())
			{
				throw new Exception(job.GetErrorMessage());
			}
			if (job.GetPages().Count == 0)
			{
				throw new Exception(ErrorMessages.GetString(-1997758225));
			}
			PageImage[] pages = new PageImage[job.GetPages().Count];
			job.GetPages().CopyTo(pages);
			temporarlyHtmlString = job.GetReport();
			urls_html = job.GetUrlsHtml();
			return pages;
		}

		/// <summary>
		/// Builds a new BlinkRenderer on every call and renders the URL with it; the trace messages
		/// bracket the call.
		/// </summary>
		internal global::System.Drawing.Image RenderUrlBlink(string url)
		{
			logger.LogTrace("Rendering engine: Cef");
			global::System.Drawing.Image result = CreateBlinkRenderer().RenderUrl(url);
			logger.LogTrace("Cef rendering done.");
			return result;
		}

		internal global::System.Drawing.Image RenderHtmlBlink(string html, string baseUrlHtmlElements)
		{
			logger.LogTrace("Rendering engine: Cef");
			global::System.Drawing.Image result = CreateBlinkRenderer().RenderHtml(html, baseUrlHtmlElements);
			logger.LogTrace("Cef rendering done.");
			return result;
		}

		/// <summary>
		/// Adds the engine path, launch and thread-pool limits and the external endpoint on top of
		/// the common options, and copies the login settings when present. It then binds the
		/// options to a new renderer through EngineBinder.Bind before returning the renderer.
		/// </summary>
		private BlinkRenderer CreateBlinkRenderer()
		{
			BlinkRenderOptions option = CreateRenderOptions();
			option.EnginePath = BlinkEnginePath;
			option.TemporaryFilesPath = BlinkEngineTemporaryFilesPath;
			option.ExternalBrowserEndpoint = ExternalBrowserEndpoint;
			option.LaunchTimeout = BlinkEngineLaunchTimeout;
			option.LaunchMaxTries = BlinkEngineLaunchMaxTries;
			option.MaxThreadPoolWorkers = BlinkMaxThreadPoolWorkers;
			// When LoginOptions is null, the login fields keep the defaults of BlinkRenderOptions.
			if (LoginOptions != null)
			{
				option.LoginPage = LoginOptions.LoginPage;
				option.LoginUsernameFieldSelector = LoginOptions.UsernameFieldSelector;
				option.LoginPasswordFieldSelector = LoginOptions.PasswordFieldSelector;
				option.LoginSubmitButtonSelector = LoginOptions.SubmitButtonSelector;
				option.LoginUsername = LoginOptions.Username;
				option.LoginPassword = LoginOptions.Password;
				option.LoginDelayBefore = LoginOptions.DelayBefore;
				option.LoginDelayAfter = LoginOptions.DelayAfter;
			}
			BlinkRenderer result = new BlinkRenderer(loggerFactory, false);
			EngineBinder.Bind(option, result);
			return result;
		}

		/// <summary>
		/// Turns this instance's settings into one options object used by both render paths. A new
		/// object is built on every call and scalar values are copied, but cookies, headers and
		/// ClickElementsSelectors are the same objects this instance holds.
		/// </summary>
		private BlinkRenderOptions CreateRenderOptions()
		{
			BlinkRenderOptions options = new BlinkRenderOptions();
			// The global flag can force denial even when the instance allows local files.
			options.DenyLocalFileAccess = GlobalProperties.ForceDenyLocalFileAccess || DenyLocalFileAccess;
			options.MinPageLoadTime = MinPageLoadTime;
			options.MaxPageLoadTime = MaxPageLoadTime;
			// Width and height are passed as set, so a height of zero arrives unchanged. FixedSize
			// is always false on this path, whatever WebPageFixedSize says.
			options.WindowSize = new Size(WebPageWidth, WebPageHeight);
			options.FixedSize = false;
			// Null becomes empty, so the renderer never receives a null status.
			options.WindowStatus = ((WindowStatus != null) ? WindowStatus : string.Empty);
			options.JavaScriptEnabled = JavaScriptEnabled;
			options.OfflineMode = EnableOfflineMode;
			options.WebGlEnabled = WebGlEnabled;
			options.PageSizePoints = new SizeF(PageWidthPoints, PageHeightPoints);
			options.LazyImagesLoadingEnabled = LazyImagesLoadingEnabled;
			options.LazyImagesLoadingDelay = LazyImagesLoadingDelay;
			options.ClickElementsSelectors = ClickElementsSelectors;
			options.ClickElementsDelayBefore = ClickElementsDelayBefore;
			options.ClickElementsDelayAfter = ClickElementsDelayAfter;
			options.StartupScript = StartupScript;
			options.PostLoadingScript = PostLoadingScript;
			options.PostLoadingScriptDelayAfter = PostLoadingScriptDelayAfter;
			options.CustomCss = CustomCSS;
			// Only Manual start-up mode turns on manual start; every other mode value means
			// automatic.
			options.ManualStartup = StartupMode == HtmlToPdfStartupMode.Manual;
			options.DrawBackground = DrawBackground;
			// The proxy type is not copied here, unlike in the ConversionJob requests, which send
			// it as text.
			options.ProxyHost = ProxyOptions.HostName;
			options.ProxyPort = ProxyOptions.PortNumber;
			options.ProxyUsername = ProxyOptions.Username;
			options.ProxyPassword = ProxyOptions.Password;
			options.Cookies = HttpCookies;
			options.Headers = HttpHeaders;
			options.AuthenticationUsername = AuthenticationUsername;
			options.AuthenticationPassword = AuthenticationPassword;
			options.WaitForRender = GetWaitForRender();
			// Only the selector is passed. An id set through VisibleWebElementId arrives already
			// converted by its setter, but an id set through SetVisibleElement has an effect only
			// if a selector came with it.
			options.VisibleElementSelector = visibleElementSelector;
			return options;
		}

		/// <summary>
		/// Builds new CEF settings on every call and renders through them.
		/// </summary>
		internal global::System.Drawing.Image RenderUrlCef(string url)
		{
			logger.LogTrace("Rendering engine: Blink");
			global::System.Drawing.Image result = CreateCefSettings().RenderUrl(url);
			logger.LogTrace("Blink rendering done.");
			return result;
		}

		internal global::System.Drawing.Image RenderHtmlCef(string html, string baseUrlHtmlElements)
		{
			logger.LogTrace("Rendering engine: Blink");
			global::System.Drawing.Image result = CreateCefSettings().RenderHtml(html, baseUrlHtmlElements);
			logger.LogTrace("Blink rendering done.");
			return result;
		}

		/// <summary>
		/// Starts from the common options and adds the conversion time limit, the CEF engine paths,
		/// the login settings and the log path; the Blink path gets the login settings but not the
		/// rest. CefConverter.Configure then fills a new settings object.
		/// </summary>
		private CefConverterSettings CreateCefSettings()
		{
			BlinkRenderOptions options = CreateRenderOptions();
			// MaxConversionTime and the timeout flag reach only this path.
			options.ConversionTimeoutEnabled = browserOptions.ConversionTimeoutEnabled;
			options.MaxConversionTime = MaxConversionTime;
			options.EnginePath = CefEnginePath;
			options.TemporaryFilesPath = CefEngineTemporaryFilesPath;
			if (LoginOptions != null)
			{
				options.LoginPage = LoginOptions.LoginPage;
				options.LoginUsernameFieldSelector = LoginOptions.UsernameFieldSelector;
				options.LoginPasswordFieldSelector = LoginOptions.PasswordFieldSelector;
				options.LoginSubmitButtonSelector = LoginOptions.SubmitButtonSelector;
				options.LoginUsername = LoginOptions.Username;
				options.LoginPassword = LoginOptions.Password;
				options.LoginDelayBefore = LoginOptions.DelayBefore;
				options.LoginDelayAfter = LoginOptions.DelayAfter;
			}
			options.LogFilePath = LogFilePath;
			CefConverterSettings settings = new CefConverterSettings();
			CefConverter.Configure(options, settings);
			// The access key the settings hold after Configure is replaced by the one
			// AccessKeyFactory.Create derives from it, so this line must come after Configure.
			settings.SetAccessKey(AccessKeyFactory.Create(settings.GetAccessKey()));
			return settings;
		}
	}
}
