/*
 * Holds the settings for one HTML section and, when the document renders it, draws a web page or
 * an HTML string into a rectangle of a PDF page. renderDocument picks one of four paths from
 * RenderingEngine. The Blink and Chromium paths build engine options from getPageLayout and
 * getBlinkOptions, get PDF bytes from an engine and write them onto the page with
 * getRenderSettings. The restricted WebKit path asks HtmlToImage for a one-page result, draws it
 * and adds link annotations itself. The default path asks HtmlToImage for images and scales them
 * with the fit modes before drawing. Every path reads the fields set through the public
 * properties, so those must be set before rendering, and every path stores the engine's console
 * output in consoleLog.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Collections;
using System.Diagnostics;
using System.IO;
using Microsoft.Extensions.Logging;

namespace SelectPdf
{
	/// <summary>
	/// Class for the HTML rendered section.
	/// </summary>
	public class PdfHtmlSection : PdfSectionElement
	{
		/// <summary>
		/// Private constructor. Section can be created only from converter.
		/// </summary>
		private PdfHtmlSection(float x, float y, float width,
			float height, string htmlUrl, string baseUrl,
			int webPageWidth, int webPageHeight)
		{
			// Both constructors set the same fields apart from the source; only this URL form
			// stores baseUrl, which every render path passes along with htmlUrl.
			this.pageWidth = webPageWidth;
			this.pageHeight = webPageHeight;
			this.pageLeft = x;
			this.pageTop = y;
			this.maxWidth = width;
			this.maxHeight = height;
			this.htmlUrl = htmlUrl;
			this.baseUrl = baseUrl;
			// useHtmlString selects the source in all four render paths: false here means htmlUrl
			// and baseUrl are sent and htmlString stays null.
			this.useHtmlString = false;

			// These collections and option objects are created here and have no setters, so their
			// getters never return null; callers fill them in place before rendering.
			this.httpCookies = new System.Collections.Specialized.NameValueCollection();
			this.httpHeaders = new System.Collections.Specialized.NameValueCollection();
			this.httpPostParameters = new System.Collections.Specialized.NameValueCollection();
			this.proxyOptions = new HtmlToPdfProxyOptions();
			this.authentication = new HtmlToPdfAuthenticationOptions();

			// Logging starts with a fresh LoggerFactory; setLoggerFactory can replace it, and LFN
			// adds a file provider to whichever factory is current at that moment.
			this.logFileName = null;
			this.loggerFactory = new LoggerFactory();
			this.logger = loggerFactory.CreateLogger<PdfHtmlSection>();
		}

		/// <summary>
		/// Private constructor. Section can be created only from converter.
		/// </summary>
		private PdfHtmlSection(float x, float y, float width,
			float height, string htmlString, int webPageWidth,
			int webPageHeight)
		{
			this.pageWidth = webPageWidth;
			this.pageHeight = webPageHeight;
			this.pageLeft = x;
			this.pageTop = y;
			this.maxWidth = width;
			this.maxHeight = height;
			this.htmlString = htmlString;
			// True makes every render path send htmlString to the engine; htmlUrl and baseUrl stay
			// null because this constructor never sets them.
			this.useHtmlString = true;

			this.httpCookies = new System.Collections.Specialized.NameValueCollection();
			this.httpHeaders = new System.Collections.Specialized.NameValueCollection();
			this.httpPostParameters = new System.Collections.Specialized.NameValueCollection();
			this.proxyOptions = new HtmlToPdfProxyOptions();
			this.authentication = new HtmlToPdfAuthenticationOptions();

			this.logFileName = null;
			this.loggerFactory = new LoggerFactory();
			this.logger = loggerFactory.CreateLogger<PdfHtmlSection>();
		}

		#region Public members

		/// <summary>
		/// The width of the window.Javascript used to determine the size of the window is window.innerWidth. The width of the window affects how elements should appear in the window.
		/// </summary>
		public int WebPageWidth
		{
			// The Blink and CEF paths replace a value of 0 or less with 1024 before building
			// engine options, and the property keeps that replacement afterwards.
			get { return this.pageWidth; }
			set { this.pageWidth = value; }
		}

		/// <summary>
		/// The height of the window.Javascript used to determine the size of the window is window.innerHeight.The height of the window affects how elements should appear in the window.
		/// </summary>
		public int WebPageHeight
		{
			get { return this.pageHeight; }
			set { this.pageHeight = value; }
		}

		/// <summary>
		/// If true the WebPageWidth and WebPageHeight will be the exact dimension of the window when rendering. Otherwise the window will try to auto size itself depending on the page content avoiding scroll bars where possible.
		/// </summary>
		public bool WebPageFixedSize
		{
			get { return this.webPageFixedSize; }
			set { this.webPageFixedSize = value; }
		}

		/// <summary>
		/// Use this to specify the id of a html element in the page used for partial rendering. Only this html element and its content will be visible in the html to pdf conversion output. The rest text and html elements will be hidden through a css rule 'display:none'. Width and height parameters of the conversion can be used to crop the result.NOTE: If the VisibleWebElementSelector property is set this property will be ignored.
		/// </summary>
		public string VisibleWebElementId
		{
			get { return this.visibleElementId; }
			set
			{
				// Setting an id also replaces the selector with the result of ContentHelper.day
				// for that id. The Blink and CEF paths send only the selector (jam), while the
				// WebKit paths pass both values to SetVisibleElement.
				this.visibleElementId = value;
				this.visibleElementSelector = ContentHelper.day(value);
			}
		}

		/// <summary>
		/// Use this to specify a css selector for a html element (and its content) in the page used for partial rendering. Only this html element and its content will be visible in the HTML to PDF conversion output. The rest text and html elements will be hidden through a css rule 'display:none'. Width and height parameters of the conversion can be used to crop the result.Example: To display the html element with id 'play' the css selector is '#play'.To display the first div in the page the css selector is 'div:first-of-type'
		/// </summary>
		public string VisibleWebElementSelector
		{
			get { return this.visibleElementSelector; }
			set
			{
				// Setting a selector clears the id, so whichever of the two setters runs last
				// decides what is shown; assigning an id afterwards overwrites this selector
				// again.
				this.visibleElementSelector = value;
				this.visibleElementId = null;
			}
		}

		/// <summary>
		/// Set or return the startup mode for the converter.Default is HtmlToPdfStartupMode.Automatic
		/// </summary>
		public HtmlToPdfStartupMode StartupMode
		{
			// The WebKit paths hand the mode to HtmlToImage unchanged; the Blink and CEF paths
			// reduce it to the flag jah, which is true only for Manual.
			get { return this.startupMode; }
			set { this.startupMode = value; }
		}

		/// <summary>
		/// Set or return the startup JavaScript script. The JavaScript script called on document ready event. Used to add/change html elements in page startup.
		/// </summary>
		public string StartupScript
		{
			// Defaults to an empty string, never null, unless a caller assigns null.
			get { return this.startupScript; }
			set { this.startupScript = value; }
		}

		/// <summary>
		/// If enabled the converter will try not to split texts on two different pages.Default is enabled
		/// </summary>
		public bool KeepTextsTogether
		{
			get { return this.keepTextsTogether; }
			set { this.keepTextsTogether = value; }
		}

		/// <summary>
		/// If enabled the converter will try not to split images on two different pages.Default is disabled
		/// </summary>
		public bool KeepImagesTogether
		{
			get { return this.keepImagesTogether; }
			set { this.keepImagesTogether = value; }
		}

		/// <summary>
		/// The page fit mode when converted web page has width greater than expected output pdf page width.Default is HtmlToPdfPageFitMode.ShrinkOnly
		/// </summary>
		public HtmlToPdfPageFitMode AutoFitWidth
		{
			// Read only by the default WebKit path, where it works with AutoFitHeight to choose
			// the scaling branch in renderPageSection; the other paths ignore both fit modes.
			get { return this.autoFitWidth; }
			set { this.autoFitWidth = value; }
		}

		/// <summary>
		/// The page fit mode when converted web page has height greater than expected output pdf page height.
		/// </summary>
		public HtmlToPdfPageFitMode AutoFitHeight
		{
			get { return this.autoFitHeight; }
			set { this.autoFitHeight = value; }
		}

		/// <summary>
		/// This option sets whether or not to draw web pages with a background. By default it's turned on.
		/// </summary>
		public bool DrawBackground
		{
			// Goes to the render properties in the WebKit paths and to izu in the Blink and CEF
			// options.
			get { return this.drawBackground; }
			set { this.drawBackground = value; }
		}

		/// <summary>
		/// If enabled the converter will execute client javascript files (if any) before rendering content.Default is enabled.
		/// </summary>
		public bool JavaScriptEnabled
		{
			get { return this.javaScriptEnabled; }
			set { this.javaScriptEnabled = value; }
		}

		/// <summary>
		/// If enabled the converter will load plugins (if any) before rendering content. This setting affects how PDF, Flash object, Shockwave content is displayed.Default is enabled
		/// </summary>
		public bool PluginsEnabled
		{
			get { return this.pluginsEnabled; }
			set { this.pluginsEnabled = value; }
		}

		/// <summary>
		/// The CSS media type used by the converter when rendering the web page. Web pages can define in style sheets different styles for different rendering media. Can chose between Screen media type and Print.Default is Screen
		/// </summary>
		public HtmlToPdfCssMediaType CssMediaType
		{
			// Every path turns this into a single flag that is true only for Print: kcn for
			// HtmlToImage, izt for the Blink and CEF options.
			get { return this.cssMediaType; }
			set { this.cssMediaType = value; }
		}

		/// <summary>
		/// By default text in the output PDF document is rendered as vector text. It is a high quality rendering but sometimes the font in web page is too complex or it has ligatures which are hard to render using default vector text rendering. In this case you can use image text rendering - the text will be rendered as images.Default is false
		/// </summary>
		public bool EmbedFonts
		{
			get { return this.embedFonts; }
			set { this.embedFonts = value; }
		}

		/// <summary>
		/// Minimum amount of time to block while waiting for the page finish event.
		/// </summary>
		public int MinPageLoadTime
		{
			get { return this.minPageLoadTime; }
			set { this.minPageLoadTime = value; }
		}

		/// <summary>
		/// Maximum amount of time to block while waiting for the page finish event. If MaxPageLoadTime is reached the conversion will stop.MaxPageLoadTime must be greater than MinPageLoadTime.Default is 60.
		/// </summary>
		public int MaxPageLoadTime
		{
			// Passed unchanged to HtmlToImage or to izz; this class does not check it against
			// MinPageLoadTime.
			get { return this.maxPageLoadTime; }
			set { this.maxPageLoadTime = value; }
		}

		/// <summary>
		/// Maximum amount of time (in seconds) to wait for the conversion to finish. If MaxConversionTime is reached the conversion will stop.Default is 60
		/// </summary>
		public int MaxConversionTime
		{
			// Only the CEF path reads this value, as jbl; the Blink and WebKit paths ignore it.
			get { return this.maxConversionTime; }
			set { this.maxConversionTime = value; }
		}

		/// <summary>
		/// The protocol used by the converter when accesing resources from web pages.
		/// </summary>
		public SecureProtocol SecureProtocol
		{
			get { return this.secureProtocol; }
			set { this.secureProtocol = value; }
		}

		/// <summary>
		/// List of key-value pairs for HTTP cookies to use when rendering web page.
		/// </summary>
		public System.Collections.Specialized.NameValueCollection HttpCookies
		{
			// The returned collection is live: entries added here are read at render time, added
			// into HtmlToImage's own collections by the WebKit paths and passed by reference as
			// jbf to the Blink and CEF options.
			get { return this.httpCookies; }
		}

		/// <summary>
		/// List of key-value pairs for HTTP headers to use when rendering web page.
		/// </summary>
		public System.Collections.Specialized.NameValueCollection HttpHeaders
		{
			get { return this.httpHeaders; }
		}

		/// <summary>
		/// List of key-value pairs for HTTP post parameters to use when rendering web page.
		/// </summary>
		public System.Collections.Specialized.NameValueCollection HttpPostParameters
		{
			// Only the WebKit paths forward post parameters; the Blink and CEF options receive
			// cookies and headers but not these.
			get { return this.httpPostParameters; }
		}

		/// <summary>
		/// Return the proxy options
		/// </summary>
		public HtmlToPdfProxyOptions ProxyOptions
		{
			// The WebKit paths copy host, user name, password, port and Type; the Blink and CEF
			// options take host, port, user name and password but not Type.
			get { return this.proxyOptions; }
		}

		/// <summary>
		/// If disabled the converter will not generate clickable PDF links for external URLs.Default is true.
		/// </summary>
		public bool ExternalLinksEnabled
		{
			// Feeds both the WebKit render properties and ezb in getRenderSettings; in the
			// restricted path the link loop only runs when the matching render-properties getter
			// returns true.
			get { return this.externalLinksEnabled; }
			set { this.externalLinksEnabled = value; }
		}

		/// <summary>
		/// If disabled the converter will not generate clickable PDF links for internal URLs.Default is true.
		/// </summary>
		public bool InternalLinksEnabled
		{
			get { return this.internalLinksEnabled; }
			set { this.internalLinksEnabled = value; }
		}

		/// <summary>
		/// HTML to PDF authentication options.
		/// </summary>
		public HtmlToPdfAuthenticationOptions Authentication
		{
			// User name and password go to kcr and kcs for HtmlToImage, or to jbi and jbj for the
			// Blink and CEF options.
			get { return this.authentication; }
		}

		/// <summary>
		/// If true: if MaxPageLoadTime is reached may still return a useful PDF (whatever has been loaded/rendered so far).If false: if MaxPageLoadTime is reached the conversion will stop.Default is false
		/// </summary>
		public bool RenderPageOnTimeout
		{
			// Forwarded as kcl by the WebKit paths and as jbk by the CEF path; the Blink path does
			// not set it.
			get { return this.renderPageOnTimeout; }
			set { this.renderPageOnTimeout = value; }
		}

		/// <summary>
		/// Set or return a value that enables/disables resizing and scaling of images in web pages when necessary to fit them on page.Default is disabled
		/// </summary>
		public bool ScaleImages
		{
			get { return this.scaleImages; }
			set { this.scaleImages = value; }
		}

		/// <summary>
		/// Deny converter from accesing local files.Default is false
		/// </summary>
		public bool DenyLocalFileAccess
		{
			get { return this.denyLocalFileAccess; }
			set { this.denyLocalFileAccess = value; }
		}

		/// <summary>
		/// Set or return a value that enables/disables displaying when possible text that may be cut by the end of the page. When text does not fit on page and text shifting is not possible if this option is enabled the text will be displayed on page anyway (even if it's cut by the end of page).Default is disabled
		/// </summary>
		public bool DisplayCutText
		{
			// The value is stored inverted in hideCutText, which defaults to true, so this
			// property reads false until set; the WebKit paths pass hideCutText to the render
			// properties' hrb.
			get { return !this.hideCutText; }
			set { this.hideCutText = !value; }
		}

		/// <summary>
		/// Return the list of web elements hidden at print
		/// </summary>
		public HiddenWebElements HiddenWebElements
		{
			// The instance is created with the field and never replaced; only the Blink and CEF
			// paths read its CssSelectors, as jaq.
			get { return this.hiddenWebElements; }
		}

		/// <summary>
		/// Return or set the rendering engine used for conversion
		/// </summary>
		public RenderingEngine RenderingEngine
		{
			// The field defaults to WebKit, which leads to renderPageSection unless
			// GlobalProperties.puy() returns true.
			get { return this.renderingEngine; }
			set { this.renderingEngine = value; }
		}

		internal bool isLogEnabled()
		{
			// logEnabled is combined with the document's oxu() in getBlinkOptions to set izx.
			return this.logEnabled;
		}

		internal void setLogEnabled(bool enabled)
		{
			this.logEnabled = enabled;
		}

		internal void setLoggerFactory(Microsoft.Extensions.Logging.ILoggerFactory loggerFactory)
		{
			// A null argument is replaced with a new LoggerFactory, and the logger is recreated
			// from the new factory. A file provider added earlier through LFN sits on the previous
			// factory, so set LFN after this call.
			this.loggerFactory = (loggerFactory != null ? loggerFactory : new LoggerFactory());
			this.logger = this.loggerFactory.CreateLogger<PdfHtmlSection>();
		}

		/// <summary>
		/// Set the log file name used for logging the console output of the browser engine. NOTE: Implemented only for Blink engine.
		/// </summary>
		public string LFN
		{
			get { return this.logFileName; }
			set
			{
				// Assigning the current name again does nothing. Each new non-empty name adds another
				// FileLoggerProvider to the current factory; null or empty only stores the name. The
				// WebKit paths also pass the name to HtmlToImage.LogFilePath.
				if (String.Equals(this.logFileName, value))
					return;
				this.logFileName = value;
				if (!String.IsNullOrEmpty(this.logFileName))
					this.loggerFactory.AddProvider(new FileLoggerProvider(this.logFileName));
			}
		}

		/// <summary>
		/// Return the console content when the conversion ended. NOTE: Implemented only for Blink engine.
		/// </summary>
		public string ConsoleLog
		{
			// Empty before the first render; each render path overwrites it with the conversion
			// log of its last call.
			get { return this.consoleLog; }
		}

		/// <summary>
		/// If enabled the converter may resize the content height based on the rendered content.Default is enabled
		/// </summary>
		public bool AllowContentHeightResize
		{
			// Forwarded as kck by the WebKit paths, as izw by getBlinkOptions, and again as ezl in
			// the CEF render settings.
			get { return this.allowContentHeightResize; }
			set { this.allowContentHeightResize = value; }
		}

		/// <summary>
		/// Allow managed/native content trimming by resizing the content area based on actual rendered content bounds. Used when grabbing content using fixed width/height. NOTE: Implemented only for Chromium engine.
		/// Make sure to disable this option when rendering very large HTML/URLs - the engine attempts to render the entire content before grabbing a bitmap. Trimming will be applied based on resulted bitmap size. SelectPdf uses a special progressive sampling technique to evaluate bitmap bounds - this is time and memory consuming.
		/// When converting small to medium HTML/URLs the recommended usage is: AllowContentHeightResize = true, FixedWidth/Height = long values (max), ManagedContentTrimming = true and provide a proper Width (correlated with the FixedWidth property).
		/// Example: AllowContentHeightResize = true, ManagedContentTrimming = true, FixedWidth/Height = 10000, Width = 800, Height not used.
		/// </summary>
		public bool ManagedContentTrimming
		{
			// Read only by the CEF path: jbm takes this value, and jbn depends on it together with
			// the mode below.
			get { return this.managedContentTrimming; }
			set { this.managedContentTrimming = value; }
		}

		/// <summary>
		/// Indicates how the bitmap content trimming will be performed on width and height when ManagedContentTrimming is set to true. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public ManagedContentTrimmingMode ManagedContentTrimmingMode
		{
			// Matters only when ManagedContentTrimming is true; jbn becomes true just for Ink,
			// which is also the field's default.
			get { return this.managedContentTrimmingMode; }
			set { this.managedContentTrimmingMode = value; }
		}

		/// <summary>
		/// Enable/disable the lazy loading of web images (if any). NOTE: Implemented only for Chromium engine.
		/// </summary>
		public bool LazyImagesLoadingEnabled
		{
			get { return this.lazyImagesLoadingEnabled; }
			set { this.lazyImagesLoadingEnabled = value; }
		}

		/// <summary>
		/// Specify in milliseconds how much to wait after a lazy image become visible in page before loading it. Requires LazyImagesLoadingEnabled set to true. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public int LazyImagesLoadingDelay
		{
			get { return this.lazyImagesLoadingDelay; }
			set { this.lazyImagesLoadingDelay = value; }
		}

		/// <summary>
		/// Enable/disable the WebGL Support. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public bool WebGlEnabled
		{
			get { return this.webGlEnabled; }
			set { this.webGlEnabled = value; }
		}

		/// <summary>
		/// Time in milliseconds to wait for Chromium browser to start. Time measured when creating the engine instance. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public int BlinkEngineLaunchTimeout
		{
			// Only the Blink path copies the launch timeout, tries and thread-pool limit (izm,
			// izn, izo); the CEF path leaves them out.
			get { return this.blinkEngineLaunchTimeout; }
			set { this.blinkEngineLaunchTimeout = value; }
		}

		/// <summary>
		/// Maximum number of tries to launch the Chromium browser when creating the engine instnce. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public int BlinkEngineLaunchMaxTries
		{
			get { return this.blinkEngineLaunchMaxTries; }
			set { this.blinkEngineLaunchMaxTries = value; }
		}

		/// <summary>
		/// Configure the maximum thread pool workers available for the conversion task (CefSharp.Offscreen.ChromiumWebBrowser). Default value is 1000. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public int BlinkMaxThreadPoolWorkers
		{
			get { return this.blinkMaxThreadPoolWorkers; }
			set { this.blinkMaxThreadPoolWorkers = value; }
		}

		/// <summary>
		/// Specify the array of css selectors for elements that must be clicked after page load, after ClickElementsDelayBefore. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public string[] ClickElementsSelectors
		{
			// Defaults to an empty array, not null, and is passed to jan unchanged.
			get { return this.clickElementsSelectors; }
			set { this.clickElementsSelectors = value; }
		}

		/// <summary>
		/// Specify in milliseconds how much to wait after page load before starting to click the elements provided in ClickElementsSelectors. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public int ClickElementsDelayBefore
		{
			get { return this.clickElementsDelayBefore; }
			set { this.clickElementsDelayBefore = value; }
		}

		/// <summary>
		/// Specify in milliseconds how much to wait after each element click. Requires ClickElementsSelectors' elements to be provided. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public int ClickElementsDelayAfter
		{
			get { return this.clickElementsDelayAfter; }
			set { this.clickElementsDelayAfter = value; }
		}

		/// <summary>
		/// Set the JavaScript code to execute after page was loaded. Use this for triggering javascript custom methods or events with the page loaded like preparing the page for print, regular expressions replacing elements etc. Alernatively to above ClickElements... properties and CustomCSS property can be used. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public string PostLoadingScript
		{
			get { return this.postLoadingScript; }
			set { this.postLoadingScript = value; }
		}

		/// <summary>
		/// Specify in milliseconds how much to wait after page load before grabbing the PDF result. Requires PostLoadingScript to be provided. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public int PostLoadingScriptDelayAfter
		{
			get { return this.postLoadingScriptDelayAfter; }
			set { this.postLoadingScriptDelayAfter = value; }
		}

		/// <summary>
		/// Apply this CSS code on the HTML/URL being processed. You may use this to override existing styles. Alernatively to above ClickElements... properties and PostLoadingScript property can be used. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public string CustomCSS
		{
			get { return this.customCss; }
			set { this.customCss = value; }
		}

		/// <summary>
		/// Specify login options to use before rendering the HTML/URL. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public LoginOptions LoginOptions
		{
			// The setter accepts any value; the Blink and CEF paths copy the login fields only when
			// this is not null.
			get { return this.loginOptions; }
			set { this.loginOptions = value; }
		}

		/// <summary>
		/// If managed Chromium engine is not used you may specify an external browser endpoint to use when converting web pages. The endpoint must support the SelectPdf's browser external API interface (Rest API).
		/// </summary>
		public string ExternalBrowserEndpoint
		{
			// Only the Blink path reads this, as izp.
			get { return this.externalBrowserEndpoint; }
			set { this.externalBrowserEndpoint = value; }
		}

		/// <summary>
		/// Specify the path to directory where the 'resources' folder of the SelectPdf - Blink DLL package is located. Example: C:\temp (if 'resources' folder is in 'C:\temp'). {App_Data} pattern can be used. NOTE: Implemented only for Chromium engine.
		/// </summary>
		public string BlinkEnginePath
		{
			// The Blink path sends this as izk; the CEF path fills the same option from
			// CefEnginePath instead.
			get { return this.blinkEnginePath; }
			set { this.blinkEnginePath = value; }
		}

		/// <summary>
		/// Specify the directory path where the Blink engine can store the temporary files in order to be available for offline rendering (network resources are cached). NOTE: Implemented only for Chromium engine.
		/// </summary>
		public string BlinkEngineTemporaryFilesPath
		{
			get { return this.blinkEngineTemporaryFilesPath; }
			set { this.blinkEngineTemporaryFilesPath = value; }
		}

		/// <summary>
		/// Specify the path to directory where the 'resources' folder of the SelectPdf - CEF DLL package is located. Example: C:\temp (if 'resources' folder is in 'C:\temp'). {App_Data} pattern can be used. NOTE: Implemented only for CEF engine.
		/// </summary>
		public string CefEnginePath
		{
			get { return this.cefEnginePath; }
			set { this.cefEnginePath = value; }
		}

		/// <summary>
		/// Specify the directory path where the CEF engine can store the temporary files in order to be available for offline rendering (network resources are cached). NOTE: Implemented only for Chromium engine.
		/// </summary>
		public string CefEngineTemporaryFilesPath
		{
			get { return this.cefEngineTemporaryFilesPath; }
			set { this.cefEngineTemporaryFilesPath = value; }
		}
		#endregion

		#region Protected members

		internal override void renderDocument(object pageObject, object documentObject)
		{
			// Order of checks: Blink first, then Chromium, which is served by the CEF path; any
			// other engine takes the restricted path when it is WebKitRestricted or
			// GlobalProperties.puy() returns true, and otherwise the default page path.
			if (this.RenderingEngine == RenderingEngine.Blink)
			{
				this.renderBlinkSection(pageObject, documentObject);
				return;
			}
			if (this.RenderingEngine == RenderingEngine.Chromium)
			{
				this.renderCefSection(pageObject, documentObject);
				return;
			}
			if (this.RenderingEngine == RenderingEngine.WebKitRestricted ||
				GlobalProperties.puy())
			{
				// The document is checked before any conversion starts, so an unsupported document
				// fails without creating HtmlToImage.
				this.checkRestrictedDocument(documentObject);
				this.renderWindowSection(pageObject, documentObject);
				return;
			}
			this.renderPageSection(pageObject, documentObject);
		}

		private void checkRestrictedDocument(object documentObject)
		{
			DocumentEngine document = documentObject as DocumentEngine;
			if (document == null)
				return;

			// isPdfA covers only the five listed conformance levels; any other value passes this
			// part of the check.
			bool isPdfA = document.oxt() == PdfConformance.Pdf_A_1b ||
				document.oxt() == PdfConformance.Pdf_A_2b ||
				document.oxt() == PdfConformance.Pdf_A_3b ||
				document.oxt() == PdfConformance.Pdf_A_3u ||
				document.oxt() == PdfConformance.Pdf_A_3a;
			// Throws when oxu() returns true or the level is one of those five; an argument that
			// is not a DocumentEngine is not checked at all.
			if (document.oxu() || isPdfA)
				throw new HtmlToPdfException("Cannot create HTML section for PdfA or PDF with encryption using Restricted WebKit rendering engine.");
		}

		private void renderPageSection(object pageObject, object documentObject)
		{
			this.logger.LogTrace("Start add html section to document sections " +
				"(page type).");

			// If either argument has the wrong type the method returns quietly and the section
			// draws nothing; every render path opens with this same pattern.
			NativeResources page = pageObject as NativeResources;
			if (page == null)
				return;

			DocumentEngine document = documentObject as DocumentEngine;
			if (document == null)
				return;

			// The source check follows the constructor used: string mode needs htmlString, URL
			// mode needs htmlUrl; either missing value throws before any work is done.
			if (this.useHtmlString && this.htmlString == null)
				throw new HtmlToPdfException("Can not render to pdf from HTML string when BaseUrlForHtmlStringContent is not provided.");
			if (!this.useHtmlString && this.htmlUrl == null)
				throw new HtmlToPdfException("Can not render to pdf from HTML string when URL is not provided.");

			// The page's render properties are set in place: first fixed values, then the
			// section's options; the map-area table and conversion report are added only after the
			// fetch.
			IRenderProperties renderProperties = page.__n838acbffa2b5b1f9fe97948d();
			renderProperties.__n15e62b9c3ae1740858bca5fb(true);
			renderProperties.__n6cbc237876b2f8d8e4c4a358(false);
			renderProperties.__n2fe9f7cbf4e8bcb113ecd264(true);
			renderProperties.__n2fe9f7cbf4e8bcb113ecd264(TextBreakMode.Cropping);
			renderProperties.__nd5fb2dc76dadd97905f72845(this.keepTextsTogether);
			renderProperties.__n5dcbbe07dca123e2d3bd168d(this.keepImagesTogether);
			renderProperties.__n7b3077fa41f11ea65c5ea499(this.embedFonts);
			renderProperties.__n7a21075339dd02c9826cee62(this.externalLinksEnabled);
			renderProperties.__nf8d11ba5c0bf6386d0fb396a(this.InternalLinksEnabled);
			renderProperties.__n2fe9f7cbf4e8bcb113ecd264(this.textBreakThreshold);
			renderProperties.__nb9778c2f8443148eaa9188e4(this.DrawBackground);
			renderProperties.__n5dcbbe07dca123e2d3bd168d(this.jpegQuality);
			renderProperties.__n7b1d1f4ff4486ce4059418f7(this.imageScale);
			renderProperties.__n3a7dc92768741c37569d1e36(this.drawImages);
			renderProperties.__nb2b32babcd5e9d2835cf4e0b(this.drawTexts);
			renderProperties.__n8a448fad4ad9bbf065e7fef9(this.cropContent);
			renderProperties.__n2fe9f7cbf4e8bcb113ecd264(new PageBreakSettings());
			renderProperties.__n67f973aa2f1c2230dcb43e0e().hrb = this.hideCutText;
			renderProperties.__n67f973aa2f1c2230dcb43e0e().hrc = this.splitTextLines;
			renderProperties.__n67f973aa2f1c2230dcb43e0e().hre = this.splitImages;

			// HtmlToImage gets only the web page size here, with no page-point size or FitToPage,
			// because this method fits the captured images itself after the fetch.
			HtmlToImage htmlToImage = new HtmlToImage(this.pageWidth, this.pageHeight);
			htmlToImage.LogFilePath = this.LFN;
			htmlToImage.SetLoggerFactory(this.loggerFactory);
			htmlToImage.WebPageFixedSize = this.WebPageFixedSize;
			htmlToImage.WebPageWidth = this.pageWidth;
			htmlToImage.WebPageHeight = this.pageHeight;
			htmlToImage.StartupMode = this.startupMode;
			htmlToImage.StartupScript = this.startupScript;
			htmlToImage.SetVisibleElement(this.visibleElementId, this.visibleElementSelector);
			htmlToImage.ProxyOptions.HostName = this.ProxyOptions.HostName;
			htmlToImage.ProxyOptions.Username = this.ProxyOptions.Username;
			htmlToImage.ProxyOptions.Password = this.ProxyOptions.Password;
			htmlToImage.ProxyOptions.PortNumber = this.ProxyOptions.PortNumber;
			htmlToImage.ProxyOptions.Type = this.ProxyOptions.Type;
			htmlToImage.MinPageLoadTime = this.MinPageLoadTime;
			htmlToImage.MaxPageLoadTime = this.MaxPageLoadTime;
			htmlToImage.SecureProtocol = this.SecureProtocol;
			// Cookies, headers and post parameters are added into HtmlToImage's own collections
			// rather than assigned, so its collections are not the section's objects.
			htmlToImage.pwu().kde.Add(this.HttpCookies);
			htmlToImage.pwu().kdd.Add(this.HttpHeaders);
			htmlToImage.pwu().kdf.Add(this.HttpPostParameters);
			htmlToImage.pwu().kci = this.javaScriptEnabled;
			htmlToImage.pwu().kcj = this.PluginsEnabled;
			htmlToImage.pwu().kck = this.allowContentHeightResize;
			htmlToImage.pwu().kcl = this.renderPageOnTimeout;
			htmlToImage.pwu().kcm = this.scaleImages;
			htmlToImage.pwu().kco = this.denyLocalFileAccess;
			// kcn is true only when CssMediaType is Print.
			htmlToImage.pwu().kcn = this.CssMediaType == HtmlToPdfCssMediaType.Print;
			htmlToImage.pwu().kcp = this.renderThreshold;
			htmlToImage.pwu().kcq = this.renderFlags;
			htmlToImage.pwu().kcr = this.authentication.Username;
			htmlToImage.pwu().kcs = this.authentication.Password;
			htmlToImage.pwu().kcz = true;
			// The three arrays are declared outside the try so the finally below can dispose
			// whatever was created, even when fetching or drawing throws.
			Image[] images = null;
			PageImage[] rawImages = null;
			PdfFileContent[] imagesMapAreas = null;
			try
			{
				ConversionReport ims = null;
				string conversionLog = null;

				// In string mode htmlString goes to FetchUrlPagesWithErrors; in URL mode htmlUrl
				// goes to FetchHtmlPagesWithErrors with baseUrl for both base arguments. Both
				// calls also return map areas, a ConversionReport and the console log.
				if (this.useHtmlString)
					rawImages = htmlToImage.FetchUrlPagesWithErrors(this.htmlString, out imagesMapAreas, out ims,
						out conversionLog);
				else
					rawImages = htmlToImage.FetchHtmlPagesWithErrors(this.htmlUrl,
						this.baseUrl, this.baseUrl, out imagesMapAreas, out ims, out conversionLog);
				this.consoleLog = conversionLog;

				// Each PageImage is turned into an Image with kdj; both arrays are kept because
				// both need disposing.
				images = new Image[rawImages.Length];
				for (int i = 0; i < images.Length; i++)
					images[i] = rawImages[i].kdj();

				// Map areas are keyed by GetFileName; Hashtable.Add throws ArgumentException on a
				// repeated name, which aborts the section. A null map-area array leaves the table
				// empty.
				Hashtable imagesMapAreasTable = new Hashtable();
				if (imagesMapAreas != null)
					for (int i = 0; i < imagesMapAreas.Length; i++)
						imagesMapAreasTable.Add(
							imagesMapAreas[i].GetFileName(),
							imagesMapAreas[i]);

				renderProperties.__n2fe9f7cbf4e8bcb113ecd264(imagesMapAreasTable);
				renderProperties.__n2fe9f7cbf4e8bcb113ecd264(ims);

				// topMargin holds the available width and maximumSectionWidth the available
				// height. A maxWidth of 0 or less (default -1) becomes the page rectangle's width
				// minus pageLeft; maxHeight is not replaced, so 0 or less means no height fitting
				// below.
				float topMargin = this.maxWidth;
				float maximumSectionWidth = this.maxHeight;
				if (this.maxWidth <= 0)
					topMargin = page.__n7345105b0ed53b25316b846b().Width - this.pageLeft;

				// A null or empty image array skips drawing and throws HtmlToPdfException from the
				// else branch.
				if (images != null && images.Length > 0)
				{
					Image firstImg = images[0];

					try
					{
						PointF lPoint = new PointF(this.pageLeft, this.pageTop);
						SizeF lResizeSize;
						lResizeSize = new SizeF();

						// Section width is the first image's width, and section height is the sum
						// of all image heights, so the captured pages are treated as one tall
						// strip. Example: three 800x1000 images give an 800x3000 pixel section.
						float lInitialSectionWidth = firstImg.Width;
						float lInitialSectionHeight = 0;
						foreach (Image image in images)
							lInitialSectionHeight = lInitialSectionHeight +
								(int)image.Height;

						// The pixel sizes are passed through the page's
						// __n71592853261032bf2417619d with MeasureUnit.Pixel, so the fit checks
						// below work on converted values rather than raw pixels.
						float lInitialSectionHeightIn = page.
							__n71592853261032bf2417619d(lInitialSectionHeight,
							MeasureUnit.Pixel, page.__n71592853261032bf2417619d());

						float lInitialSectionWidthIn = page.
							__n71592853261032bf2417619d(lInitialSectionWidth,
							MeasureUnit.Pixel, page.__n71592853261032bf2417619d());

						float lInitialImageWidthIn = page.__n71592853261032bf2417619d((float)firstImg.Width,
							MeasureUnit.Pixel, page.__n71592853261032bf2417619d());

						float lInitialImageHeightIn = page.__n71592853261032bf2417619d((float)firstImg.Height,
							MeasureUnit.Pixel, page.__n71592853261032bf2417619d());

						// If no branch below changes it, the section is drawn at this converted
						// natural size.
						lResizeSize = new SizeF(lInitialSectionWidthIn,
							lInitialSectionHeightIn);

						// First branch: a height limit exists and neither fit mode is Off. It
						// enlarges only when everything fits and AutoFitWidth is AutoFit;
						// otherwise it shrinks on whichever side overflows.
						if (maximumSectionWidth > 0
							&& this.AutoFitWidth != HtmlToPdfPageFitMode.Off
							&& this.AutoFitHeight != HtmlToPdfPageFitMode.Off)
						{
							if (lInitialSectionWidthIn <= topMargin &&
								lInitialSectionHeightIn <= maximumSectionWidth)
							{
								// Example: content 300x200 in room 500x400 gives min(400/200 = 2,
								// 500/301 ≈ 1.661), so about 498.3x332.2; the +1 keeps the width
								// just under the room.
								if (this.AutoFitWidth == HtmlToPdfPageFitMode.AutoFit)
								{
									float resizeFactor = maximumSectionWidth /
										lInitialSectionHeightIn;
									float resizeFactorWidthOverHeight =
										topMargin / (lInitialSectionWidthIn + 1);
									resizeFactor = Math.Min(resizeFactor,
										resizeFactorWidthOverHeight);
									float autoFitWidth = lInitialSectionWidthIn *
										resizeFactor;
									float autoFitHeight = lInitialSectionHeightIn *
										resizeFactor;
									lResizeSize = new SizeF(autoFitWidth, autoFitHeight);
								}
							}
							else if (lInitialSectionWidthIn > topMargin &&
								lInitialSectionHeightIn >
								maximumSectionWidth)
							{
								// Both sides overflow, and the larger shrink ratio wins. Example:
								// 1000x800 into 500x400 gives max(801/400 = 2.0025, 1000/500 = 2)
								// = 2.0025 and about 499.4x399.5.
								float resizeFactor = (lInitialSectionHeightIn + 1) /
									maximumSectionWidth;
								float resizeFactorWidthOverHeight = lInitialSectionWidthIn /
									topMargin;
								resizeFactor = Math.Max(resizeFactor,
									resizeFactorWidthOverHeight);
								float autoFitWidth = lInitialSectionWidthIn /
									resizeFactor;
								float autoFitHeight = lInitialSectionHeightIn /
									resizeFactor;
								lResizeSize = new SizeF(autoFitWidth, autoFitHeight);
							}
							else if (lInitialSectionWidthIn > topMargin)
							{
								// Only the width overflows, so dividing by W/room puts the width
								// exactly on topMargin. Example: 1000x300 into width 500 divides
								// by 2 and gives 500x150.
								float resizeFactorWidthOverHeight =
									lInitialSectionWidthIn / topMargin;
								float autoFitWidth = lInitialSectionWidthIn /
									resizeFactorWidthOverHeight;
								float autoFitHeight = lInitialSectionHeightIn /
									resizeFactorWidthOverHeight;
								lResizeSize = new SizeF(autoFitWidth, autoFitHeight);
							}
							else
							{
								// Only the height overflows. Example: 400x801 into height 400
								// divides by (801+1)/400 = 2.005, giving about 199.5x399.5, just
								// under the limit.
								float resizeFactor = (lInitialSectionHeightIn + 1) /
									maximumSectionWidth;
								float autoFitWidth = lInitialSectionWidthIn /
									resizeFactor;
								float autoFitHeight = lInitialSectionHeightIn /
									resizeFactor;
								lResizeSize = new SizeF(autoFitWidth, autoFitHeight);
							}
						}
						else if (maximumSectionWidth > 0
							&& this.AutoFitHeight != HtmlToPdfPageFitMode.Off)
						{
							// Second branch, reached when AutoFitWidth is Off: only a section
							// taller than the limit is shrunk, with the same (H+1)/limit ratio,
							// and a section that fits is left alone.
							if (lInitialSectionHeightIn > maximumSectionWidth)
							{
								float resizeFactor = (lInitialSectionHeightIn + 1) /
									maximumSectionWidth;
								float autoFitWidth = lInitialSectionWidthIn / resizeFactor;
								float autoFitHeight = lInitialSectionHeightIn / resizeFactor;
								lResizeSize = new SizeF(autoFitWidth, autoFitHeight);
							}
						}
						else if (this.AutoFitWidth != HtmlToPdfPageFitMode.Off)
						{
							// Third branch: no height limit, or AutoFitHeight is Off. It fits by
							// width only and takes the height from the first image's pixel aspect,
							// not the summed height. Example: a 1600x1200 first image with width
							// room 500 gives 500x375.
							if (lInitialImageWidthIn > topMargin)
							{
								float maxAutofitWidth = topMargin;
								float autoFitImageHeight = ((float)firstImg.Height / firstImg.Width) *
									maxAutofitWidth;
								lResizeSize = new SizeF(maxAutofitWidth, autoFitImageHeight);
							}
							else if (this.AutoFitWidth == HtmlToPdfPageFitMode.AutoFit
								&& lInitialImageWidthIn < topMargin)
							{
								// AutoFit also enlarges a narrower first image to the full width;
								// for example 400x300 into room 500 gives 500x375.
								float minAutofitWidth = topMargin;
								float autoFitImageHeight = ((float)firstImg.Height /
									firstImg.Width) * minAutofitWidth;
								lResizeSize = new SizeF(minAutofitWidth, autoFitImageHeight);
							}
						}
						// The drawn width is capped at topMargin, and a missing height limit is
						// passed on as -1.
						float renderMaxWidth = Math.Min(lResizeSize.Width, topMargin);
						float renderMaxHeight = maximumSectionWidth <= 0 ? -1 :
							maximumSectionWidth;
						// Ratio of fitted width to natural width; it stays 1 when the natural
						// width is 0, so no division by zero happens.
						float firstImageResizeFactor = 1;
						if (lInitialSectionWidthIn > 0)
							firstImageResizeFactor = (lResizeSize.Width /
								lInitialSectionWidthIn);
						float topMarginLessCutText = 0;
						try
						{
							// All images are drawn in one call from (pageLeft, pageTop) with the
							// render properties, which by now hold the map-area table and the
							// conversion report; the out results are discarded.
							page.__n71592853261032bf2417619d(lPoint, images,
								lResizeSize.Width + ((topMarginLessCutText) *
								firstImageResizeFactor),
								renderMaxHeight, renderMaxWidth, renderProperties, RectangleF.Empty,
								out int _, out RectangleF _, out RectangleF[] _);
						}
						catch (Exception exc)
						{
							// Any drawing failure is rethrown as HtmlToPdfException that carries
							// only the original message.
							throw new
								HtmlToPdfException(String.Format("Internal error when generating " +
								"output image. {0}.", exc.Message));
						}
					}
					finally
					{
						// Images are disposed and set to null as soon as drawing ends, so the
						// outer finally skips them instead of disposing them twice.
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
					throw new HtmlToPdfException("Internal error when generating output image.");
			}
			finally
			{
				// The outer finally releases raw pages, map areas and any images still alive,
				// which covers failures that happened before the inner try was reached.
				if (rawImages != null)
				{
					for (int i = 0; i < rawImages.Length; i++)
					{
						if (rawImages[i] != null)
						{
							rawImages[i].Dispose();
							rawImages[i] = null;
						}
					}
				}
				if (imagesMapAreas != null)
				{
					for (int i = 0; i < imagesMapAreas.Length; i++)
					{
						if (imagesMapAreas[i] != null)
						{
							imagesMapAreas[i].Dispose();
							imagesMapAreas[i] = null;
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
			}
			this.logger.LogTrace("End add html section to document sections " +
				"(page type).");
		}

		private void renderWindowSection(object pageObject, object documentObject)
		{
			this.logger.LogTrace("Start add html section to document sections " +
				"(window type).");

			NativeResources page = pageObject as NativeResources;
			if (page == null)
				return;

			DocumentEngine document = documentObject as DocumentEngine;
			if (document == null)
				return;

			if (this.useHtmlString && this.htmlString == null)
				throw new HtmlToPdfException("Can not render to pdf from HTML string when BaseUrlForHtmlStringContent is not provided.");
			if (!this.useHtmlString && this.htmlUrl == null)
				throw new HtmlToPdfException("Can not render to pdf from HTML string when URL is not provided.");

			// The render properties get the same settings as in the page path, though the drawing
			// here uses the converted page rather than images.
			IRenderProperties renderProperties = page.__n838acbffa2b5b1f9fe97948d();
			renderProperties.__n15e62b9c3ae1740858bca5fb(true);
			renderProperties.__n6cbc237876b2f8d8e4c4a358(false);
			renderProperties.__n2fe9f7cbf4e8bcb113ecd264(true);
			renderProperties.__n2fe9f7cbf4e8bcb113ecd264(TextBreakMode.Cropping);
			renderProperties.__nd5fb2dc76dadd97905f72845(keepTextsTogether);
			renderProperties.__n5dcbbe07dca123e2d3bd168d(keepImagesTogether);
			renderProperties.__n7b3077fa41f11ea65c5ea499(embedFonts);
			renderProperties.__n7a21075339dd02c9826cee62(externalLinksEnabled);
			renderProperties.__nf8d11ba5c0bf6386d0fb396a(InternalLinksEnabled);
			renderProperties.__n2fe9f7cbf4e8bcb113ecd264(textBreakThreshold);
			renderProperties.__nb9778c2f8443148eaa9188e4(DrawBackground);
			renderProperties.__n5dcbbe07dca123e2d3bd168d(jpegQuality);
			renderProperties.__n7b1d1f4ff4486ce4059418f7(imageScale);
			renderProperties.__n3a7dc92768741c37569d1e36(drawImages);
			renderProperties.__nb2b32babcd5e9d2835cf4e0b(drawTexts);
			renderProperties.__n8a448fad4ad9bbf065e7fef9(cropContent);
			renderProperties.__n2fe9f7cbf4e8bcb113ecd264(new PageBreakSettings());
			renderProperties.__n67f973aa2f1c2230dcb43e0e().hrb = this.hideCutText;
			renderProperties.__n67f973aa2f1c2230dcb43e0e().hrc = this.splitTextLines;
			renderProperties.__n67f973aa2f1c2230dcb43e0e().hre = this.splitImages;

			HtmlToImage htmlToImage = new HtmlToImage(pageWidth, pageHeight);
			htmlToImage.LogFilePath = this.LFN;
			htmlToImage.SetLoggerFactory(this.loggerFactory);
			// HtmlToImage gets the target size in points: maxWidth and maxHeight truncated to int
			// or, when 0 or less, the page rectangle's width minus pageLeft and height minus
			// pageTop. Example: a 595x842 rectangle with offsets 50 and 100 gives 545x742.
			htmlToImage.PageWidthPoints = (int)this.maxWidth;
			if (this.maxWidth <= 0)
				htmlToImage.PageWidthPoints = (int)(page.__n7345105b0ed53b25316b846b().Width - this.pageLeft);
			htmlToImage.PageHeightPoints = (int)this.maxHeight;
			if (this.maxHeight <= 0)
				htmlToImage.PageHeightPoints = (int)(page.__n7345105b0ed53b25316b846b().Height - this.pageTop);
			htmlToImage.FitToPage = 1;
			htmlToImage.ViewportScale = 1;
			htmlToImage.WebPageFixedSize = this.WebPageFixedSize;
			htmlToImage.WebPageWidth = pageWidth;
			htmlToImage.WebPageHeight = pageHeight;
			htmlToImage.StartupMode = startupMode;
			htmlToImage.StartupScript = startupScript;
			htmlToImage.SetVisibleElement(visibleElementId, visibleElementSelector);
			htmlToImage.ProxyOptions.HostName = ProxyOptions.HostName;
			htmlToImage.ProxyOptions.Username = ProxyOptions.Username;
			htmlToImage.ProxyOptions.Password = ProxyOptions.Password;
			htmlToImage.ProxyOptions.PortNumber = ProxyOptions.PortNumber;
			htmlToImage.ProxyOptions.Type = ProxyOptions.Type;
			htmlToImage.MinPageLoadTime = MinPageLoadTime;
			htmlToImage.MaxPageLoadTime = MaxPageLoadTime;
			htmlToImage.SecureProtocol = this.SecureProtocol;
			htmlToImage.pwu().kde.Add(HttpCookies);
			htmlToImage.pwu().kdd.Add(HttpHeaders);
			htmlToImage.pwu().kdf.Add(HttpPostParameters);
			htmlToImage.pwu().kci = this.javaScriptEnabled;
			htmlToImage.pwu().kcj = PluginsEnabled;
			htmlToImage.pwu().kck = this.allowContentHeightResize;
			htmlToImage.pwu().kcl = this.renderPageOnTimeout;
			htmlToImage.pwu().kcm = this.scaleImages;
			htmlToImage.pwu().kco = this.denyLocalFileAccess;
			htmlToImage.pwu().kcn = CssMediaType == HtmlToPdfCssMediaType.Print;
			htmlToImage.pwu().kcp = this.renderThreshold;
			htmlToImage.pwu().kcq = this.renderFlags;
			htmlToImage.pwu().kcr = this.authentication.Username;
			htmlToImage.pwu().kcs = this.authentication.Password;
			htmlToImage.pwu().kcz = true;
			// Only the raw pages need disposing here; this path keeps no Image array and no map
			// areas.
			PageImage[] rawImages = null;
			try
			{
				ConversionReport model = null;
				string conversionLog = null;
				// Source selection matches the page path; the WithLog calls return the pages
				// together with a ConversionReport and the console log.
				if (this.useHtmlString)
					rawImages = htmlToImage.FetchUrlPagesWithLog(this.htmlString, out model, out conversionLog);
				else
					rawImages = htmlToImage.FetchHtmlPagesWithLog(this.htmlUrl,
						this.baseUrl,
						this.baseUrl,
						out model,
						out conversionLog);
				this.consoleLog = conversionLog;

				// Only a single-page result is drawn: its kdk stream is copied into a
				// MemoryStream, opened as a DocumentEngine, and the first entry of its oxe list is
				// placed at (pageLeft, pageTop). Zero or several results draw nothing but still
				// reach the link step below.
				if (rawImages.Length == 1)
				{
					MemoryStream tMS = new MemoryStream();
					StreamCopier.dbo(rawImages[0].kdk(), tMS);
					DocumentEngine tDoc = new DocumentEngine(tMS);

					if (tDoc.oxe().Count > 0)
					{
						IBoundsProvider renderPage = tDoc.oxe()[0].
							__n8244fe40153d1df74db6ac11();
						page.
							__n71592853261032bf2417619d(new PointF(this.pageLeft, this.pageTop),
							renderPage);
					}
				}

				// The report is stored on the render properties even when null, and the link loop
				// below reads its items back through __n72c638939a56e85007af2e5a.
				renderProperties.__n2fe9f7cbf4e8bcb113ecd264(model);

				if (model != null)
				{
					float factorX = 1;
					float factorY = 1;

					// One factor serves both axes: prs() divided by pru(). Example: 600 over 800
					// gives 0.75.
					factorY = factorX = (float)model.prs() /
						(float)model.pru();

					// Links are added only when the conformance is neither Pdf_X_1a nor
					// Pdf_SiqQ_a, the report has a pro() list and the render properties' link
					// getter returns true.
					if (document.oxt() != PdfConformance.Pdf_X_1a &&
						document.oxt() != PdfConformance.Pdf_SiqQ_a &&
						model.pro() != null &&
						renderProperties.__n7a21075339dd02c9826cee62())
					{
						RectangleF renderPageSize = page.
							__n7345105b0ed53b25316b846b();
						foreach (LinkItem nr in renderProperties.__n72c638939a56e85007af2e5a().pro())
						{
							// Items whose ket() is not in the range (0, 1] are skipped.
							if (nr.ket() <= 0 || nr.ket() > 1)
								continue;

							// Each link box is scaled by the factor and shifted by the section
							// offset. Example: Y 100 and height 40 at factor 0.75 with pageTop 20
							// give top 95 and height 30.
							double rMTop = nr.kes().Y *
								factorY + this.pageTop;
							double rMH = nr.kes().Height * factorY;
							double rMLeft = nr.kes().X *
								factorX + this.pageLeft;
							double rMW = nr.kes().Width * factorX;

							// The rectangle from __n7345105b0ed53b25316b846b is the clip area; a
							// box is kept only if it overlaps it vertically and then horizontally.
							double osrTop = renderPageSize.Y;
							double osrH = renderPageSize.Height;
							double osrLeft = renderPageSize.X;
							double osrW = renderPageSize.Width;

							// Vertical overlap holds when the top is inside, the bottom is inside,
							// or the box spans the whole height; a box wholly above or below is
							// skipped.
							if ((rMTop >= osrTop &&
								rMTop <= osrTop + osrH) ||
								(rMTop + rMH >= osrTop &&
								rMTop + rMH <= osrTop + osrH) ||
								(rMTop < osrTop &&
								rMTop + rMH > osrTop + osrH))
							{
								if ((rMLeft >= osrLeft &&
									rMLeft <= osrLeft + osrW) ||
									(rMLeft + rMW >= osrLeft &&
									rMLeft + rMW <= osrLeft + osrW) ||
									(rMLeft < osrLeft &&
									rMLeft + rMW > osrLeft + osrW))
								{
									string rL = nr.ker();

									double rT =
										rMTop;
									double rH =
										rMH;
									// With the top inside, any part past the bottom edge is cut
									// off. Example: top 95 and height 30 in a rectangle from 0 to
									// 100 overflow by 25, leaving height 5.
									if (rMTop >= osrTop &&
										rMTop <= osrTop + osrH)
									{
										double rDT =
											(rMTop + rMH) -
											(renderPageSize.Y +
											renderPageSize.Height);
										rH = rDT > 0 ?
											rMH - rDT :
											nr.kes().Height *
											factorY;
									}
									else if ((rMTop + rMH >= osrTop &&
										rMTop + rMH <= osrTop + osrH))
									{
										// With only the bottom inside, the box starts at the
										// rectangle's top and keeps the part below it.
										rT = osrTop;
										rH = (rMTop + rMH) - osrTop;
									}
									else
									{
										// A box that spans the whole height is cut to exactly the
										// rectangle.
										rT = osrTop;
										rH = osrH;
									}

									// The horizontal clip follows the same three cases using X and
									// Width.
									double rX = rMLeft;
									double rW = rMW;
									if (rMLeft >= osrLeft &&
										rMLeft <= osrLeft + osrW)
									{
										double rDX = (rMLeft + rMW) -
											(osrLeft + osrW);
										rW = rDX > 0 ?
											rMW - rDX : rMW;
									}
									else if ((rMLeft + rMW >= osrLeft &&
										rMLeft + rMW <= osrLeft + osrW))
									{
										rX = osrLeft;
										rW = (rMLeft + rMW) - rX;
									}
									else
									{
										rX = osrLeft;
										rW = osrW;
									}

									// The clipped box and the link target from ker() become the
									// annotation area.
									RectangleF destinationRect =
										new RectangleF((float)rX,
										(float)rT, (float)rW, (float)rH);
									// When fge() is a NativePage the document's owr adds the link;
									// otherwise an AnnotationSource from fge() gets a
									// LinkAnnotation in fmr(). If it is neither, the link is
									// dropped.
									RenderContext renderContext = (RenderContext)(object)page;
									if ((object)renderContext.fge() is NativePage)
									{
										document.owr(
											(object)renderContext.fge() as NativePage,
											destinationRect, rL);
									}
									else
									{
										AnnotationSource annotations =
											(object)renderContext.fge() as AnnotationSource;
										if (annotations != null)
										{
											annotations.fmr().Add(
												new LinkAnnotation(destinationRect,
												rL));
										}
									}
								}
							}
						}
					}
				}
			}
			finally
			{
				if (rawImages != null)
				{
					for (int i = 0; i < rawImages.Length; i++)
					{
						if (rawImages[i] != null)
						{
							rawImages[i].Dispose();
							rawImages[i] = null;
						}
					}
				}
			}

			this.logger.LogTrace("End add html section to document sections " +
				"(window type).");
		}

		private void renderBlinkSection(object pageObject, object documentObject)
		{
			this.logger.LogTrace("Start add html section to document sections " +
				"(page type - Blink).");

			NativeResources page = pageObject as NativeResources;
			if (page == null)
				return;

			DocumentEngine document = documentObject as DocumentEngine;
			if (document == null)
				return;

			if (this.useHtmlString && this.htmlString == null)
				throw new HtmlToPdfException("Can not render to pdf from HTML string when BaseUrlForHtmlStringContent is not provided.");
			if (!this.useHtmlString && this.htmlUrl == null)
				throw new HtmlToPdfException("Can not render to pdf from HTML string when URL is not provided.");

			// engineArgs wraps the page and document and is later cast to ImageWriter for
			// PdfWriter.gxy.
			PdfEngineArgs engineArgs = new PdfEngineArgs(page, document);

			// The layout is computed first because getBlinkOptions takes the output size (izs)
			// from it.
			PageLayout s = this.getPageLayout(page);

			// A width of 0 or less becomes 1024 before getBlinkOptions reads WebPageWidth; the
			// property keeps the new value.
			if (this.WebPageWidth <= 0)
				this.WebPageWidth = 1024;
			BlinkRenderOptions options =
				this.getBlinkOptions(page, document, s);
			// Blink-specific engine location, launch limits and external endpoint are set on top
			// of the shared options, followed by the login fields.
			options.izk = this.BlinkEnginePath;
			options.izl = this.BlinkEngineTemporaryFilesPath;
			options.izm = this.BlinkEngineLaunchTimeout;
			options.izn = this.BlinkEngineLaunchMaxTries;
			options.izo = this.BlinkMaxThreadPoolWorkers;
			options.izp = this.ExternalBrowserEndpoint;
			if (this.LoginOptions != null)
			{
				options.jat = this.LoginOptions.LoginPage;
				options.jau = this.LoginOptions.UsernameFieldSelector;
				options.jav = this.LoginOptions.PasswordFieldSelector;
				options.jaw = this.LoginOptions.SubmitButtonSelector;
				options.jax = this.LoginOptions.Username;
				options.jay = this.LoginOptions.Password;
				options.jaz = this.LoginOptions.DelayBefore;
				options.jba = this.LoginOptions.DelayAfter;
			}

			BlinkRenderer bE = new BlinkRenderer(this.loggerFactory,
				false);
			// EngineBinder.dhg runs twice: first with the options and engine only, then with the
			// source to produce the PDF bytes; the ConversionReport from the second call is
			// discarded.
			EngineBinder.dhg(options, bE);
			string conversionLog;
			byte[] output = EngineBinder.dhg(
				options, bE, this.useHtmlString,
				this.htmlString,
				this.htmlUrl,
				this.baseUrl, out ConversionReport _,
				out conversionLog);
			this.consoleLog = conversionLog;
			try
			{
				// The engine output is opened as a separate DocumentEngine, and PdfWriter.gxy
				// writes it onto the target page using settings built from the layout plus three
				// values taken from the engine.
				DocumentEngine bF = new DocumentEngine(new MemoryStream(output));

				PdfRenderSettings bL = this.getRenderSettings(s);
				bL.ezf = bE.pnq();
				bL.ezg = bE.pnr();
				bL.ezj = bE.pns();
				bL.ezt = "htmlSection";

				PdfWriter.gxy(bF, (ImageWriter)engineArgs, bL);
			}
			catch (Exception exc)
			{
				throw new Exception(exc.Message);
			}

			this.logger.LogTrace("End add html section to document sections " +
				"(page type - Blink).");
		}

		private void renderCefSection(object pageObject, object documentObject)
		{
			this.logger.LogTrace("Start add html section to document sections " +
				"(page type - CEF).");

			NativeResources page = pageObject as NativeResources;
			if (page == null)
				return;

			DocumentEngine document = documentObject as DocumentEngine;
			if (document == null)
				return;

			if (this.useHtmlString && this.htmlString == null)
				throw new HtmlToPdfException("Can not render to pdf from HTML string when BaseUrlForHtmlStringContent is not provided.");
			if (!this.useHtmlString && this.htmlUrl == null)
				throw new HtmlToPdfException("Can not render to pdf from HTML string when URL is not provided.");

			PdfEngineArgs engineArgs = new PdfEngineArgs(page, document);

			PageLayout s = this.getPageLayout(page);

			// Same width default as the Blink path, applied before getBlinkOptions reads
			// WebPageWidth.
			if (this.WebPageWidth <= 0)
				this.WebPageWidth = 1024;
			BlinkRenderOptions options =
				this.getBlinkOptions(page, document, s);
			// The CEF path reuses BlinkRenderOptions, marks it with jbq set to "cef" and points
			// izk and izl at the CEF paths instead of the Blink ones.
			options.jbq = "cef";
			options.izk = this.CefEnginePath;
			options.izl = this.CefEngineTemporaryFilesPath;
			options.jbk = this.renderPageOnTimeout;
			options.jbl = this.MaxConversionTime;
			options.jbm = this.ManagedContentTrimming;
			// Example: trimming on with mode Ink gives true; trimming off gives false whatever the
			// mode is.
			options.jbn = this.ManagedContentTrimming &&
				this.ManagedContentTrimmingMode == ManagedContentTrimmingMode.Ink;

			if (this.LoginOptions != null)
			{
				options.jat = this.LoginOptions.LoginPage;
				options.jau = this.LoginOptions.UsernameFieldSelector;
				options.jav = this.LoginOptions.PasswordFieldSelector;
				options.jaw = this.LoginOptions.SubmitButtonSelector;
				options.jax = this.LoginOptions.Username;
				options.jay = this.LoginOptions.Password;
				options.jaz = this.LoginOptions.DelayBefore;
				options.jba = this.LoginOptions.DelayAfter;
			}

			CefConverterSettings bE = new CefConverterSettings();
			CefConverter.olz(options, bE);
			bE.pen(AccessKeyFactory.erp(bE.pfc()));

			string conversionLog;
			// Same conversion pattern as the Blink path, through CefConverter.olz with the
			// CefConverterSettings object; only the bytes and the console log are kept.
			byte[] output = CefConverter.olz(
				options, bE, this.useHtmlString,
				this.htmlString,
				this.htmlUrl,
				this.baseUrl, out ConversionReport _,
				out conversionLog);
			this.consoleLog = conversionLog;
			try
			{
				DocumentEngine bF = new DocumentEngine(new MemoryStream(output));
				PdfRenderSettings bL = this.getRenderSettings(s);
				// The CEF settings add a value from ImageCropper.eyr on the output document, the
				// height-resize flag, eze set to true and five values read from the
				// CefConverterSettings object.
				bL.ezk = ImageCropper.eyr(bF, bE.phj(), bE.phf(), 0);
				bL.ezl = this.AllowContentHeightResize;
				bL.eze = true;
				bL.ezf = bE.pha();
				bL.ezg = bE.phb();
				bL.ezh = bE.pfn();
				bL.ezi = bE.pfo();
				bL.ezj = bE.phk();
				bL.ezt = "htmlSection";
				PdfWriter.gxy(bF, (ImageWriter)engineArgs, bL);
			}
			catch (Exception exc)
			{
				throw new Exception(exc.Message);
			}

			this.logger.LogTrace("End add html section to document sections " +
				"(page type - CEF).");
		}

		private PageLayout getPageLayout(NativeResources page)
		{
			PageLayout options = new PageLayout();
			// eyl and eym are the section's offsets on the page and are copied unchanged into the
			// render settings.
			options.eyl = this.pageLeft;
			options.eym = this.pageTop;

			int topMargin;
			// Width is maxWidth truncated to int or, for 0 or less, the page rectangle's width
			// minus pageLeft; it is not capped to the page.
			if (this.maxWidth <= 0)
			{
				var size = page.__n7345105b0ed53b25316b846b();
				topMargin = (int)(size.Width - this.pageLeft);
			}
			else
				topMargin = (int)this.maxWidth;

			options.eyn = topMargin;
			options.eyo = (int)this.maxHeight;

			// Height of 0 or less becomes the page rectangle's height minus pageTop, and a
			// positive maxHeight is capped to that value. Example: rectangle height 842, pageTop
			// 100 and maxHeight 900 give 742; maxHeight 500 stays 500.
			if (this.maxHeight <= 0)
			{
				var size = page.__n7345105b0ed53b25316b846b();
				options.eyo = (int)(size.Height - this.pageTop);
			}
			else
			{
				float y = options.eyo;
				var size = page.__n7345105b0ed53b25316b846b();
				if (y > (size.Height - this.pageTop))
				{
					size = page.__n7345105b0ed53b25316b846b();
					options.eyo = (int)(size.Height - this.pageTop);
				}
			}

			return options;
		}

		/// <summary>
		/// izx is true when logging is enabled or the document's oxu() is true, but never when
		/// page.__n50079d4b87b7087aa19093b3() returns true. jad is true when either
		/// GlobalProperties.ForceDenyLocalFileAccess or DenyLocalFileAccess is set, so a section
		/// cannot turn off the global setting.
		/// </summary>
		private BlinkRenderOptions getBlinkOptions(NativeResources page, DocumentEngine document, PageLayout options)
		{
			// Builds the options shared by the Blink and CEF paths. Print media and Manual startup
			// become flags (izt, jah), izs takes the layout's width and height, and jbs wraps
			// logTrace so engine messages reach this section's logger at trace level.
			BlinkRenderOptions chromium = new BlinkRenderOptions()
			{
				izv = "pdf",
				izx = (this.logEnabled ||
					(document != null && document.oxu())) &&
					!page.__n50079d4b87b7087aa19093b3(),
				jad = GlobalProperties.ForceDenyLocalFileAccess || this.denyLocalFileAccess,
				izy = this.MinPageLoadTime,
				izz = this.MaxPageLoadTime,
				izq = new System.Drawing.Size(
					this.WebPageWidth,
					this.WebPageHeight),
				izr = this.WebPageFixedSize,
				izt = this.CssMediaType
					== HtmlToPdfCssMediaType.Print ?
					true : false,
				jae = string.Empty,
				jam = this.visibleElementSelector,
				jaa = this.JavaScriptEnabled,
				jab = false,
				jac = this.WebGlEnabled,
				izs = new System.Drawing.SizeF(options.eyn, options.eyo),
				jaf = this.LazyImagesLoadingEnabled,
				jag = this.LazyImagesLoadingDelay,
				jan = this.ClickElementsSelectors,
				jao = this.ClickElementsDelayBefore,
				jap = this.ClickElementsDelayAfter,
				jaq = this.HiddenWebElements.CssSelectors,
				jai = this.StartupScript,
				jaj = this.PostLoadingScript,
				jak = this.PostLoadingScriptDelayAfter,
				jal = this.CustomCSS,
				jah = this.StartupMode == HtmlToPdfStartupMode.Manual,
				izu = this.DrawBackground,
				jbb = this.ProxyOptions.HostName,
				jbc = this.ProxyOptions.PortNumber,
				jbd = this.ProxyOptions.Username,
				jbe = this.ProxyOptions.Password,
				jbf = this.HttpCookies,
				jbg = this.HttpHeaders,
				jbi = this.Authentication.Username,
				jbj = this.Authentication.Password,
				izw = this.AllowContentHeightResize,
				jbs = new ConversionLogger(this.logTrace)
			};
			return chromium;
		}

		private PdfRenderSettings getRenderSettings(PageLayout options)
		{
			// Only the layout's left, top and width are copied; eza and ezp are set to constants
			// and ezb follows ExternalLinksEnabled.
			PdfRenderSettings res = new PdfRenderSettings();
			res.eyx = options.eyl;
			res.eyy = options.eym;
			res.eyz = options.eyn;
			res.eza = false;
			res.ezp = true;
			res.ezb = this.ExternalLinksEnabled;
			return res;
		}

		/// <summary>
		/// Handed to the engines as a ConversionLogger callback in getBlinkOptions.
		/// </summary>
		private void logTrace(string str)
		{
			this.logger.LogTrace(str);
		}
		#endregion

		#region Local fields
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal float pageLeft;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal float pageTop;

		/// <summary>
		/// -1, or any value of 0 or less, makes the section take the page rectangle's width minus
		/// pageLeft; positive values are used as given.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal float maxWidth = -1;

		/// <summary>
		/// 0 or less means up to the page rectangle's height minus pageTop in the layout and window
		/// paths, while the page path skips height fitting; a positive value is capped to the page
		/// in getPageLayout.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal float maxHeight = -1;

		/// <summary>
		/// Defaults to 1024; the Blink and CEF paths also reset a value of 0 or less to 1024.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal int pageWidth = 1024;

		/// <summary>
		/// Defaults to 0 and is passed on unchanged to every engine.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal int pageHeight;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal bool webPageFixedSize;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal string htmlString;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal string htmlUrl;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal string baseUrl;

		/// <summary>
		/// Both constructors overwrite this default, so it always matches the constructor that was
		/// used.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal bool useHtmlString = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool keepTextsTogether = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool keepImagesTogether = false;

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
		private bool denyLocalFileAccess = false;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfCssMediaType cssMediaType = HtmlToPdfCssMediaType.Screen;

		/// <summary>
		/// Passed as kcp, with renderFlags as kcq, by the WebKit paths only.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float renderThreshold = 0.1f;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int renderFlags = 0;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool externalLinksEnabled = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool internalLinksEnabled = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool embedFonts = false;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfPageFitMode autoFitWidth = HtmlToPdfPageFitMode.ShrinkOnly;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfPageFitMode autoFitHeight;

		/// <summary>
		/// Has no setter in this class, so the WebKit paths always pass 0.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float textBreakThreshold;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool drawBackground = true;

		/// <summary>
		/// imageScale, jpegQuality, drawImages and drawTexts have no public setters here, so the
		/// WebKit render properties always get these defaults.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int imageScale = 100;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int jpegQuality = 75;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool drawImages = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool drawTexts = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfAuthenticationOptions authentication;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int maxPageLoadTime = 60;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int minPageLoadTime;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private SecureProtocol secureProtocol;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool hideCutText = true;

		/// <summary>
		/// splitTextLines and splitImages stay false and go to hrc and hre in the WebKit paths.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool splitTextLines = false;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool splitImages = false;

		/// <summary>
		/// Defaults to false and is passed to __n8a448fad4ad9bbf065e7fef9 in both WebKit paths.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool cropContent;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool logEnabled = false;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private System.Collections.Specialized.NameValueCollection httpHeaders;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private System.Collections.Specialized.NameValueCollection httpCookies;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private System.Collections.Specialized.NameValueCollection httpPostParameters;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfProxyOptions proxyOptions;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string reservedValue;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string visibleElementId;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string visibleElementSelector;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string startupScript = String.Empty;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HiddenWebElements hiddenWebElements = new HiddenWebElements();

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HtmlToPdfStartupMode startupMode;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string logFileName;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string consoleLog = String.Empty;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int maxConversionTime = 60;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private RenderingEngine renderingEngine = RenderingEngine.WebKit;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Microsoft.Extensions.Logging.ILoggerFactory loggerFactory;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Microsoft.Extensions.Logging.ILogger logger;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool managedContentTrimming = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ManagedContentTrimmingMode managedContentTrimmingMode = ManagedContentTrimmingMode.Ink;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool lazyImagesLoadingEnabled = true;

		/// <summary>
		/// Milliseconds, like the click and post-loading delays below.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int lazyImagesLoadingDelay = 50;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool webGlEnabled;

		/// <summary>
		/// Milliseconds, used only by the Blink path as izm.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int blinkEngineLaunchTimeout = 5000;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int blinkEngineLaunchMaxTries = 5;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int blinkMaxThreadPoolWorkers = 1000;

		/// <summary>
		/// An empty array rather than null, so jan always receives an array unless a caller assigns
		/// null.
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

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private LoginOptions loginOptions = new LoginOptions();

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
		#endregion
	}
}
