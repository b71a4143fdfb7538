/*
 * Turns a web address or an HTML string into a native PDF render context through one of four
 * engines, then wraps it as a document and, in demo mode, watermarks it. Every engine method
 * follows the same sequence: it copies the page setup, compression, viewer preferences, metadata
 * and permissions from the options onto a new context, renders, maps links, anchors, named
 * destinations and web elements into PDF coordinates, stores a conversion result, may stamp a text
 * band, and finally trims demo pages. All engines share one lazily created static semaphore that
 * caps concurrent conversions across instances. The last result, the page information and the
 * pages-truncated flag live in instance fields, and each conversion overwrites them.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Threading;
using Microsoft.Extensions.Logging;

namespace SelectPdf
{
	// --------------------------------------------------------------

	/// <summary>
	/// The class use to convert an url or a html string to a pdf document
	/// </summary>
	public partial class HtmlToPdf
	{
		#region Members

		/// <summary>
		/// Options for conversion
		/// </summary>
		private HtmlToPdfOptions options;

		/// <summary>
		/// Global header object. It is applied to all pdf pages
		/// </summary>
		private PdfHeader header;

		/// <summary>
		/// Global footer object. It is applied to all pdf pages
		/// </summary>
		private PdfFooter footer;

		/// <summary>
		/// Conversion result
		/// </summary>
		private HtmlToPdfResult conversionResult;

		/// <summary>
		/// Holds web page info after conversion
		/// </summary>
		private WebPageInformation webPageInformation;

		/// <summary>
		/// Engine tuning values read by the WebKit paths. retryCount goes to the renderer settings,
		/// pageBreakTolerance, embedPageContent and legacyMode go to the draw options, and
		/// useNewPdfVersion selects PDF 1.5 instead of 1.4 in every engine.
		/// </summary>
		private int retryCount;
		/// <summary>
		/// Each engine method sets this at its end to whether demo trimming removed pages. The
		/// public Convert methods read it right afterwards to decide whether AddDemoWatermark
		/// appends the explanation page, so it must be written before the engine method returns.
		/// </summary>
		private bool pagesTruncated;
		private float pageBreakTolerance;
		private bool useNewPdfVersion;
		private bool embedPageContent;
		private bool legacyMode;

		/// <summary>
		/// Each instance creates its own factory in the constructor. A Convert call adds a prefix
		/// provider to it the first time each log file name is used, and the same factory is handed
		/// to the renderer, the header and footer sections and the returned document.
		/// </summary>
		private readonly Microsoft.Extensions.Logging.ILoggerFactory loggerFactory;
		private readonly Hashtable addedProviderNames = new Hashtable();
		private readonly Microsoft.Extensions.Logging.ILogger logger;

		/// <summary>
		/// Defaults for the WebKit renderer and draw options: the navigation delay in the renderer
		/// settings, image resolution 100 and quality 75, image optimization on, merging of
		/// documents on and repetition of table headers on.
		/// </summary>
		private float navigationDelay = 0.1f;
		private int imageResolution = 100;
		private int imageQuality = 75;
		private bool optimizeImages = true;
		private bool mergeDocuments = true;
		private bool repeatTableHeaders = true;

		#endregion

		#region Constructor

		/// <summary>
		/// Inits an instance of the <see cref="HtmlToPdf" /> class
		/// </summary>
		public HtmlToPdf()
			: base()
		{
			// Options, header and footer are created once here and exposed only through getters,
			// so callers configure them in place before converting, and the settings carry over to
			// every later conversion on this instance.
			options = new HtmlToPdfOptions();
			header = new PdfHeader();
			footer = new PdfFooter();

			// A fresh factory per instance, so providers added during one instance's conversions
			// do not reach other instances.
			loggerFactory = new Microsoft.Extensions.Logging.LoggerFactory();
			logger = loggerFactory.CreateLogger<HtmlToPdf>();
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets the conversion options
		/// </summary>
		public HtmlToPdfOptions Options
		{
			get
			{
				return options;
			}
		}

		/// <summary>
		/// Gets the global pdf header.<br />
		/// When using a global header, there is no need to specify a header object for each document
		/// </summary>
		public PdfHeader Header
		{
			get
			{
				return header;
			}
		}

		/// <summary>
		/// Gets the global pdf footer.<br />
		/// When using a global footer, there is no need to specify a footer object for each document
		/// </summary>
		public PdfFooter Footer
		{
			get
			{
				return footer;
			}
		}

		/// <summary>
		/// Gets the conversion result
		/// </summary>
		public HtmlToPdfResult ConversionResult
		{
			get
			{
				// Null until the first conversion completes. Each engine method replaces it near
				// its end, so it always describes the most recent conversion that finished; a
				// conversion that throws leaves the previous value in place.
				return conversionResult;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Converts a web page to a pdf document
		/// </summary>
		/// <param name="url">The url of the web page to convert</param>
		/// <returns>The converted pdf document</returns>
		public PdfDocument ConvertUrl(string url)
		{
			PdfDocument pdf = null;

            // When a log file name is set, a prefix provider is added before rendering so loggers
            // created from this factory later also write under that name. A provider is added
            // only once per log file name on this factory.
            if (!String.IsNullOrEmpty(Options.LFN))
                AddPrefixProvider(Options.LFN);

            // Engine choice: Blink and Chromium run only when explicitly selected. Otherwise the
            // restricted WebKit path runs when it is selected or when GlobalProperties reports it
            // available, and plain WebKit is the fallback. The final true tells the engine to load
            // the url and ignore the html arguments.
            if (Options.RenderingEngine == RenderingEngine.Blink)
				pdf = PdfDocument.FromNative(ConvertWithBlink(url, null, null, null, true));
			else if (Options.RenderingEngine == RenderingEngine.Chromium)
				pdf = PdfDocument.FromNative(ConvertWithChromium(url, null, null, null, true));
			else if (Options.RenderingEngine == RenderingEngine.WebKitRestricted || GlobalProperties.IsRestrictedEngineAvailable())
				pdf = PdfDocument.FromNative(ConvertWithWebKitRestricted(url, null, null, null, true));
			else
				pdf = PdfDocument.FromNative(ConvertWithWebKit(url, null, null, null, true));

            // The wrapped document gets the same logger factory and log name, so later operations
            // on it log together with the conversion. The name is set before the factory is handed
            // over, so the document adds no second provider for it to this factory.
            pdf.LFN = Options.LFN;
            pdf.SetLoggerFactory(loggerFactory);

            // pagesTruncated was set by the engine method that just ran, so the watermark step
            // knows whether demo trimming dropped pages and an explanation page has to be added.
            if (Options.DemoMode)
			{
				AddDemoWatermark(pdf, pagesTruncated);
			}

			return pdf;
		}

		/// <summary>
		/// Converts a html string to a pdf document
		/// </summary>
		/// <param name="htmlString">The html string</param>
		/// <returns>The converted pdf document</returns>
		public PdfDocument ConvertHtmlString(string htmlString)
		{
			PdfDocument pdf = null;

            if (!String.IsNullOrEmpty(Options.LFN))
                AddPrefixProvider(Options.LFN);

            // Same engine selection as ConvertUrl, but with isUrl false, and with both the base
            // url and the html path passed as null.
            if (Options.RenderingEngine == RenderingEngine.Blink)
				pdf = PdfDocument.FromNative(ConvertWithBlink(null, htmlString, null, null, false));
			else if (Options.RenderingEngine == RenderingEngine.Chromium)
				pdf = PdfDocument.FromNative(ConvertWithChromium(null, htmlString, null, null, false));
			else if (Options.RenderingEngine == RenderingEngine.WebKitRestricted || GlobalProperties.IsRestrictedEngineAvailable())
				pdf = PdfDocument.FromNative(ConvertWithWebKitRestricted(null, htmlString, null, null, false));
			else
				pdf = PdfDocument.FromNative(ConvertWithWebKit(null, htmlString, null, null, false));

            pdf.LFN = Options.LFN;
            pdf.SetLoggerFactory(loggerFactory);

            if (Options.DemoMode)
			{
				AddDemoWatermark(pdf, pagesTruncated);
			}

			return pdf;
		}

		/// <summary>
		/// Converts a html string to a pdf document
		/// </summary>
		/// <param name="htmlString">The html string</param>
		/// <param name="baseUrl">Used to resolve relative paths for image, css and other resources from the html string</param>
		/// <returns>The converted pdf document</returns>
		public PdfDocument ConvertHtmlString(string htmlString, string baseUrl)
		{
			PdfDocument pdf = null;

            if (!String.IsNullOrEmpty(Options.LFN))
                AddPrefixProvider(Options.LFN);

            // baseUrl is passed in both the base url and the html path positions. The WebKit paths
            // forward the html path to the renderer's HtmlPath setting, the others ignore it.
            if (Options.RenderingEngine == RenderingEngine.Blink)
				pdf = PdfDocument.FromNative(ConvertWithBlink(null, htmlString, baseUrl, baseUrl, false));
			else if (Options.RenderingEngine == RenderingEngine.Chromium)
				pdf = PdfDocument.FromNative(ConvertWithChromium(null, htmlString, baseUrl, baseUrl, false));
			else if (Options.RenderingEngine == RenderingEngine.WebKitRestricted || GlobalProperties.IsRestrictedEngineAvailable())
				pdf = PdfDocument.FromNative(ConvertWithWebKitRestricted(null, htmlString, baseUrl, baseUrl, false));
			else
				pdf = PdfDocument.FromNative(ConvertWithWebKit(null, htmlString, baseUrl, baseUrl, false));

            pdf.LFN = Options.LFN;
            pdf.SetLoggerFactory(loggerFactory);

            if (Options.DemoMode)
			{
				AddDemoWatermark(pdf, pagesTruncated);
			}

			return pdf;
		}

		/// <summary>
		/// Adds a prefix provider for the given log file name unless one was already added
		/// </summary>
		/// <param name="lfn">The log file name</param>
		private void AddPrefixProvider(string lfn)
		{
			if (addedProviderNames.ContainsKey(lfn))
				return;
			addedProviderNames.Add(lfn, null);
			loggerFactory.AddProvider(new PrefixLoggerProvider(lfn));
		}

		/// <summary>
		/// General validation of pdf properties
		/// </summary>
		/// <param name="forImages">True if the engine produces images</param>
		private void ValidateOptions(bool forImages)
		{
            // b only fills the error messages. Validation throws before any document, renderer or
            // semaphore slot is created, so a rejected option costs nothing.
            string b = forImages ? "images" : "html document";

            // Explicit tagging is rejected on the WebKit paths. PDF/A-3a, which the message
            // suggests instead, is rejected by the next check for the same engines.
            if (Options.Tagged)
				throw new HtmlToPdfException("Support for content tagging is not implemented for " + b + " resources. Instead, all content is tagged automatically if PDF/A-3a compliance level is selected.");

			if (Options.PdfStandard == PdfStandard.PdfA3A)
				throw new HtmlToPdfException("PDF/A-3a standard is not compatibile with " + b + " resources.");

			// The restricted WebKit path calls this with true and therefore also rejects PDF/A-3b
			// and PDF/A-3u. Plain WebKit passes false and allows them.
			if (forImages)
			{
				if (Options.PdfStandard == PdfStandard.PdfA3B || Options.PdfStandard == PdfStandard.PdfA3U)
					throw new HtmlToPdfException("PDF/A-3b and PDF/A-3u standards are not implemented for images.");
			}
		}

		#region WebKit engine

		/// <summary>
		/// Converts an url or a html string to a pdf document
		/// </summary>
		/// <param name="url">The url, or null is the htmlString parameter should be used</param>
		/// <param name="htmlString">The html string if used</param>
		/// <param name="baseUrl">The base url to resolve images if conversion from html string</param>
		/// <param name="htmlPath">The html file path if conversion from a local html file</param>
		/// <param name="isUrl">True to convert the url, false to convert the html string</param>
		/// <returns>The converted pdf document</returns>
		private PdfRenderContext ConvertWithWebKit(string url, string htmlString, string baseUrl, string htmlPath, bool isUrl)
		{
			// Runs first, so an unsupported standard fails before the conversion slot is taken.
			this.ValidateOptions(false); // general validation

			// The PDF standard and the color space are given to the constructor, before any page
			// or document setting is applied.
			PdfRenderContext os = new PdfRenderContext(PdfEnumConverter2.ToStandardKind(Options.PdfStandard), PdfEnumConverter2.ToColorSpace(Options.ColorSpace));

			// Margins are set on the context before the size of the initial page. A custom size is
			// used exactly as given and skips the orientation, so a landscape custom page has to
			// be passed with its width larger than its height. Named sizes get the orientation
			// applied.
			os.SetOwnsChildren(true);
			os.SetIsMerged(mergeDocuments);
			os.SetPageSize(new Margins2(Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom));
			if (Options.PdfPageSize == PdfPageSize.Custom)
				os.GetLastPage().SetSize(Options.PdfPageCustomSize);
			else
			{
				os.GetLastPage().SetSize(PageSizeLookup.GetPageDimensions(Options.PdfPageSize));
				os.GetLastPage().SetOrientation(Options.PdfPageOrientation == PdfPageOrientation.Portrait ? LocalPageOrientation.Portrait : LocalPageOrientation.Landscape);
			}
			os.SetCompressionLevel(ConvertCompressionLevel(Options.PdfCompressionLevel));
			os.SetPdfVersion(useNewPdfVersion ? PdfVersion.Pdf15 : PdfVersion.Pdf14);
			// The JPEG compression switch and level are stored through SetIsClosed and
			// SetPageIndex on the context.
			os.SetIsClosed(Options.JpegCompressionEnabled);
			os.SetPageIndex(Options.JpegCompressionLevel);
			// Viewer preferences are copied one by one onto the object returned by
			// GetFontResource. The three enum preferences are first translated to the native enums
			// by PdfAlignmentConverter.
			os.GetFontResource().SetHideToolbar(Options.ViewerPreferences.HideToolbar);
			os.GetFontResource().SetHideMenuBar(Options.ViewerPreferences.HideMenuBar);
			os.GetFontResource().SetHideWindowUI(Options.ViewerPreferences.HideWindowUI);
			os.GetFontResource().SetFitWindow(Options.ViewerPreferences.FitWindow);
			os.GetFontResource().SetCenterWindow(Options.ViewerPreferences.CenterWindow);
			os.GetFontResource().SetDisplayDocTitle(Options.ViewerPreferences.DisplayDocTitle);
			os.GetFontResource().SetNonFullScreenPageMode(PdfAlignmentConverter.ToLocalFullScreenExitMode(Options.ViewerPreferences.NonFullScreenPageMode));
			os.GetFontResource().SetPageLayout(PdfAlignmentConverter.ToLocalViewerPageLayout(Options.ViewerPreferences.PageLayout));
			os.GetFontResource().SetPageMode(PdfAlignmentConverter.ToLocalViewerPageMode(Options.ViewerPreferences.PageMode));
			// Metadata strings are copied only when they are neither null nor empty, so an empty
			// option leaves the native default. The creation date is copied unless it equals
			// DateTime.MinValue, the default of an unset DateTime, and the language is written
			// through the trailer.
			if (Options.PdfDocumentInformation.Author != null && Options.PdfDocumentInformation.Author != String.Empty)
				os.GetDocumentInfo().SetAuthor(Options.PdfDocumentInformation.Author);
			if (Options.PdfDocumentInformation.Producer != null && Options.PdfDocumentInformation.Producer != String.Empty)
				os.GetDocumentInfo().SetProducer(Options.PdfDocumentInformation.Producer);
			if (Options.PdfDocumentInformation.Keywords != null && Options.PdfDocumentInformation.Keywords != String.Empty)
				os.GetDocumentInfo().SetKeywords(Options.PdfDocumentInformation.Keywords);
			if (Options.PdfDocumentInformation.Subject != null && Options.PdfDocumentInformation.Subject != String.Empty)
				os.GetDocumentInfo().SetSubject(Options.PdfDocumentInformation.Subject);
			if (Options.PdfDocumentInformation.Title != null && Options.PdfDocumentInformation.Title != String.Empty)
				os.GetDocumentInfo().SetTitle(Options.PdfDocumentInformation.Title);
			if (Options.PdfDocumentInformation.CreationDate.CompareTo(DateTime.MinValue) != 0)
				os.GetDocumentInfo().SetCreationDate(Options.PdfDocumentInformation.CreationDate);
			if (Options.PdfDocumentInformation.Language != null && Options.PdfDocumentInformation.Language != String.Empty)
				os.GetTrailer().SetLanguage(Options.PdfDocumentInformation.Language);

			// Permissions and both passwords are applied only when IsSecurityEnabled returns true.
			// The key size is always 128 bit, whatever the other options say.
			if (Options.SecurityOptions.IsSecurityEnabled())
			{
				os.GetAcroForm().SetCanAssembleDocument(Options.SecurityOptions.CanAssembleDocument);
				os.GetAcroForm().SetCanCopyContent(Options.SecurityOptions.CanCopyContent);
				os.GetAcroForm().SetCanAccessibilityCopyContent(Options.SecurityOptions.CanAccessibilityCopyContent);
				os.GetAcroForm().SetCanEditAnnotations(Options.SecurityOptions.CanEditAnnotations);
				os.GetAcroForm().SetCanEditContent(Options.SecurityOptions.CanEditContent);
				os.GetAcroForm().SetCanFillFormFields(Options.SecurityOptions.CanFillFormFields);
				os.GetAcroForm().SetCanPrint(Options.SecurityOptions.CanPrint);
				os.GetAcroForm().SetEncryptionKeySize(ContentType.Key128Bit);
				os.GetAcroForm().SetOwnerPassword(Options.SecurityOptions.OwnerPassword);
				os.GetAcroForm().SetUserPassword(Options.SecurityOptions.UserPassword);
			}

			HtmlToImage image;

			// This graphics state collects the drawing options later passed to DrawImageSequence.
			// Auto-resize, clipping, cropping text breaks and html flow are always on; the
			// remaining switches come from the options and from the instance fields.
			TextDrawOptions conversionOptions = os.CreateGraphicsState();
			conversionOptions.SetAutoResize(true);
			conversionOptions.SetClipContent(true);
			conversionOptions.SetTextBreakMode(TextBreakMode.Cropping);
			conversionOptions.SetKeepTextsTogether(Options.KeepTextsTogether);
			conversionOptions.SetKeepImagesTogether(Options.KeepImagesTogether);
			conversionOptions.SetEmbedFonts(Options.EmbedFonts);
			conversionOptions.SetExternalLinksEnabled(Options.ExternalLinksEnabled);
			conversionOptions.SetInternalLinksEnabled(Options.InternalLinksEnabled);
			conversionOptions.SetPageBreakTolerance(pageBreakTolerance);
			conversionOptions.SetDrawBackground(Options.DrawBackground);
			conversionOptions.SetImageQuality(imageQuality);
			conversionOptions.SetImageResolution(imageResolution);
			conversionOptions.SetOptimizeImages(optimizeImages);
			conversionOptions.SetRepeatTableHeaders(repeatTableHeaders);
			conversionOptions.SetHtmlFlow(true);
			conversionOptions.SetLegacyMode(legacyMode);
			// RenderOptions4 carries the header and footer placement flags under generic field
			// names. The header's first, even and odd page flags go to visible, editable and
			// printable, and the footer's go to selectable, scalable and resizable, in the same
			// order.
			conversionOptions.SetPageOptions(new RenderOptions4());

			// header
			conversionOptions.GetPageOptions().visible = Header.DisplayOnFirstPage;
			conversionOptions.GetPageOptions().editable = Header.DisplayOnEvenPages;
			conversionOptions.GetPageOptions().printable = Header.DisplayOnOddPages;

			// footer
			conversionOptions.GetPageOptions().selectable = Footer.DisplayOnFirstPage;
			conversionOptions.GetPageOptions().scalable = Footer.DisplayOnEvenPages;
			conversionOptions.GetPageOptions().resizable = Footer.DisplayOnOddPages;

			// Stored inverted: exportable is true when cut text should not be displayed.
			conversionOptions.GetPageOptions().exportable = !Options.DisplayCutText;

			conversionOptions.GetPageOptions().embed = embedPageContent;

			conversionOptions.GetPageOptions().flatten = Options.PageBreaksEnhancedAlgorithm;

			// The renderer is created with the viewport width and height from the options.
			// Everything it needs, such as proxy, authentication, cookies, headers, post
			// parameters, load times and selectors, is copied into it before rendering starts.
			image = new HtmlToImage(Options.WebPageWidth, Options.WebPageHeight);

            image.LogFileName = Options.LFN;
            image.SetLoggerFactory(loggerFactory);

			image.WebPageFixedSize = Options.WebPageFixedSize;
            image.SetVisibleWebElement(Options.GetVisibleWebElementId(), Options.VisibleWebElementSelector);
			image.StartupMode = Options.StartupMode;
			image.StartupScript = Options.StartupScript;

			image.ProxyOptions.HostName = Options.ProxyOptions.HostName;
			image.ProxyOptions.Username = Options.ProxyOptions.Username;
			image.ProxyOptions.Password = Options.ProxyOptions.Password;
			image.ProxyOptions.PortNumber = Options.ProxyOptions.PortNumber;
			image.ProxyOptions.Type = Options.ProxyOptions.Type;

			image.GetSettings().JavaScriptEnabled = Options.JavaScriptEnabled;
			image.GetSettings().PluginsEnabled = Options.PluginsEnabled;
			image.GetSettings().AllowContentHeightResize = Options.AllowContentHeightResize;
			image.GetSettings().RenderPageOnTimeout = Options.RenderPageOnTimeout;
			image.GetSettings().ScaleImages = Options.ScaleImages;
			image.GetSettings().DenyLocalFileAccess = Options.DenyLocalFileAccess;
			// True only for the Print CSS media type and false for any other value.
			image.GetSettings().PrintMediaType = (Options.CssMediaType == HtmlToPdfCssMediaType.Print);
			image.GetSettings().NavigationDelay = navigationDelay;
			image.GetSettings().RetryCount = retryCount;
			image.GetSettings().Username = Options.Authentication.Username;
			image.GetSettings().Password = Options.Authentication.Password;
			image.GetSettings().MinPageLoadTime = Options.MinPageLoadTime;
			image.GetSettings().MaxPageLoadTime = Options.MaxPageLoadTime;
			image.GetSettings().SecureProtocol = Options.SecureProtocol;

			image.GetSettings().HttpCookies.Add(Options.HttpCookies);
			image.GetSettings().HttpHeaders.Add(Options.HttpHeaders);
			image.GetSettings().HttpPostParameters.Add(Options.HttpPostParameters);
			// HtmlPath receives the htmlPath argument. For html string conversions this is the
			// base url, for url conversions it is null.
			image.GetSettings().UseInternalEngine = true;
			image.GetSettings().HtmlPath = htmlPath;

            image.GetSettings().BookmarkOptions.CssSelectors = Options.PdfBookmarkOptions.CssSelectors;
            image.GetSettings().MappingOptions.CssSelectors = Options.WebElementsMappingOptions.CssSelectors;
            image.GetSettings().HiddenElements.CssSelectors = Options.HiddenWebElements.CssSelectors;

			// The page size before any single-page resize. It is read again after the header and
			// footer templates are added, and those later values size the stamped text band.
			float convertedPdfPageHeight = os.GetLastPage().GetHeight();
			float convertedPdfPageWidth = os.GetLastPage().GetWidth();

			// In demo mode the renderer is given the usable page area: the page size, swapped for
			// landscape, minus the horizontal and vertical margins, minus the header and footer
			// heights when they are shown (truncated to int). Example: a 595x842 portrait page
			// with 20 margins on every side and a 50 header gives 555 by 752.
			if (Options.DemoMode)
			{
				if (Options.PdfPageSize == PdfPageSize.Custom)
				{
					image.AvailableWidth = (int)Options.PdfPageCustomSize.Width;
					image.AvailableHeight = (int)Options.PdfPageCustomSize.Height;
				}
				else
				{
					SizeF aux = PageSizeLookup.GetPageDimensions(Options.PdfPageSize);
					if (Options.PdfPageOrientation == PdfPageOrientation.Portrait)
					{
						image.AvailableWidth = (int)aux.Width;
						image.AvailableHeight = (int)aux.Height;
					}
					else
					{
						image.AvailableWidth = (int)aux.Height;
						image.AvailableHeight = (int)aux.Width;
					}
				}

				image.AvailableWidth -= Options.MarginLeft + Options.MarginRight;
				image.AvailableHeight -= Options.MarginTop + Options.MarginBottom;

				if (Options.DisplayHeader)
					image.AvailableHeight -= (int)Header.Height;

				if (Options.DisplayFooter)
					image.AvailableHeight -= (int)Footer.Height;
			}

			if (Options.DemoMode)
			{
				// Demo rendering stops after 6 pages. TrimDemoPages later keeps at most 5 and
				// reports whether it removed any.
				image.SetMaxPages(6);
			}

			// Defaults reported in the result if drawing never runs: last page index -1, an empty
			// rectangle, no page rectangles and a resize ratio of 1.
			int lastPageIndex = -1;
			RectangleF lastPageRectangle = RectangleF.Empty;
			RectangleF[] pageRectangles = null;

            float pixelWebPageWidth = 0f;
            float pixelWebPageHeight = 0f;
            float origPdfDocHeight = 0f;
            float origPdfDocWidth = 0f;
            float firstPageResizeRatio = 1f;

            // If WaitOne throws, timeOut records that no slot is held, so the finally block does
            // not release a slot this call never took.
            bool timeOut = false;

			try
			{
				AcquireConversionSlot().WaitOne();
			}
			catch { timeOut = true; }

			// These are declared outside the try so the finally block can dispose whatever was
			// created, even when rendering fails halfway.
			Image[] images = null;
			ImageHolder[] imageStreams = null;
			MemoryFileHandle[] resourceFiles = null;
			string htmlFilePath = null;

			try
			{
				LayoutDocument layoutDocument = null;

				logger.LogTrace(MessageCatalog.Decode(-75754605));

				// The url and html branches differ only in the renderer call. Both return image
				// holders and give back the resource files, the layout document and the saved html
				// file path through out parameters.
				if (isUrl)
					imageStreams = image.RenderUrl(url, out resourceFiles, out layoutDocument, out htmlFilePath);
				else
					imageStreams = image.RenderHtml(htmlString, baseUrl, htmlPath, out resourceFiles, out layoutDocument, out htmlFilePath);

				// Images are taken from each holder into a parallel array. After disposal each
				// image slot is set to null, so the second cleanup loop skips images already
				// released.
				images = new Image[imageStreams.Length];
				for (int ch = 0; ch < images.Length; ch++)
					images[ch] = imageStreams[ch].GetImage();

				// Resource files are keyed by file name for the draw options. Hashtable.Add throws
				// on a duplicate name, which ends the conversion through the cleanup path.
				Hashtable resources = new Hashtable();
				if (resourceFiles != null)
				{
					for (int rf = 0; rf < resourceFiles.Length; rf++)
						resources.Add(resourceFiles[rf].GetFileName(), resourceFiles[rf]);
				}
				conversionOptions.SetResources(resources);

				logger.LogTrace(MessageCatalog.Decode(-75754569));

				// Title, keywords and description of the page go into WebPageInformation for the
				// result. The field is replaced only when a layout document came back.
				if (layoutDocument != null)
				{
					webPageInformation = new WebPageInformation();
					webPageInformation.Title = layoutDocument.GetFirstText();
					webPageInformation.Keywords = layoutDocument.GetSecondText();
					webPageInformation.Description = layoutDocument.GetThirdText();
				}
				conversionOptions.SetLayoutDocument(layoutDocument);

				// Zero images is a hard failure. It is thrown inside the try, so disposal and the
				// release of the slot still run.
				if (images == null || images.Length == 0)
					throw new HtmlToPdfException((isUrl ? "Conversion failed. Received 0 images as result after converting the image file." : "Conversion failed. Received 0 images as result after converting the web page."));

				Image img = images[0];
				try
				{
					PointF pdfPoint = PointF.Empty;
					SizeF originalDocSize = new SizeF();

					// The web page size in pixels: the width of the first image and the sum of all
					// image heights, which treats the images as stacked vertically.
					pixelWebPageWidth = img.Width;
					pixelWebPageHeight = 0f;
					foreach (Image result in images)
					{
						pixelWebPageHeight += result.Height;
					}

					// BlendBrushes with MeasureUnit.Pixel turns the pixel lengths into the page's
					// units. These converted sizes drive every fit decision below.
					origPdfDocHeight = os.GetLastPage().GetGraphics().BlendBrushes(pixelWebPageHeight, MeasureUnit.Pixel, os.GetLastPage().GetGraphics().GetBrush());
					origPdfDocWidth = os.GetLastPage().GetGraphics().BlendBrushes(pixelWebPageWidth, MeasureUnit.Pixel, os.GetLastPage().GetGraphics().GetBrush());

					// Single-page mode resizes the page so all the content fits on it: the content
					// is scaled to the page width when it is wider, or also when it is narrower
					// under AutoFit, and then margins and shown header and footer heights are
					// added. Example: 1000x3000 content on a 500 wide page becomes 500 by 1500
					// before margins.
					if (Options.GenerateSinglePagePdf)
					{
						float newPdfDocWidth = origPdfDocWidth;
						float newPdfDocHeight = origPdfDocHeight + 1; // avoid blank pages

						if (Options.AutoFitWidth != HtmlToPdfPageFitMode.NoAdjustment)
						{
							// webpage is wider than pdf document
							if (origPdfDocWidth > os.GetLastPage().GetWidth())
							{
								newPdfDocHeight = origPdfDocHeight * (os.GetLastPage().GetWidth() / origPdfDocWidth);
								newPdfDocWidth = os.GetLastPage().GetWidth();
							}
							// autofit is on and webpage is narrower than pdf document
							else if (Options.AutoFitWidth == HtmlToPdfPageFitMode.AutoFit && origPdfDocWidth < os.GetLastPage().GetWidth())
							{
								newPdfDocHeight = origPdfDocHeight * (os.GetLastPage().GetWidth() / origPdfDocWidth);
								newPdfDocWidth = os.GetLastPage().GetWidth();
							}
						}

						// margins and header/footer
						newPdfDocWidth += Options.MarginLeft + Options.MarginRight;
						newPdfDocHeight += Options.MarginTop + Options.MarginBottom;

						if (Options.DisplayHeader)
							newPdfDocHeight += Header.Height;

						if (Options.DisplayFooter)
							newPdfDocHeight += Footer.Height;

						// Splitting is disabled because all content must land on the one enlarged
						// page.
						conversionOptions.SetAllowPageSplitting(false);
						os.GetLastPage().SetSize(new SizeF(newPdfDocWidth, newPdfDocHeight));
					}

                    // Templates are added after the page size is final, so their width matches the
                    // resized page. false skips the per-page flags on the templates, because this
                    // path already passed them through the page options.
                    if (Options.DisplayHeader)
                    {
                        this.AddHeaderTemplate(os, false);
                    }

                    if (Options.DisplayFooter)
                    {
                        AddFooterTemplate(os, false);
                    }

                    // Read again after templates and resizing. These values decide where the
                    // stamped text band goes and how wide it is.
                    convertedPdfPageHeight = os.GetLastPage().GetHeight();
                    convertedPdfPageWidth = os.GetLastPage().GetWidth();

                    // The width of the first image in page units. It equals origPdfDocWidth, since
                    // both come from the first image's width.
                    float firstImgConvWidth = os.GetLastPage().GetGraphics().BlendBrushes((float)img.Width, MeasureUnit.Pixel, os.GetLastPage().GetGraphics().GetBrush());

					// The size at which the image sequence is drawn. It starts at the natural
					// size, and the fit branches below replace it.
					originalDocSize = new SizeF(origPdfDocWidth, origPdfDocHeight);

                    // With both fits on, splitting is disabled and the content is scaled onto one
                    // page. Content that already fits is enlarged under AutoFit only; content that
                    // overflows is shrunk by the larger overflow ratio, which keeps the aspect
                    // ratio.
                    if (Options.AutoFitWidth != HtmlToPdfPageFitMode.NoAdjustment && Options.AutoFitHeight != HtmlToPdfPageFitMode.NoAdjustment)
					{
						conversionOptions.SetAllowPageSplitting(false);
						if (!(origPdfDocWidth > os.GetLastPage().GetWidth()) && !(origPdfDocHeight > os.GetLastPage().GetHeight()))
						{
							if (Options.AutoFitWidth == HtmlToPdfPageFitMode.AutoFit)
							{
								// The smaller ratio wins so neither dimension overflows. Example:
								// 300x400 content on a 500x700 page gives 700/400 = 1.75 and
								// 500/301 ≈ 1.661, so the drawn size is about 498 by 664.
								float ratio1 = os.GetLastPage().GetHeight() / origPdfDocHeight;
								float ratio2 = os.GetLastPage().GetWidth() / (origPdfDocWidth + 1); // avoid blank pages
								float bestFitRatio = Math.Min(ratio1, ratio2);

								originalDocSize = new SizeF(origPdfDocWidth * bestFitRatio, origPdfDocHeight * bestFitRatio);
							}
						}
						// webpage is wider and taller than pdf document
						else if (origPdfDocWidth > os.GetLastPage().GetWidth() && origPdfDocHeight > os.GetLastPage().GetHeight())
						{
							// Example: 800x1200 content on a 500x700 page gives (1200+1)/700 ≈
							// 1.716 and 800/500 = 1.6. Dividing by 1.716 gives about 466 by 699,
							// which fits both ways.
							float tmpVal1 = (origPdfDocHeight + 1) / os.GetLastPage().GetHeight();
							float tmpVal2 = origPdfDocWidth / os.GetLastPage().GetWidth();

							float ratio = Math.Max(tmpVal1, tmpVal2);

							originalDocSize = new SizeF(origPdfDocWidth / ratio, origPdfDocHeight / ratio);
						}
						// webpage is wider than pdf document
						else if (origPdfDocWidth > os.GetLastPage().GetWidth())
						{
							// Only the width overflows, so dividing by the width ratio makes the
							// width exactly the page width, and the height shrinks by the same
							// factor.
							float ratio = origPdfDocWidth / os.GetLastPage().GetWidth();

							originalDocSize = new SizeF(origPdfDocWidth / ratio, origPdfDocHeight / ratio);
						}
						// webpage is taller than pdf document
						else
						{
							// Only the height overflows. The +1 makes the scaled height fall just
							// under the page height.
							float ratio = (origPdfDocHeight + 1) / os.GetLastPage().GetHeight();

							originalDocSize = new SizeF(origPdfDocWidth / ratio, origPdfDocHeight / ratio);
						}
					}
                    else if (Options.AutoFitHeight != HtmlToPdfPageFitMode.NoAdjustment)
					{
						// Height-only fit never enlarges. It shrinks taller content by the height
						// ratio and scales the width by the same factor, with splitting disabled.
						conversionOptions.SetAllowPageSplitting(false);
						// webpage is taller than pdf document
						if (origPdfDocHeight > os.GetLastPage().GetHeight())
						{
							float ratio = (origPdfDocHeight + 1) / os.GetLastPage().GetHeight();

							originalDocSize = new SizeF(origPdfDocWidth / ratio, origPdfDocHeight / ratio);
						}
					}
                    else if (Options.AutoFitWidth != HtmlToPdfPageFitMode.NoAdjustment)
					{
						// Width-only fit keeps splitting on. The sequence is drawn at page width,
						// and its height comes from the first image's own aspect ratio, not from
						// the summed height. Example: a 1000x4000 first image on a 500 wide page
						// gives 2000.
						if (firstImgConvWidth > os.GetLastPage().GetWidth())
						{
                            float autoFitPdfDocHeight = (float)img.Size.Height / img.Size.Width * os.GetLastPage().GetWidth();
							originalDocSize = new SizeF(os.GetLastPage().GetWidth(), autoFitPdfDocHeight);
						}
						else if (Options.AutoFitWidth == HtmlToPdfPageFitMode.AutoFit && firstImgConvWidth < os.GetLastPage().GetWidth())
						{
                            float autoFitPdfDocHeight = (float)img.Size.Height / img.Size.Width * os.GetLastPage().GetWidth();
							originalDocSize = new SizeF(os.GetLastPage().GetWidth(), autoFitPdfDocHeight);
						}
					}

					// firstPageResizeRatio is the fitted width over the natural width. It stays 1
					// when the natural width is zero, which avoids a division by zero.
					float newIndexPoint = -1;
					float pageWidth = originalDocSize.Width;
					if (origPdfDocWidth > 0f)
						firstPageResizeRatio = originalDocSize.Width / origPdfDocWidth;

					// OnRenderEvent does nothing, so these registrations only satisfy the setters'
					// delegate parameters. The finally block registers the same handlers through
					// two other setters.
					os.GetLastPage().GetGraphics().SetPaintOptions(new InvalidatedHandler(this.OnRenderEvent));
					os.GetLastPage().GetGraphics().SetRenderOptions(new RenderedHandler(this.OnRenderEvent));

					try
					{
						logger.LogTrace("Starting RenderAndWriteToPdf");

						// generate the pdf document
						os.GetLastPage().GetGraphics().DrawImageSequence(pdfPoint, images, originalDocSize.Width, newIndexPoint, pageWidth, conversionOptions, RectangleF.Empty, out lastPageIndex, out lastPageRectangle, out pageRectangles);

						logger.LogTrace("Finished RenderAndWriteToPdf");
					}
					catch (Exception exc)
					{
                        logger.LogError(exc, "[HtmlToPdf converter] ERROR in RenderAndWriteToPdf");
						throw new HtmlToPdfException(String.Format("Conversion failed. Error message: {0}", exc.Message));
					}
					finally
					{
						os.GetLastPage().GetGraphics().SetFillOptions(new InvalidatedHandler(this.OnRenderEvent));
						os.GetLastPage().GetGraphics().SetFillRenderOptions(new RenderedHandler(this.OnRenderEvent));
					}
				}
				finally
				{
					// Images are released as soon as drawing ends, even on failure, before the
					// outer cleanup releases holders and resource files.
					for (int id = 0; id < images.Length; id++)
					{
						if (images[id] != null)
						{
							images[id].Dispose();
							images[id] = null;
						}
					}
				}
			}
			finally
			{
				// clean up
				if (imageStreams != null)
				{
					// Cleanup runs whether rendering succeeded or threw: holders, resource files
					// and any remaining images are disposed and set to null, then the slot is
					// released.
					for (int afg = 0; afg < imageStreams.Length; ++afg)
						if (imageStreams[afg] != null)
						{
							imageStreams[afg].Dispose();
							imageStreams[afg] = null;
						}
				}

				if (resourceFiles != null)
				{
					for (int afd = 0; afd < resourceFiles.Length; ++afd)
						if (resourceFiles[afd] != null)
						{
							resourceFiles[afd].Dispose();
							resourceFiles[afd] = null;
						}
				}

				if (images != null)
				{
					for (int art = 0; art < images.Length; ++art)
						if (images[art] != null)
						{
							images[art].Dispose();
							images[art] = null;
						}
				}

				// The release happens only when WaitOne succeeded. Release errors are swallowed so
				// they never hide an exception already on its way out.
				if (!timeOut)
				{
					try
					{
						AcquireConversionSlot().Release();
					}
					catch { }
				}
			}

			// Element mapping runs after the slot is released and only when the layout document
			// stored in the draw options has records.
			LayoutDocument mappedDocument = conversionOptions.GetLayoutDocument();
			if (mappedDocument != null && mappedDocument.GetRecords() != null)
			{
				AddMappedWebElements(mappedDocument);
			}

			// The page count is read before demo trimming, so the result can report more pages
			// than remain after TrimDemoPages.
			conversionResult = new HtmlToPdfResult(os.GetPageTree().Count, new SizeF(pixelWebPageWidth, pixelWebPageHeight), new SizeF(origPdfDocWidth, origPdfDocHeight), os.GetLastPage().GetSize(), firstPageResizeRatio, lastPageIndex, lastPageRectangle, pageRectangles, webPageInformation, htmlFilePath);

			bool applyPoweredByText = true;
			// The text band is stamped unless a license key is set and validates to a kind other
			// than Community. A Limited key whose GetIssuedAt date is already past throws here,
			// after rendering has finished.
			if (!String.IsNullOrEmpty(GlobalProperties.LicenseKey))
			{
				ReceiptRecord licenseInfo = VersionValidator.ValidateVersion(GlobalProperties.LicenseKey);
				if (licenseInfo.GetStatus() == LicenseType.Limited)
				{
					if (DateTime.Now.CompareTo(licenseInfo.GetIssuedAt()) > 0)
					{
						throw new HtmlToPdfException("The license key limited period has expired. Please contact support@cyvovex.com to get a new license key");
					}
				}
				if (licenseInfo.GetKind() != LicenseKind.Community)
				{
					applyPoweredByText = false;
				}
			}
			if (applyPoweredByText)
			{
				this.DrawPoweredByText(os, "www.selectpdf.com", convertedPdfPageHeight, convertedPdfPageWidth);
			}

			// Trimming runs after stamping, so removed pages are dropped together with their
			// stamps.
			pagesTruncated = Options.DemoMode && this.TrimDemoPages(os);
			return os;
        }

		#endregion

        #region WebKit restricted engine

        /// <summary>
        /// Converts an url or a html string to a pdf document
        /// </summary>
        /// <param name="url">The url, or null is the htmlString parameter should be used</param>
        /// <param name="htmlString">The html string if used</param>
        /// <param name="baseUrl">The base url to resolve images if conversion from html string</param>
        /// <param name="htmlPath">The html file path if conversion from a local html file</param>
        /// <param name="isUrl">True to convert the url, false to convert the html string</param>
        /// <returns>The converted pdf document</returns>
        private PdfRenderContext ConvertWithWebKitRestricted(string url, string htmlString, string baseUrl, string htmlPath, bool isUrl)
		{
			// Passes true, so the image restrictions on PDF/A-3b and PDF/A-3u also apply to this
			// path.
			this.ValidateOptions(true); // general validation

			// Same document setup as the WebKit path, except that no language is written to the
			// trailer.
			PdfRenderContext pdf = new PdfRenderContext(PdfEnumConverter2.ToStandardKind(Options.PdfStandard), PdfEnumConverter2.ToColorSpace(Options.ColorSpace));

			pdf.SetOwnsChildren(true);
			pdf.SetIsMerged(mergeDocuments);
			pdf.SetPageSize(new Margins2(Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom));
			if (Options.PdfPageSize == PdfPageSize.Custom)
				pdf.GetLastPage().SetSize(Options.PdfPageCustomSize);
			else
			{
				pdf.GetLastPage().SetSize(PageSizeLookup.GetPageDimensions(Options.PdfPageSize));
				pdf.GetLastPage().SetOrientation(Options.PdfPageOrientation == PdfPageOrientation.Portrait ? LocalPageOrientation.Portrait : LocalPageOrientation.Landscape);
			}
			pdf.SetCompressionLevel(ConvertCompressionLevel(Options.PdfCompressionLevel));
			pdf.SetPdfVersion(useNewPdfVersion ? PdfVersion.Pdf15 : PdfVersion.Pdf14);
			pdf.SetIsClosed(Options.JpegCompressionEnabled);
			pdf.SetPageIndex(Options.JpegCompressionLevel);
			pdf.GetFontResource().SetHideToolbar(Options.ViewerPreferences.HideToolbar);
			pdf.GetFontResource().SetHideMenuBar(Options.ViewerPreferences.HideMenuBar);
			pdf.GetFontResource().SetHideWindowUI(Options.ViewerPreferences.HideWindowUI);
			pdf.GetFontResource().SetFitWindow(Options.ViewerPreferences.FitWindow);
			pdf.GetFontResource().SetCenterWindow(Options.ViewerPreferences.CenterWindow);
			pdf.GetFontResource().SetDisplayDocTitle(Options.ViewerPreferences.DisplayDocTitle);
			pdf.GetFontResource().SetNonFullScreenPageMode(PdfAlignmentConverter.ToLocalFullScreenExitMode(Options.ViewerPreferences.NonFullScreenPageMode));
			pdf.GetFontResource().SetPageLayout(PdfAlignmentConverter.ToLocalViewerPageLayout(Options.ViewerPreferences.PageLayout));
			pdf.GetFontResource().SetPageMode(PdfAlignmentConverter.ToLocalViewerPageMode(Options.ViewerPreferences.PageMode));
			if (Options.PdfDocumentInformation.Author != null && Options.PdfDocumentInformation.Author != String.Empty)
				pdf.GetDocumentInfo().SetAuthor(Options.PdfDocumentInformation.Author);
			if (Options.PdfDocumentInformation.Producer != null && Options.PdfDocumentInformation.Producer != String.Empty)
				pdf.GetDocumentInfo().SetProducer(Options.PdfDocumentInformation.Producer);
			if (Options.PdfDocumentInformation.Keywords != null && Options.PdfDocumentInformation.Keywords != String.Empty)
				pdf.GetDocumentInfo().SetKeywords(Options.PdfDocumentInformation.Keywords);
			if (Options.PdfDocumentInformation.Subject != null && Options.PdfDocumentInformation.Subject != String.Empty)
				pdf.GetDocumentInfo().SetSubject(Options.PdfDocumentInformation.Subject);
			if (Options.PdfDocumentInformation.Title != null && Options.PdfDocumentInformation.Title != String.Empty)
				pdf.GetDocumentInfo().SetTitle(Options.PdfDocumentInformation.Title);
			if (Options.PdfDocumentInformation.CreationDate.CompareTo(DateTime.MinValue) != 0)
				pdf.GetDocumentInfo().SetCreationDate(Options.PdfDocumentInformation.CreationDate);

			if (Options.SecurityOptions.IsSecurityEnabled())
			{
				pdf.GetAcroForm().SetCanAssembleDocument(Options.SecurityOptions.CanAssembleDocument);
				pdf.GetAcroForm().SetCanCopyContent(Options.SecurityOptions.CanCopyContent);
				pdf.GetAcroForm().SetCanAccessibilityCopyContent(Options.SecurityOptions.CanAccessibilityCopyContent);
				pdf.GetAcroForm().SetCanEditAnnotations(Options.SecurityOptions.CanEditAnnotations);
				pdf.GetAcroForm().SetCanEditContent(Options.SecurityOptions.CanEditContent);
				pdf.GetAcroForm().SetCanFillFormFields(Options.SecurityOptions.CanFillFormFields);
				pdf.GetAcroForm().SetCanPrint(Options.SecurityOptions.CanPrint);
				pdf.GetAcroForm().SetEncryptionKeySize(ContentType.Key128Bit);
				pdf.GetAcroForm().SetOwnerPassword(Options.SecurityOptions.OwnerPassword);
				pdf.GetAcroForm().SetUserPassword(Options.SecurityOptions.UserPassword);
			}

			HtmlToImage image;
			LayoutDocument layoutDocument;

			// These draw options are never passed to a draw call on this path. Only their layout
			// document and link switches are read during link mapping below.
			TextDrawOptions conversionOptions = pdf.CreateGraphicsState();
			conversionOptions.SetAutoResize(true);
			conversionOptions.SetClipContent(true);
			conversionOptions.SetTextBreakMode(TextBreakMode.Cropping);
			conversionOptions.SetKeepTextsTogether(Options.KeepTextsTogether);
			conversionOptions.SetKeepImagesTogether(Options.KeepImagesTogether);
			conversionOptions.SetEmbedFonts(Options.EmbedFonts);
			conversionOptions.SetExternalLinksEnabled(Options.ExternalLinksEnabled);
			conversionOptions.SetInternalLinksEnabled(Options.InternalLinksEnabled);
			conversionOptions.SetPageBreakTolerance(pageBreakTolerance);
			conversionOptions.SetDrawBackground(Options.DrawBackground);
			conversionOptions.SetImageQuality(imageQuality);
			conversionOptions.SetImageResolution(imageResolution);
			conversionOptions.SetOptimizeImages(optimizeImages);
			conversionOptions.SetRepeatTableHeaders(repeatTableHeaders);
			conversionOptions.SetHtmlFlow(true);
			conversionOptions.SetLegacyMode(legacyMode);
			conversionOptions.SetPageOptions(new RenderOptions4());

			// header
			conversionOptions.GetPageOptions().visible = Header.DisplayOnFirstPage;
			conversionOptions.GetPageOptions().editable = Header.DisplayOnEvenPages;
			conversionOptions.GetPageOptions().printable = Header.DisplayOnOddPages;

			// footer
			conversionOptions.GetPageOptions().selectable = Footer.DisplayOnFirstPage;
			conversionOptions.GetPageOptions().scalable = Footer.DisplayOnEvenPages;
			conversionOptions.GetPageOptions().resizable = Footer.DisplayOnOddPages;

			conversionOptions.GetPageOptions().exportable = !Options.DisplayCutText;
			conversionOptions.GetPageOptions().embed = embedPageContent;
			conversionOptions.GetPageOptions().flatten = Options.PageBreaksEnhancedAlgorithm;

			// Unlike the WebKit path, the usable page area is always given to the renderer, not
			// just in demo mode, and all offsets are zeroed. AvailableHeight is also used below to
			// size single-page output.
			image = new HtmlToImage(Options.WebPageWidth, Options.WebPageHeight);
			image.LogFileName = Options.LFN;
			image.SetLoggerFactory(loggerFactory);

			// Page size with orientation swap, minus margins, minus shown header and footer
			// heights, the same arithmetic as the demo branch of the WebKit path.
			if (Options.PdfPageSize == PdfPageSize.Custom)
			{
				image.AvailableWidth = (int)Options.PdfPageCustomSize.Width;
				image.AvailableHeight = (int)Options.PdfPageCustomSize.Height;
			}
			else
			{
				SizeF aux = PageSizeLookup.GetPageDimensions(Options.PdfPageSize);
				if (Options.PdfPageOrientation == PdfPageOrientation.Portrait)
				{
					image.AvailableWidth = (int)aux.Width;
					image.AvailableHeight = (int)aux.Height;
				}
				else
				{
					image.AvailableWidth = (int)aux.Height;
					image.AvailableHeight = (int)aux.Width;
				}
			}

			image.AvailableWidth -= Options.MarginLeft + Options.MarginRight;
			image.AvailableHeight -= Options.MarginTop + Options.MarginBottom;

			if (Options.DisplayHeader)
				image.AvailableHeight -= (int)Header.Height;

			if (Options.DisplayFooter)
				image.AvailableHeight -= (int)Footer.Height;

			image.OffsetLeft = 0;
			image.OffsetTop = 0;
			image.OffsetRight = 0;
			image.OffsetBottom = 0;

			if (Options.DemoMode)
			{
				image.SetMaxPages(6);
			}

			image.WebPageFixedSize = Options.WebPageFixedSize;
			image.SetVisibleWebElement(Options.GetVisibleWebElementId(), Options.VisibleWebElementSelector);
			image.StartupMode = Options.StartupMode;
			image.StartupScript = Options.StartupScript;

			image.ProxyOptions.HostName = Options.ProxyOptions.HostName;
			image.ProxyOptions.Username = Options.ProxyOptions.Username;
			image.ProxyOptions.Password = Options.ProxyOptions.Password;
			image.ProxyOptions.PortNumber = Options.ProxyOptions.PortNumber;
			image.ProxyOptions.Type = Options.ProxyOptions.Type;

			image.GetSettings().JavaScriptEnabled = Options.JavaScriptEnabled;
			image.GetSettings().PluginsEnabled = Options.PluginsEnabled;
			image.GetSettings().AllowContentHeightResize = Options.AllowContentHeightResize;
			image.GetSettings().RenderPageOnTimeout = Options.RenderPageOnTimeout;
			image.GetSettings().ScaleImages = Options.ScaleImages;
			image.GetSettings().DenyLocalFileAccess = Options.DenyLocalFileAccess;
			image.GetSettings().PrintMediaType = (Options.CssMediaType == HtmlToPdfCssMediaType.Print);
			image.GetSettings().NavigationDelay = navigationDelay;
			image.GetSettings().RetryCount = retryCount;
			image.GetSettings().Username = Options.Authentication.Username;
			image.GetSettings().Password = Options.Authentication.Password;
			image.GetSettings().MinPageLoadTime = Options.MinPageLoadTime;
			image.GetSettings().MaxPageLoadTime = Options.MaxPageLoadTime;
			image.GetSettings().SecureProtocol = Options.SecureProtocol;

			image.GetSettings().HttpCookies.Add(Options.HttpCookies);
			image.GetSettings().HttpHeaders.Add(Options.HttpHeaders);
			image.GetSettings().HttpPostParameters.Add(Options.HttpPostParameters);
			image.GetSettings().UseInternalEngine = true;
			image.GetSettings().HtmlPath = htmlPath;

			image.GetSettings().BookmarkOptions.CssSelectors = Options.PdfBookmarkOptions.CssSelectors;
			image.GetSettings().MappingOptions.CssSelectors = Options.WebElementsMappingOptions.CssSelectors;
			image.GetSettings().HiddenElements.CssSelectors = Options.HiddenWebElements.CssSelectors;

			// The initial page size, used for stamping unless a single rendered stream resizes the
			// page below.
			float convertedPdfPageHeight = pdf.GetLastPage().GetHeight();
			float convertedPdfPageWidth = pdf.GetLastPage().GetWidth();

			int lastPageIndex = -1;
			RectangleF lastPageRectangle = RectangleF.Empty;
			RectangleF[] pageRectangles = null;
			float pixelWebPageWidth = 0f;
			float pixelWebPageHeight = 0f;
			float pdfWebPageHeight = 0f;
			float pdfWebPageWidth = 0f;
			float resizeRatio = 1f;

            bool timeOut = false;
            try
            {
                // The same slot discipline as WebKit: a failed wait sets timeOut, so the finally
                // block skips the release.
                AcquireConversionSlot().WaitOne();
            }
            catch
            {
                timeOut = true;
            }

			ImageHolder[] imageStreams = null;
			layoutDocument = null;
			string htmlFilePath = null;

			try
			{
				logger.LogTrace(MessageCatalog.Decode(-75755035));

				// This renderer overload returns streams without separate resource files. The
				// layout document and the saved html path come back through out parameters.
				if (isUrl)
					imageStreams = image.RenderUrl(url, out layoutDocument, out htmlFilePath);
				else
					imageStreams = image.RenderHtml(htmlString, baseUrl, htmlPath, out layoutDocument, out htmlFilePath);

				// Only a single returned stream is processed, and it is read as a complete PDF.
				// With any other count nothing is drawn, and the page info keeps its defaults.
				if (imageStreams.Length == 1)
				{
					// The stream is copied into memory before parsing, so the holder can be
					// disposed in the finally block while renderedPdf keeps its bytes.
					MemoryStream pdfStream = new MemoryStream();
					TextUtilities.CopyStream((Stream)imageStreams[0].GetStream(), pdfStream);
					PdfRenderContext renderedPdf = new PdfRenderContext(pdfStream);

					// Templates are added with applyVisibility true because this path draws no
					// html through the page options; the first, odd and even flags are set on the
					// templates instead.
					if (Options.DisplayHeader)
					{
						this.AddHeaderTemplate(pdf, true);
					}

					if (Options.DisplayFooter)
					{
						AddFooterTemplate(pdf, true);
					}

					if (Options.GenerateSinglePagePdf)
					{
						// Single-page height: margins, plus shown header and footer, plus
						// AvailableHeight for each rendered page. The page only ever grows.
						// Example: margins 20+20, header 50 and 3 pages of 752 give 2346.
						float singlePageHeight = Options.MarginTop + Options.MarginBottom;
						if (Options.DisplayHeader)
							singlePageHeight += Header.Height;
						if (Options.DisplayFooter)
							singlePageHeight += Footer.Height;
						singlePageHeight += image.AvailableHeight * renderedPdf.GetPageTree().Count;

						if (singlePageHeight > pdf.GetLastPage().GetSize().Height)
							pdf.GetLastPage().SetSize(new SizeF(pdf.GetLastPage().GetSize().Width, singlePageHeight));
					}

					convertedPdfPageHeight = pdf.GetLastPage().GetHeight();
					convertedPdfPageWidth = pdf.GetLastPage().GetWidth();

					if (Options.GenerateSinglePagePdf)
					{
						// Each rendered page is drawn on page 0 at k times that page's own height,
						// which requires all rendered pages to have the same height to stack
						// without gaps.
						PdfPage2 firstPage = pdf.GetPageTree()[0];
						for (int k = 0; k < renderedPdf.GetPageTree().Count; k++)
						{
							ContentBlock content = renderedPdf.GetPageTree()[k].GetContentBlock();
							firstPage.GetGraphics().DrawLayout(new PointF(0f, k * content.GetSize().Height), content);
						}

						// One rectangle covering the visible bounds of page 0 serves both as the
						// page rectangle and as the last page rectangle.
						pageRectangles = new RectangleF[1];
						pageRectangles[0] = pdf.GetPageTree()[0].GetGraphics().GetVisibleBounds();
						lastPageIndex = 0;
						lastPageRectangle = pdf.GetPageTree()[0].GetGraphics().GetVisibleBounds();
					}
					else
					{
						// The first rendered page goes onto the existing initial page, each later
						// one onto a newly added page, all at the origin. Each page rectangle is
						// the rendered content size.
						int renderedPagesCount = renderedPdf.GetPageTree().Count;
						pageRectangles = new RectangleF[renderedPagesCount];
						for (int k = 0; k < renderedPagesCount; k++)
						{
							ContentBlock content = renderedPdf.GetPageTree()[k].GetContentBlock();
							PdfPage2 targetPage;
							if (k == 0 && pdf.GetPageTree().Count > 0)
								targetPage = pdf.GetPageTree()[0];
							else
								targetPage = pdf.AddPage();

							targetPage.GetGraphics().DrawLayout(new PointF(0f, 0f), content);
							pageRectangles[k] = new RectangleF(new PointF(0f, 0f), content.GetSize());
						}

						// Rendered page k lands on document page k, so the last document index
						// also indexes pageRectangles.
						lastPageIndex = pdf.GetPageTree().Count - 1;
						lastPageRectangle = pageRectangles[lastPageIndex];
					}
				}

				logger.LogTrace(MessageCatalog.Decode(-75755116));

				if (layoutDocument != null)
				{
					webPageInformation = new WebPageInformation();
					webPageInformation.Title = layoutDocument.GetFirstText();
					webPageInformation.Keywords = layoutDocument.GetSecondText();
					webPageInformation.Description = layoutDocument.GetThirdText();
				}
				conversionOptions.SetLayoutDocument(layoutDocument);
			}
			finally
			{
				if (imageStreams != null)
				{
					for (int k = 0; k < imageStreams.Length; k++)
					{
						if (imageStreams[k] != null)
						{
							imageStreams[k].Dispose();
							imageStreams[k] = null;
						}
					}
				}

				if (!timeOut)
				{
					try
					{
						AcquireConversionSlot().Release();
					}
					catch { }
				}
			}

			if (layoutDocument != null)
			{
				float scaleY, scaleX;
				// Layout coordinates are converted to page coordinates by WidthLimit over OffsetX
				// on both axes. resizeRatio applies the same ratio after converting WidthLimit to
				// page units. Example: WidthLimit 555 and OffsetX 1110 give 0.5, so x 200 maps to
				// 100.
				scaleY = scaleX = (float)layoutDocument.GetWidthLimit() / (float)layoutDocument.GetOffsetX();
				resizeRatio = pdf.GetLastPage().GetGraphics().BlendBrushes((float)layoutDocument.GetWidthLimit(), pdf.GetLastPage().GetGraphics().GetBrush(), MeasureUnit.Pixel) / layoutDocument.GetOffsetX();

				// Links are suppressed for the Pdf_X_1a and Pdf_SiqQ_a conformance levels. Both
				// flags use the same test.
				bool externalLinksBlocked = pdf.GetConformanceLevel() == PdfConformance2.Pdf_X_1a || pdf.GetConformanceLevel() == PdfConformance2.Pdf_SiqQ_a;
				bool internalLinksBlocked = pdf.GetConformanceLevel() == PdfConformance2.Pdf_X_1a || pdf.GetConformanceLevel() == PdfConformance2.Pdf_SiqQ_a;

				RectangleF clipped;

				if (Options.GenerateSinglePagePdf)
				{
					// Everything maps onto page 0. An item's one-based page number moves it down
					// by HeightLimit per earlier page, matching how the pages were stacked.
					// Example: HeightLimit 752, y 100 at scale 0.5 on page 3 gives 50 + 1504 =
					// 1554.
					int pageIndex = 0;
					PdfPage2 page = pdf.GetPageTree()[pageIndex];
					RectangleF pageArea = new RectangleF(0f, 0f, page.GetWidth(), page.GetHeight());

					// external links
					if (!externalLinksBlocked && layoutDocument.GetItems() != null && conversionOptions.IsExternalLinksEnabled())
					{
						// Only items with a positive page index become link shapes, and each one
						// is clipped to the page first.
						foreach (TextRegion3 link in conversionOptions.GetLayoutDocument().GetItems())
						{
							if (link.GetIndex() > 0)
							{
								RectangleF bounds = link.GetBounds();
								if (TryClipRectangle(bounds.Y * scaleY + layoutDocument.GetHeightLimit() * (link.GetIndex() - 1), bounds.Height * scaleY, bounds.X * scaleX, bounds.Width * scaleX, pageArea, out clipped))
								{
									pdf.AddShape(page, clipped, link.GetText());
								}
							}
						}
					}

					// internal links
					if (!internalLinksBlocked && layoutDocument.GetLinkedEntries() != null && conversionOptions.IsInternalLinksEnabled())
					{
						// First pass records where each internal link sits. Links inside hidden
						// regions or outside the page are skipped; otherwise the clipped rectangle
						// and the page index are appended to two lists that stay parallel.
						for (int k = 0; k < conversionOptions.GetLayoutDocument().GetLinkedEntries().Count; k++)
						{
							PageLayout7 link = (PageLayout7)conversionOptions.GetLayoutDocument().GetLinkedEntries().GetByIndex(k);
							if (link.GetPageNumber() > 0 && link.GetStyle().GetSortOrder() > 0)
							{
								RectangleF bounds = link.GetBounds();
								if (!conversionOptions.GetHiddenRegions().Contains(bounds.X, bounds.Y, bounds.Width, bounds.Height)
									&& TryClipRectangle(bounds.Y * scaleY + layoutDocument.GetHeightLimit() * (link.GetPageNumber() - 1), bounds.Height * scaleY, bounds.X * scaleX, bounds.Width * scaleX, pageArea, out clipped))
								{
									link.GetAnnotations().Add(clipped);
									link.GetItems().Add(pageIndex);
								}
							}
						}

						// Second pass places anchors. The top is rounded to three decimals, and an
						// anchor counts only when its top-left lies inside the page, with the far
						// edges excluded.
						for (int k = 0; k < conversionOptions.GetLayoutDocument().GetFnmEntries().Count; k++)
						{
							PlacedText anchor = (PlacedText)conversionOptions.GetLayoutDocument().GetFnmEntries().GetByIndex(k);
							if (anchor.GetSortOrder() > 0)
							{
								RectangleF bounds = anchor.GetBounds();
								double top = bounds.Y * scaleY + layoutDocument.GetHeightLimit() * (anchor.GetSortOrder() - 1);
								top = Math.Round(top, 3);
								double left = bounds.X * scaleX;
								double areaTop = pageArea.Y, areaHeight = pageArea.Height, areaLeft = pageArea.X, areaWidth = pageArea.Width;
								if (top >= areaTop && top < areaTop + areaHeight && left >= areaLeft && left < areaLeft + areaWidth)
								{
									anchor.SetOrigin(new PointF((float)left, (float)top));
									anchor.SetAnchorIndex(pageIndex);
								}
							}
						}

						// Third pass connects the two. A link needs at least one recorded
						// rectangle and an anchor placed by the second pass (its GetStyle object);
						// one target is created at the anchor origin and every rectangle gets an
						// annotation to it. Errors for one link or rectangle are swallowed.
						for (int k = 0; k < layoutDocument.GetLinkedEntries().Count; k++)
						{
							PageLayout7 link = (PageLayout7)layoutDocument.GetLinkedEntries().GetByIndex(k);
							if (link.GetPageNumber() > 0 && link.GetStyle().GetSortOrder() > 0)
							{
								try
								{
									if (link.GetItems().Count > 0 && link.GetStyle().GetAnchorIndex() >= 0)
									{
										ActionTarget target = pdf.AddPathPointPair(page, link.GetStyle().GetOrigin());
										for (int r = 0; r < link.GetItems().Count; r++)
										{
											RectangleF linkRectangle = (RectangleF)link.GetAnnotations()[r];
											try
											{
												pdf.AddTextBlock(page, target, linkRectangle);
											}
											catch { }
										}
									}
								}
								catch { }
							}
						}
					}

					// named destinations
					if (layoutDocument.GetGlyphs() != null)
					{
						// Named destinations are not clipped. Each one with a positive page number
						// gets a target at its scaled position and is registered under its text.
						for (int k = 0; k < layoutDocument.GetGlyphs().Count; k++)
						{
							TextRegion2 destination = (TextRegion2)layoutDocument.GetGlyphs().GetByIndex(k);
							if (destination.GetPriority() > 0)
							{
								RectangleF bounds = destination.GetBounds();
								float top = bounds.Y * scaleY + layoutDocument.GetHeightLimit() * (destination.GetPriority() - 1);
								float left = bounds.X * scaleX;
								ActionTarget target = pdf.AddPathPointPair(page, new PointF(left, top));
								pdf.AddNamedReference(destination.GetText(), target);
							}
						}
					}

					// web elements mapping
					if (layoutDocument.GetRecords() != null)
					{
						// Only rectangles with positive width and height after clipping are kept,
						// because TryClipRectangle returns zero-size rectangles for items that
						// only touch an edge. The page index and the rectangle are appended in
						// parallel for AddMappedWebElements.
						for (int k = 0; k < layoutDocument.GetRecords().Count; k++)
						{
							TextItem item = (TextItem)layoutDocument.GetRecords().GetByIndex(k);
							if (item.GetAlignment() > 0)
							{
								RectangleF bounds = item.GetBounds();
								if (TryClipRectangle(bounds.Y * scaleY + layoutDocument.GetHeightLimit() * (item.GetAlignment() - 1), bounds.Height * scaleY, bounds.X * scaleX, bounds.Width * scaleX, pageArea, out clipped)
									&& clipped.Height > 0f && clipped.Width > 0f)
								{
									item.GetItems().Add(pageIndex);
									item.GetMarkers().Add(clipped);
								}
							}
						}

						AddMappedWebElements(layoutDocument);
					}
				}
				else
				{
					// Each item stays on its own page. It is clipped against a WidthLimit by
					// HeightLimit area, and page numbers beyond the page count are skipped, so
					// page lookups stay in range.
					RectangleF webPageArea = new RectangleF(0f, 0f, (float)layoutDocument.GetWidthLimit(), (float)layoutDocument.GetHeightLimit());

					// external links
					if (!externalLinksBlocked && layoutDocument.GetItems() != null && conversionOptions.IsExternalLinksEnabled())
					{
						foreach (TextRegion3 link in conversionOptions.GetLayoutDocument().GetItems())
						{
							if (link.GetIndex() > 0 && link.GetIndex() <= pdf.GetPageTree().Count)
							{
								RectangleF bounds = link.GetBounds();
								if (TryClipRectangle(bounds.Y * scaleY, bounds.Height * scaleY, bounds.X * scaleX, bounds.Width * scaleX, webPageArea, out clipped))
								{
									PdfPage2 page = pdf.GetPageTree()[link.GetIndex() - 1];
									pdf.AddShape(page, clipped, link.GetText());
								}
							}
						}
					}

					// internal links
					if (!internalLinksBlocked && layoutDocument.GetLinkedEntries() != null && conversionOptions.IsInternalLinksEnabled())
					{
						for (int k = 0; k < conversionOptions.GetLayoutDocument().GetLinkedEntries().Count; k++)
						{
							PageLayout7 link = (PageLayout7)conversionOptions.GetLayoutDocument().GetLinkedEntries().GetByIndex(k);
							// Both the link's page and its anchor's page must lie within the
							// document. Otherwise the link is ignored.
							if (link.GetPageNumber() > 0 && link.GetStyle().GetSortOrder() > 0 && link.GetPageNumber() <= pdf.GetPageTree().Count && link.GetStyle().GetSortOrder() <= pdf.GetPageTree().Count)
							{
								RectangleF bounds = link.GetBounds();
								if (!conversionOptions.GetHiddenRegions().Contains(bounds.X, bounds.Y, bounds.Width, bounds.Height)
									&& TryClipRectangle(bounds.Y * scaleY, bounds.Height * scaleY, bounds.X * scaleX, bounds.Width * scaleX, webPageArea, out clipped))
								{
									int linkPageIndex = link.GetPageNumber() - 1;
									link.GetAnnotations().Add(clipped);
									link.GetItems().Add(linkPageIndex);
								}
							}
						}

						for (int k = 0; k < conversionOptions.GetLayoutDocument().GetFnmEntries().Count; k++)
						{
							PlacedText anchor = (PlacedText)conversionOptions.GetLayoutDocument().GetFnmEntries().GetByIndex(k);
							if (anchor.GetSortOrder() > 0 && anchor.GetSortOrder() <= pdf.GetPageTree().Count)
							{
								RectangleF bounds = anchor.GetBounds();
								double top = bounds.Y * scaleY;
								top = Math.Round(top, 3);
								double left = bounds.X * scaleX;
								double areaTop = webPageArea.Y, areaHeight = webPageArea.Height, areaLeft = webPageArea.X, areaWidth = webPageArea.Width;
								// The anchor's one-based page becomes the zero-based index stored
								// on the anchor, which the third pass uses to find the target
								// page.
								int anchorPageIndex = anchor.GetSortOrder() - 1;
								if (top >= areaTop && top < areaTop + areaHeight && left >= areaLeft && left < areaLeft + areaWidth)
								{
									anchor.SetOrigin(new PointF((float)left, (float)top));
									anchor.SetAnchorIndex(anchorPageIndex);
								}
							}
						}

						for (int k = 0; k < layoutDocument.GetLinkedEntries().Count; k++)
						{
							PageLayout7 link = (PageLayout7)layoutDocument.GetLinkedEntries().GetByIndex(k);
							if (link.GetPageNumber() > 0 && link.GetStyle().GetSortOrder() > 0 && link.GetPageNumber() <= pdf.GetPageTree().Count && link.GetStyle().GetSortOrder() <= pdf.GetPageTree().Count)
							{
								try
								{
									if (link.GetItems().Count > 0 && link.GetStyle().GetAnchorIndex() >= 0)
									{
										PointF origin = link.GetStyle().GetOrigin();
										// The target goes on the anchor's page, while each
										// annotation goes on the page recorded for that rectangle
										// in the first pass.
										PdfPage2 targetPage = pdf.GetPageTree()[link.GetStyle().GetAnchorIndex()];
										ActionTarget target = pdf.AddPathPointPair(targetPage, origin);
										for (int r = 0; r < link.GetItems().Count; r++)
										{
											RectangleF linkRectangle = (RectangleF)link.GetAnnotations()[r];
											PdfPage2 linkPage = pdf.GetPageTree()[(int)link.GetItems()[r]];
											try
											{
												pdf.AddTextBlock(linkPage, target, linkRectangle);
											}
											catch { }
										}
									}
								}
								catch { }
							}
						}
					}

					// named destinations
					if (layoutDocument.GetGlyphs() != null)
					{
						for (int k = 0; k < layoutDocument.GetGlyphs().Count; k++)
						{
							TextRegion2 destination = (TextRegion2)layoutDocument.GetGlyphs().GetByIndex(k);
							if (destination.GetPriority() > 0 && destination.GetPriority() <= pdf.GetPageTree().Count)
							{
								RectangleF bounds = destination.GetBounds();
								float top = bounds.Y * scaleY;
								float left = bounds.X * scaleX;
								// Each destination points to its own page, with no vertical
								// stacking offset.
								PdfPage2 page = pdf.GetPageTree()[destination.GetPriority() - 1];
								ActionTarget target = pdf.AddPathPointPair(page, new PointF(left, top));
								pdf.AddNamedReference(destination.GetText(), target);
							}
						}
					}

					// web elements mapping
					if (layoutDocument.GetRecords() != null)
					{
						for (int k = 0; k < layoutDocument.GetRecords().Count; k++)
						{
							TextItem item = (TextItem)layoutDocument.GetRecords().GetByIndex(k);
							// Only items whose page number is within the document are mapped, and
							// the zero-based page index is stored with the rectangle.
							if (item.GetAlignment() > 0 && item.GetAlignment() <= pdf.GetPageTree().Count)
							{
								RectangleF bounds = item.GetBounds();
								int itemPageIndex = item.GetAlignment() - 1;
								if (TryClipRectangle(bounds.Y * scaleY, bounds.Height * scaleY, bounds.X * scaleX, bounds.Width * scaleX, webPageArea, out clipped)
									&& clipped.Height > 0f && clipped.Width > 0f)
								{
									item.GetItems().Add(itemPageIndex);
									item.GetMarkers().Add(clipped);
								}
							}
						}

						AddMappedWebElements(layoutDocument);
					}
				}
			}

			// The content size in pixels is OffsetX by OffsetY. It is converted to page units for
			// the result.
			pixelWebPageWidth = layoutDocument != null ? layoutDocument.GetOffsetX() : 0f;
			pixelWebPageHeight = layoutDocument != null ? layoutDocument.GetOffsetY() : 0f;
			pdfWebPageHeight = pdf.GetLastPage().GetGraphics().BlendBrushes(pixelWebPageHeight, MeasureUnit.Pixel, pdf.GetLastPage().GetGraphics().GetBrush());
			pdfWebPageWidth = pdf.GetLastPage().GetGraphics().BlendBrushes(pixelWebPageWidth, MeasureUnit.Pixel, pdf.GetLastPage().GetGraphics().GetBrush());

			conversionResult = new HtmlToPdfResult(pdf.GetPageTree().Count, new SizeF(pixelWebPageWidth, pixelWebPageHeight), new SizeF(pdfWebPageWidth, pdfWebPageHeight), pdf.GetLastPage().GetSize(), resizeRatio, lastPageIndex, lastPageRectangle, pageRectangles, webPageInformation, htmlFilePath);

			bool applyPoweredByText = true;
			if (!String.IsNullOrEmpty(GlobalProperties.LicenseKey))
			{
				ReceiptRecord licenseInfo = VersionValidator.ValidateVersion(GlobalProperties.LicenseKey);
				if (licenseInfo.GetStatus() == LicenseType.Limited)
				{
					// A Limited key whose GetIssuedAt date has passed throws after the document is
					// complete.
					if (DateTime.Now.CompareTo(licenseInfo.GetIssuedAt()) > 0)
					{
						throw new HtmlToPdfException("The license key limited period has expired. Please contact support@cyvovex.com to get a new license key");
					}
				}
				if (licenseInfo.GetKind() != LicenseKind.Community)
				{
					applyPoweredByText = false;
				}
			}
			if (applyPoweredByText)
			{
				this.DrawPoweredByText(pdf, "www.selectpdf.com", convertedPdfPageHeight, convertedPdfPageWidth);
			}

			// Trimming runs after the result was built, so the result's page count still includes
			// removed pages.
			pagesTruncated = Options.DemoMode && this.TrimDemoPages(pdf);
			return pdf;
        }

        #endregion

		#region Blink engine

		/// <summary>
		/// Converts an url or a html string to a pdf document
		/// </summary>
		/// <param name="url">The url, or null is the htmlString parameter should be used</param>
		/// <param name="htmlString">The html string if used</param>
		/// <param name="baseUrl">The base url to resolve images if conversion from html string</param>
		/// <param name="htmlPath">The html file path if conversion from a local html file</param>
		/// <param name="isUrl">True to convert the url, false to convert the html string</param>
		/// <returns>The converted pdf document</returns>
		private PdfRenderContext ConvertWithBlink(string url, string htmlString, string baseUrl, string htmlPath, bool isUrl)
		{
			// The context carries this instance and the target document to the page-added and log
			// callbacks registered below.
			UrlConversionContext context = new UrlConversionContext();
			context.owner = this;

            logger.LogTrace(MessageCatalog.Decode(-75755194));

            context.document = new PdfRenderContext(PdfEnumConverter2.ToStandardKind(Options.PdfStandard), PdfEnumConverter2.ToColorSpace(Options.ColorSpace));

			context.document.SetOwnsChildren(true);
			context.document.SetIsMerged(mergeDocuments);
			context.document.SetPageSize(new Margins2(Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom));
			if (Options.PdfPageSize == PdfPageSize.Custom)
				context.document.GetLastPage().SetSize(Options.PdfPageCustomSize);
			else
			{
				context.document.GetLastPage().SetSize(PageSizeLookup.GetPageDimensions(Options.PdfPageSize));
				context.document.GetLastPage().SetOrientation(Options.PdfPageOrientation == PdfPageOrientation.Portrait ? LocalPageOrientation.Portrait : LocalPageOrientation.Landscape);
			}
			context.document.SetCompressionLevel(ConvertCompressionLevel(Options.PdfCompressionLevel));
			context.document.SetPdfVersion(useNewPdfVersion ? PdfVersion.Pdf15 : PdfVersion.Pdf14);
			context.document.SetIsClosed(Options.JpegCompressionEnabled);
			context.document.SetPageIndex(Options.JpegCompressionLevel);
			context.document.GetFontResource().SetHideToolbar(Options.ViewerPreferences.HideToolbar);
			context.document.GetFontResource().SetHideMenuBar(Options.ViewerPreferences.HideMenuBar);
			context.document.GetFontResource().SetHideWindowUI(Options.ViewerPreferences.HideWindowUI);
			context.document.GetFontResource().SetFitWindow(Options.ViewerPreferences.FitWindow);
			context.document.GetFontResource().SetCenterWindow(Options.ViewerPreferences.CenterWindow);
			context.document.GetFontResource().SetDisplayDocTitle(Options.ViewerPreferences.DisplayDocTitle);
			context.document.GetFontResource().SetNonFullScreenPageMode(PdfAlignmentConverter.ToLocalFullScreenExitMode(Options.ViewerPreferences.NonFullScreenPageMode));
			context.document.GetFontResource().SetPageLayout(PdfAlignmentConverter.ToLocalViewerPageLayout(Options.ViewerPreferences.PageLayout));
			context.document.GetFontResource().SetPageMode(PdfAlignmentConverter.ToLocalViewerPageMode(Options.ViewerPreferences.PageMode));
			if (Options.PdfDocumentInformation.Author != null && Options.PdfDocumentInformation.Author != String.Empty)
				context.document.GetDocumentInfo().SetAuthor(Options.PdfDocumentInformation.Author);
			if (Options.PdfDocumentInformation.Producer != null && Options.PdfDocumentInformation.Producer != String.Empty)
				context.document.GetDocumentInfo().SetProducer(Options.PdfDocumentInformation.Producer);
			if (Options.PdfDocumentInformation.Keywords != null && Options.PdfDocumentInformation.Keywords != String.Empty)
				context.document.GetDocumentInfo().SetKeywords(Options.PdfDocumentInformation.Keywords);
			if (Options.PdfDocumentInformation.Subject != null && Options.PdfDocumentInformation.Subject != String.Empty)
				context.document.GetDocumentInfo().SetSubject(Options.PdfDocumentInformation.Subject);
			if (Options.PdfDocumentInformation.Title != null && Options.PdfDocumentInformation.Title != String.Empty)
				context.document.GetDocumentInfo().SetTitle(Options.PdfDocumentInformation.Title);
			if (Options.PdfDocumentInformation.CreationDate.CompareTo(DateTime.MinValue) != 0)
				context.document.GetDocumentInfo().SetCreationDate(Options.PdfDocumentInformation.CreationDate);

			if (Options.SecurityOptions.IsSecurityEnabled())
			{
				context.document.GetAcroForm().SetCanAssembleDocument(Options.SecurityOptions.CanAssembleDocument);
				context.document.GetAcroForm().SetCanCopyContent(Options.SecurityOptions.CanCopyContent);
				context.document.GetAcroForm().SetCanAccessibilityCopyContent(Options.SecurityOptions.CanAccessibilityCopyContent);
				context.document.GetAcroForm().SetCanEditAnnotations(Options.SecurityOptions.CanEditAnnotations);
				context.document.GetAcroForm().SetCanEditContent(Options.SecurityOptions.CanEditContent);
				context.document.GetAcroForm().SetCanFillFormFields(Options.SecurityOptions.CanFillFormFields);
				context.document.GetAcroForm().SetCanPrint(Options.SecurityOptions.CanPrint);
				context.document.GetAcroForm().SetEncryptionKeySize(ContentType.Key128Bit);
				context.document.GetAcroForm().SetOwnerPassword(Options.SecurityOptions.OwnerPassword);
				context.document.GetAcroForm().SetUserPassword(Options.SecurityOptions.UserPassword);
			}

			// The printable area comes from the page size, the custom and landscape flags, the
			// margins and the shown header and footer heights. Its width and height become the
			// renderer page size, and its left and top go to the layout builder.
			PrintArea printArea = PrintArea.FromSizeWithMargins(Options.PdfPageSize == PdfPageSize.Custom ? Options.PdfPageCustomSize : PageSizeLookup.GetPageDimensions(Options.PdfPageSize), Options.PdfPageSize == PdfPageSize.Custom, Options.PdfPageOrientation != PdfPageOrientation.Portrait, Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom, Options.DisplayHeader ? Header.Height : 0f, Options.DisplayFooter ? Footer.Height : 0f);

			ClientOptions dy = new ClientOptions();

			// In demo mode without explicit page ranges, Note gets a catalog text followed by the
			// demo page count 6. Otherwise it holds the user's ranges, or an empty string.
			if (Options.DemoMode && String.IsNullOrEmpty(Options.PageRanges))
				dy.Note = MessageCatalog.Decode(-75732192) + 6.ToString();
			else
				dy.Note = Options.PageRanges ?? String.Empty;

			// Local file access is denied when either the global force flag or the option is set.
			dy.Trim = (GlobalProperties.ForceDenyLocalFileAccess || Options.DenyLocalFileAccess);
			// ClientOptions fields are reused under unrelated names: Width and Height carry the
			// minimum and maximum page load times, and Host and Username the engine and temporary
			// file paths. Read each assignment for its meaning rather than trusting the field
			// name.
			dy.Width = Options.MinPageLoadTime;
			dy.Height = Options.MaxPageLoadTime;
			dy.Host = Options.BlinkEnginePath;
            dy.Username = Options.BlinkEngineTemporaryFilesPath;
			dy.Verbose = (Options.Tagged || Options.PdfStandard == PdfStandard.PdfA3A);
			dy.ImageSize = new Size(Options.WebPageWidth, Options.WebPageHeight);
			dy.UseCache = (Options.WebPageFixedSize);
			dy.AllowZoom = (Options.CssMediaType != HtmlToPdfCssMediaType.Screen);
			dy.Comment = Options.WindowStatus ?? String.Empty;
            dy.Header = (Options.VisibleWebElementSelector);
			dy.Validate = (Options.JavaScriptEnabled);
			dy.EnableDebug = (Options.EnableOfflineMode);
			dy.Compress = (Options.WebGlEnabled);
			dy.ScaleFactor = (new SizeF((float)printArea.Width, (float)printArea.Height));
			dy.Normalize = (Options.LazyImagesLoadingEnabled);
			dy.BatchSize = (Options.LazyImagesLoadingDelay);
			dy.TimeoutMs = (Options.BlinkEngineLaunchTimeout);
			dy.MaxRetries = (Options.BlinkEngineLaunchMaxTries);
			dy.RetryDelayMs = (Options.BlinkMaxThreadPoolWorkers);
			dy.Tags = (Options.ClickElementsSelectors);
			dy.QueueLimit = (Options.ClickElementsDelayBefore);
			dy.MaxItems = (Options.ClickElementsDelayAfter);
            dy.Aliases = Options.HiddenWebElements.CssSelectors;
            dy.Excludes = Options.PdfBookmarkOptions.CssSelectors;
            dy.Includes = Options.WebElementsMappingOptions.CssSelectors;

            dy.Title = Options.StartupScript;
            dy.Subtitle = Options.PostLoadingScript;
            dy.PoolSize = Options.PostLoadingScriptDelayAfter;
            dy.Footer = Options.CustomCSS;

            // Pretty is true only for the Manual startup mode.
            dy.Pretty = (Options.StartupMode == HtmlToPdfStartupMode.Manual);

            // The login page, the field selectors, the credentials and the delays travel in Prefix
            // through Offset. They are skipped when LoginOptions is null.
            if (Options.LoginOptions != null)
            {
                dy.Prefix = Options.LoginOptions.LoginPage;
                dy.Suffix = Options.LoginOptions.UsernameFieldSelector;
                dy.Separator = Options.LoginOptions.PasswordFieldSelector;
                dy.Culture = Options.LoginOptions.SubmitButtonSelector;
                dy.TimeZone = Options.LoginOptions.Username;
                dy.Encoding = Options.LoginOptions.Password;
                dy.Retries = Options.LoginOptions.DelayBefore;
                dy.Offset = Options.LoginOptions.DelayAfter;
            }

            dy.Password = (Options.ExternalBrowserEndpoint);
			dy.KeepAlive = (Options.DrawBackground);

            dy.Locale = (Options.ProxyOptions.HostName);
            dy.Level = (Options.ProxyOptions.PortNumber);
            dy.Scheme = (Options.ProxyOptions.Username);
            dy.Realm = (Options.ProxyOptions.Password);
            // Headers receives the cookie collection and Cookies the header collection. Whatever
            // reads the request has to keep this same pairing.
            dy.Headers = (Options.HttpCookies);
            dy.Cookies = (Options.HttpHeaders);
            dy.QueryParams = (Options.HttpPostParameters);
            dy.Referrer = (Options.Authentication.Username);
            dy.UserAgent = (Options.Authentication.Password);
            dy.UseProxy = (Options.AllowContentHeightResize);

            // The shared semaphore goes to the request, so the concurrency limit covers this
            // engine too. This method itself neither waits on it nor releases it.
            dy.ConcurrencyGate = AcquireConversionSlot(); // semaphore
            dy.LogSink = new LogSink(context.OnLog);

            WebPageRenderer renderer = new WebPageRenderer(loggerFactory, Options.LFNB);
            // WriteRequest applies the options to the renderer, and SendRequest performs the
            // conversion and returns PDF bytes. Those bytes are parsed into a separate context
            // whose pages are copied into context.document afterwards.
            ApiRequestHelper.WriteRequest(dy, renderer);

            LayoutDocument layoutDocument;
            string htmlFilePath;
            PdfRenderContext pdf = new PdfRenderContext(new MemoryStream(ApiRequestHelper.SendRequest(dy, renderer, isUrl, url, htmlString, baseUrl, out layoutDocument, out htmlFilePath)));

            // These settings tell the layout builder how to place the rendered pages into the
            // configured document: the print area, the margins, the header and footer heights, the
            // single-page, link and bookmark switches, and values reported back by the renderer.
            RenderOptions pdfWriterSettings = new RenderOptions();
            pdfWriterSettings.Padding = printArea.Width;
            pdfWriterSettings.Spacing = printArea.Height;
            pdfWriterSettings.Offset = printArea.Left;
            pdfWriterSettings.Depth = printArea.Top;
            pdfWriterSettings.Scale = Options.MarginTop;
            pdfWriterSettings.Ratio = Options.MarginBottom;
            pdfWriterSettings.MinHeight = (Options.DisplayHeader ? Header.Height : 0f);
            pdfWriterSettings.MaxHeight = (Options.DisplayFooter ? Footer.Height : 0f);
            pdfWriterSettings.IsVisible = (Options.GenerateSinglePagePdf);
            pdfWriterSettings.ShowBorder = (Options.ExternalLinksEnabled);
            pdfWriterSettings.ShowLabel = (Options.InternalLinksEnabled);
            pdfWriterSettings.IsEnabled = (Options.PdfBookmarkOptions.CssSelectors != null && Options.PdfBookmarkOptions.CssSelectors.Length > 0);
            // Element mapping is enabled only when selectors are given and the renderer reports a
            // non-empty proxy address.
            pdfWriterSettings.IsLocked = (Options.WebElementsMappingOptions.CssSelectors != null && Options.WebElementsMappingOptions.CssSelectors.Length > 0 && !string.IsNullOrEmpty(renderer.GetProxyAddress()));
            pdfWriterSettings.Title = renderer.GetProxyAddress();
            pdfWriterSettings.IsReadOnly = renderer.CanRenderImage();
            pdfWriterSettings.Opacity = renderer.GetHeightInPoints();
            pdfWriterSettings.Indices = renderer.GetPageIndices();
            pdfWriterSettings.IsSelected = (Options.Tagged || Options.PdfStandard == PdfStandard.PdfA3A);
            pdfWriterSettings.Description = Options.Language;
            // An explicit title wins. Otherwise the page title from the layout document is used,
            // or null when there is none.
            pdfWriterSettings.Tag = (!string.IsNullOrEmpty(Options.Title) ? Options.Title : (layoutDocument != null ? layoutDocument.GetFirstText() : null));
            pdfWriterSettings.Style = (context.document.GetPageTree().Count > 0 ? context.document.GetPageTree()[0] : null);
            pdfWriterSettings.Level = 0;
            pdfWriterSettings.Kind = new PageAddedHandler(context.OnPageAdded);
            pdfWriterSettings.Source = new MessageLoggedHandler(context.OnLog);
            pdfWriterSettings.Separator = MessageCatalog.Decode(-75726991);

            // BuildPage copies the rendered pages into context.document. Its scaleX and scaleY
            // size the stamped band, its items become mapped web elements, and its selected index,
            // bounds and regions become the last-page info of the result.
            PageLayout4 layout = PageLayoutBuilder.BuildPage(context.document, pdf, pdfWriterSettings);
            float convertedPdfPageHeight = layout.scaleY;
            float convertedPdfPageWidth = layout.scaleX;

            foreach (RegionInfo region in layout.items)
            {
                // Each region's key and value pairs become page index and rectangle pairs of one
                // WebElement. Elements accumulate in the options' result across conversions.
                WebElementPdfRectangle[] rectangles = new WebElementPdfRectangle[region.Regions.Count];
                for (int r = 0; r < rectangles.Length; r++)
                {
                    rectangles[r] = new WebElementPdfRectangle(region.Regions[r].Key, region.Regions[r].Value);
                }
                Options.WebElementsMappingOptions.Result.Add(new WebElement(region.Label, rectangles, region.Summary, region.Category, region.Tags, region.Comment));
            }

            if (layoutDocument != null)
            {
                webPageInformation = new WebPageInformation();
                webPageInformation.Title = layoutDocument.GetFirstText();
                webPageInformation.Keywords = layoutDocument.GetSecondText();
                webPageInformation.Description = layoutDocument.GetThirdText();
            }

            int lastPageIndex = layout.selectedIndex;
            RectangleF lastPageRectangle = layout.bounds;
            RectangleF[] pageRectangles = layout.regions;

            // Content size, PDF size and scale factor for the result are derived from the layout
            // document and the final document.
            GlyphBounds2 sizes = GlyphBounds2.FromRun(layoutDocument, context.document);
            conversionResult = new HtmlToPdfResult(context.document.GetPageTree().Count, new SizeF(sizes.ContentWidth, sizes.ContentHeight), new SizeF(sizes.PdfWidth, sizes.PdfHeight), context.document.GetLastPage().GetSize(), sizes.ScaleFactor, lastPageIndex, lastPageRectangle, pageRectangles, webPageInformation, htmlFilePath);

            bool applyPoweredByText = true;
            if (!String.IsNullOrEmpty(GlobalProperties.LicenseKey))
            {
                ReceiptRecord licenseInfo = VersionValidator.ValidateVersion(GlobalProperties.LicenseKey);
                if (licenseInfo.GetStatus() == LicenseType.Limited)
                {
                    if (DateTime.Now.CompareTo(licenseInfo.GetIssuedAt()) > 0)
                    {
                        throw new HtmlToPdfException("The license key limited period has expired. Please contact support@cyvovex.com to get a new license key");
                    }
                }
                if (licenseInfo.GetKind() != LicenseKind.Community)
                {
                    applyPoweredByText = false;
                }
            }
            if (applyPoweredByText)
            {
                this.DrawPoweredByText(context.document, "www.selectpdf.com", convertedPdfPageHeight, convertedPdfPageWidth);
            }

            logger.LogTrace(MessageCatalog.Decode(-75755147));

            // Trimming runs after stamping and after the result was built.
            pagesTruncated = Options.DemoMode && this.TrimDemoPages(context.document);
            return context.document;
        }

		#endregion

		#region Chromium engine

		/// <summary>
		/// Converts an url or a html string to a pdf document
		/// </summary>
		/// <param name="url">The url, or null is the htmlString parameter should be used</param>
		/// <param name="htmlString">The html string if used</param>
		/// <param name="baseUrl">The base url to resolve images if conversion from html string</param>
		/// <param name="htmlPath">The html file path if conversion from a local html file</param>
		/// <param name="isUrl">True to convert the url, false to convert the html string</param>
		/// <returns>The converted pdf document</returns>
		private PdfRenderContext ConvertWithChromium(string url, string htmlString, string baseUrl, string htmlPath, bool isUrl)
		{
			// The Chromium counterpart of the Blink context. It holds the owner and the target
			// document for the callbacks.
			HtmlConversionContext context = new HtmlConversionContext();
			context.owner = this;

            logger.LogTrace(MessageCatalog.Decode(-75755221));

            context.document = new PdfRenderContext(PdfEnumConverter2.ToStandardKind(Options.PdfStandard), PdfEnumConverter2.ToColorSpace(Options.ColorSpace));

			context.document.SetOwnsChildren(true);
			context.document.SetIsMerged(mergeDocuments);
			context.document.SetPageSize(new Margins2(Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom));
			if (Options.PdfPageSize == PdfPageSize.Custom)
				context.document.GetLastPage().SetSize(Options.PdfPageCustomSize);
			else
			{
				context.document.GetLastPage().SetSize(PageSizeLookup.GetPageDimensions(Options.PdfPageSize));
				context.document.GetLastPage().SetOrientation(Options.PdfPageOrientation == PdfPageOrientation.Portrait ? LocalPageOrientation.Portrait : LocalPageOrientation.Landscape);
			}
			context.document.SetCompressionLevel(ConvertCompressionLevel(Options.PdfCompressionLevel));
			context.document.SetPdfVersion(useNewPdfVersion ? PdfVersion.Pdf15 : PdfVersion.Pdf14);
			context.document.SetIsClosed(Options.JpegCompressionEnabled);
			context.document.SetPageIndex(Options.JpegCompressionLevel);
			context.document.GetFontResource().SetHideToolbar(Options.ViewerPreferences.HideToolbar);
			context.document.GetFontResource().SetHideMenuBar(Options.ViewerPreferences.HideMenuBar);
			context.document.GetFontResource().SetHideWindowUI(Options.ViewerPreferences.HideWindowUI);
			context.document.GetFontResource().SetFitWindow(Options.ViewerPreferences.FitWindow);
			context.document.GetFontResource().SetCenterWindow(Options.ViewerPreferences.CenterWindow);
			context.document.GetFontResource().SetDisplayDocTitle(Options.ViewerPreferences.DisplayDocTitle);
			context.document.GetFontResource().SetNonFullScreenPageMode(PdfAlignmentConverter.ToLocalFullScreenExitMode(Options.ViewerPreferences.NonFullScreenPageMode));
			context.document.GetFontResource().SetPageLayout(PdfAlignmentConverter.ToLocalViewerPageLayout(Options.ViewerPreferences.PageLayout));
			context.document.GetFontResource().SetPageMode(PdfAlignmentConverter.ToLocalViewerPageMode(Options.ViewerPreferences.PageMode));
			if (Options.PdfDocumentInformation.Author != null && Options.PdfDocumentInformation.Author != String.Empty)
				context.document.GetDocumentInfo().SetAuthor(Options.PdfDocumentInformation.Author);
			if (Options.PdfDocumentInformation.Producer != null && Options.PdfDocumentInformation.Producer != String.Empty)
				context.document.GetDocumentInfo().SetProducer(Options.PdfDocumentInformation.Producer);
			if (Options.PdfDocumentInformation.Keywords != null && Options.PdfDocumentInformation.Keywords != String.Empty)
				context.document.GetDocumentInfo().SetKeywords(Options.PdfDocumentInformation.Keywords);
			if (Options.PdfDocumentInformation.Subject != null && Options.PdfDocumentInformation.Subject != String.Empty)
				context.document.GetDocumentInfo().SetSubject(Options.PdfDocumentInformation.Subject);
			if (Options.PdfDocumentInformation.Title != null && Options.PdfDocumentInformation.Title != String.Empty)
				context.document.GetDocumentInfo().SetTitle(Options.PdfDocumentInformation.Title);
			if (Options.PdfDocumentInformation.CreationDate.CompareTo(DateTime.MinValue) != 0)
				context.document.GetDocumentInfo().SetCreationDate(Options.PdfDocumentInformation.CreationDate);

			if (Options.SecurityOptions.IsSecurityEnabled())
			{
				context.document.GetAcroForm().SetCanAssembleDocument(Options.SecurityOptions.CanAssembleDocument);
				context.document.GetAcroForm().SetCanCopyContent(Options.SecurityOptions.CanCopyContent);
				context.document.GetAcroForm().SetCanAccessibilityCopyContent(Options.SecurityOptions.CanAccessibilityCopyContent);
				context.document.GetAcroForm().SetCanEditAnnotations(Options.SecurityOptions.CanEditAnnotations);
				context.document.GetAcroForm().SetCanEditContent(Options.SecurityOptions.CanEditContent);
				context.document.GetAcroForm().SetCanFillFormFields(Options.SecurityOptions.CanFillFormFields);
				context.document.GetAcroForm().SetCanPrint(Options.SecurityOptions.CanPrint);
				context.document.GetAcroForm().SetEncryptionKeySize(ContentType.Key128Bit);
				context.document.GetAcroForm().SetOwnerPassword(Options.SecurityOptions.OwnerPassword);
				context.document.GetAcroForm().SetUserPassword(Options.SecurityOptions.UserPassword);
			}

			PrintArea printArea = PrintArea.FromSizeWithMargins(Options.PdfPageSize == PdfPageSize.Custom ? Options.PdfPageCustomSize : PageSizeLookup.GetPageDimensions(Options.PdfPageSize), Options.PdfPageSize == PdfPageSize.Custom, Options.PdfPageOrientation != PdfPageOrientation.Portrait, Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom, Options.DisplayHeader ? Header.Height : 0f, Options.DisplayFooter ? Footer.Height : 0f);

			ClientOptions dy = new ClientOptions();
			// The Chromium request also carries a default name from the catalog, the
			// render-on-timeout switch, the maximum conversion time and the log file name. These
			// are not set on the Blink path.
			dy.DefaultName = MessageCatalog.Decode(-75755816);
			dy.Trim = (GlobalProperties.ForceDenyLocalFileAccess || Options.DenyLocalFileAccess);
            dy.Width = Options.MinPageLoadTime;
            dy.Height = Options.MaxPageLoadTime;
			dy.Secure = (Options.RenderPageOnTimeout);
			dy.Limit = (Options.MaxConversionTime);
			dy.Host = Options.CefEnginePath;
            dy.Username = Options.CefEngineTemporaryFilesPath;
            dy.ImageSize = new Size(Options.WebPageWidth, Options.WebPageHeight);
			dy.UseCache = (Options.WebPageFixedSize);
			dy.Persistent = (Options.ManagedContentTrimming);
			// Async is true only when managed trimming is on and its mode is Ink. Persistent
			// reflects trimming alone.
			dy.Async = (Options.ManagedContentTrimming && Options.ManagedContentTrimmingMode == ManagedContentTrimmingMode.Ink);
			dy.AllowZoom = (Options.CssMediaType != HtmlToPdfCssMediaType.Screen);
			dy.Validate = (Options.JavaScriptEnabled);
			dy.ScaleFactor = (new SizeF((float)printArea.Width, (float)printArea.Height));
			dy.Tags = (Options.ClickElementsSelectors);
			dy.QueueLimit = (Options.ClickElementsDelayBefore);
			dy.MaxItems = (Options.ClickElementsDelayAfter);
            dy.Aliases = Options.HiddenWebElements.CssSelectors;
            dy.Excludes = Options.PdfBookmarkOptions.CssSelectors;
            dy.Includes = Options.WebElementsMappingOptions.CssSelectors;

            dy.Title = Options.StartupScript;
            dy.Subtitle = Options.PostLoadingScript;
            dy.PoolSize = Options.PostLoadingScriptDelayAfter;
            dy.Footer = Options.CustomCSS;

            dy.Pretty = (Options.StartupMode == HtmlToPdfStartupMode.Manual);

            dy.Verbose = (Options.Tagged || Options.PdfStandard == PdfStandard.PdfA3A);
			dy.KeepAlive = (Options.DrawBackground);
			dy.UseProxy = (Options.AllowContentHeightResize);
			dy.Normalize = (Options.LazyImagesLoadingEnabled);
			dy.BatchSize = (Options.LazyImagesLoadingDelay);
			dy.Compress = (Options.WebGlEnabled);
			dy.EnableDebug = (Options.EnableOfflineMode);
			dy.Comment = Options.WindowStatus ?? String.Empty;
            dy.Header = (Options.VisibleWebElementSelector);
            // The same demo page-range rule as Blink: without explicit ranges the count 6 is
            // appended to a catalog text.
            if (Options.DemoMode && String.IsNullOrEmpty(Options.PageRanges))
				dy.Note = MessageCatalog.Decode(-75732192) + 6.ToString();
			else
				dy.Note = Options.PageRanges ?? String.Empty;
			dy.Mode = Options.LFN;

            dy.Locale = (Options.ProxyOptions.HostName);
            dy.Level = (Options.ProxyOptions.PortNumber);
            dy.Scheme = (Options.ProxyOptions.Username);
            dy.Realm = (Options.ProxyOptions.Password);
            dy.Headers = (Options.HttpCookies);
            dy.Cookies = (Options.HttpHeaders);
            dy.QueryParams = (Options.HttpPostParameters);
            dy.Referrer = (Options.Authentication.Username);
            dy.UserAgent = (Options.Authentication.Password);

            // Login fields are skipped when LoginOptions is null, so they keep their ClientOptions
            // defaults.
            if (Options.LoginOptions != null)
            {
                dy.Prefix = Options.LoginOptions.LoginPage;
                dy.Suffix = Options.LoginOptions.UsernameFieldSelector;
                dy.Separator = Options.LoginOptions.PasswordFieldSelector;
                dy.Culture = Options.LoginOptions.SubmitButtonSelector;
                dy.TimeZone = Options.LoginOptions.Username;
                dy.Encoding = Options.LoginOptions.Password;
                dy.Retries = Options.LoginOptions.DelayBefore;
                dy.Offset = Options.LoginOptions.DelayAfter;
            }

            // The shared semaphore is handed over. This method does not wait on it or release it.
            dy.ConcurrencyGate = AcquireConversionSlot(); // semaphore
            dy.LogSink = new LogSink(context.OnLog);

            HtmlRenderer data = new HtmlRenderer();
            // Settings are serialized into the renderer object, then its Author value is
            // normalized in place.
            RequestBuilder.SerializeSettings(dy, data);
            data.Author(ArgumentHelper.Normalize(data.Author()));

            // A null or empty html string becomes a minimal empty page, so the engine always gets
            // markup. Url conversions are not affected.
            if (!isUrl && String.IsNullOrEmpty(htmlString)) htmlString = "<html><body></body></html>";

            LayoutDocument layoutDocument;
            string htmlFilePath;
            PdfRenderContext pdf = new PdfRenderContext(new MemoryStream(RequestBuilder.ExecuteRequest(dy, data, isUrl, url, htmlString, baseUrl, out layoutDocument, out htmlFilePath)));

            RenderOptions pdfWriterSettings = new RenderOptions();
            pdfWriterSettings.Padding = printArea.Width;
            pdfWriterSettings.Spacing = printArea.Height;
            pdfWriterSettings.Offset = printArea.Left;
            pdfWriterSettings.Depth = printArea.Top;
            pdfWriterSettings.Scale = Options.MarginTop;
            pdfWriterSettings.Ratio = Options.MarginBottom;
            pdfWriterSettings.MinHeight = (Options.DisplayHeader ? Header.Height : 0f);
            pdfWriterSettings.MaxHeight = (Options.DisplayFooter ? Footer.Height : 0f);
            pdfWriterSettings.IsVisible = (Options.GenerateSinglePagePdf);
            pdfWriterSettings.ShowBorder = (Options.ExternalLinksEnabled);
            pdfWriterSettings.ShowLabel = (Options.InternalLinksEnabled);
            pdfWriterSettings.IsEnabled = (Options.PdfBookmarkOptions.CssSelectors != null && Options.PdfBookmarkOptions.CssSelectors.Length > 0);
            pdfWriterSettings.IsLocked = (Options.WebElementsMappingOptions.CssSelectors != null && Options.WebElementsMappingOptions.CssSelectors.Length > 0);
            pdfWriterSettings.Items = data.Annotations();
            // The anchor position is computed from the rendered PDF and the renderer's range,
            // loaded flag and scale.
            pdfWriterSettings.Mode = PageLayoutHelper.FindAnchorPosition(pdf, data.Range(), data.IsLoaded(), (float)data.Scale());
            pdfWriterSettings.IsHidden = Options.AllowContentHeightResize;
            pdfWriterSettings.IsReadOnly = data.IsFixedHeightEnabled();
            pdfWriterSettings.Opacity = data.GetScaledHeight();
            pdfWriterSettings.Threshold = data.MarginTop();
            pdfWriterSettings.Tolerance = data.MarginRight();
            pdfWriterSettings.Indices = data.SplitPages();
            // The layout scale is used only when it is positive. Otherwise the weight is 1, which
            // leaves sizes unchanged.
            pdfWriterSettings.Weight = (layoutDocument != null && layoutDocument.GetScale() > 0d ? (float)layoutDocument.GetScale() : 1f);
            pdfWriterSettings.IsExpanded = true;
            pdfWriterSettings.IsSelected = (Options.Tagged || Options.PdfStandard == PdfStandard.PdfA3A);
            pdfWriterSettings.Description = Options.Language;
            pdfWriterSettings.Tag = (!string.IsNullOrEmpty(Options.Title) ? Options.Title : (layoutDocument != null ? layoutDocument.GetFirstText() : null));
            pdfWriterSettings.Style = (context.document.GetPageTree().Count > 0 ? context.document.GetPageTree()[0] : null);
            pdfWriterSettings.Level = 0;
            pdfWriterSettings.Kind = new PageAddedHandler(context.OnPageAdded);
            pdfWriterSettings.Source = new MessageLoggedHandler(context.OnLog);
            pdfWriterSettings.Separator = MessageCatalog.Decode(-75755785);

            // Same placement step as Blink. Its outputs feed the stamped band, the mapped elements
            // and the result in the same way.
            PageLayout4 layout = PageLayoutBuilder.BuildPage(context.document, pdf, pdfWriterSettings);
            float convertedPdfPageHeight = layout.scaleY;
            float convertedPdfPageWidth = layout.scaleX;

            foreach (RegionInfo region in layout.items)
            {
                WebElementPdfRectangle[] rectangles = new WebElementPdfRectangle[region.Regions.Count];
                for (int r = 0; r < rectangles.Length; r++)
                {
                    rectangles[r] = new WebElementPdfRectangle(region.Regions[r].Key, region.Regions[r].Value);
                }
                Options.WebElementsMappingOptions.Result.Add(new WebElement(region.Label, rectangles, region.Summary, region.Category, region.Tags, region.Comment));
            }

            if (layoutDocument != null)
            {
                webPageInformation = new WebPageInformation();
                webPageInformation.Title = layoutDocument.GetFirstText();
                webPageInformation.Keywords = layoutDocument.GetSecondText();
                webPageInformation.Description = layoutDocument.GetThirdText();
            }

            int lastPageIndex = layout.selectedIndex;
            RectangleF lastPageRectangle = layout.bounds;
            RectangleF[] pageRectangles = layout.regions;

            GlyphBounds2 sizes = GlyphBounds2.FromRun(layoutDocument, context.document);
            conversionResult = new HtmlToPdfResult(context.document.GetPageTree().Count, new SizeF(sizes.ContentWidth, sizes.ContentHeight), new SizeF(sizes.PdfWidth, sizes.PdfHeight), context.document.GetLastPage().GetSize(), sizes.ScaleFactor, lastPageIndex, lastPageRectangle, pageRectangles, webPageInformation, htmlFilePath);

            bool applyPoweredByText = true;
            if (!String.IsNullOrEmpty(GlobalProperties.LicenseKey))
            {
                ReceiptRecord licenseInfo = VersionValidator.ValidateVersion(GlobalProperties.LicenseKey);
                if (licenseInfo.GetStatus() == LicenseType.Limited)
                {
                    if (DateTime.Now.CompareTo(licenseInfo.GetIssuedAt()) > 0)
                    {
                        throw new HtmlToPdfException("The license key limited period has expired. Please contact support@cyvovex.com to get a new license key");
                    }
                }
                if (licenseInfo.GetKind() != LicenseKind.Community)
                {
                    applyPoweredByText = false;
                }
            }
            if (applyPoweredByText)
            {
                this.DrawPoweredByText(context.document, "www.selectpdf.com", convertedPdfPageHeight, convertedPdfPageWidth);
            }

            logger.LogTrace(MessageCatalog.Decode(-75755891));

            // Trimming again comes last, after stamping and after the result was recorded.
            pagesTruncated = Options.DemoMode && this.TrimDemoPages(context.document);
            return context.document;
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Clips a rectangle given in double precision to an area
        /// </summary>
        /// <param name="top">Rectangle top</param>
        /// <param name="height">Rectangle height</param>
        /// <param name="left">Rectangle left</param>
        /// <param name="width">Rectangle width</param>
        /// <param name="area">Clipping area</param>
        /// <param name="clipped">The clipped rectangle</param>
        /// <returns>True if the rectangle overlaps the area</returns>
        private static bool TryClipRectangle(double top, double height, double left, double width, RectangleF area, out RectangleF clipped)
        {
            // Stays empty whenever false is returned. All arithmetic is done in double and
            // converted to float only at the end.
            clipped = RectangleF.Empty;

            double areaTop = area.Y;
            double areaHeight = area.Height;
            double areaLeft = area.X;
            double areaWidth = area.Width;

            // An axis overlaps when the start or the end lies inside the area (edges inclusive) or
            // the span covers the whole area. A rectangle that merely touches an edge counts and
            // yields zero size on that axis, which callers filter out when they need area.
            bool verticalOverlap = (top >= areaTop && top <= areaTop + areaHeight) || (top + height >= areaTop && top + height <= areaTop + areaHeight) || (top < areaTop && top + height > areaTop + areaHeight);
            bool horizontalOverlap = (left >= areaLeft && left <= areaLeft + areaWidth) || (left + width >= areaLeft && left + width <= areaLeft + areaWidth) || (left < areaLeft && left + width > areaLeft + areaWidth);
            if (!verticalOverlap || !horizontalOverlap)
                return false;

            double clippedTop = top;
            double clippedHeight = height;
            // Vertical cases: the top inside trims any overflow below; only the bottom inside
            // starts at the area top; a spanning rectangle takes the full area height. Example:
            // area 0..100 with top 80 and height 50 gives 80 and 20; top -30 and height 50 gives 0
            // and 20.
            if (top >= areaTop && top <= areaTop + areaHeight)
            {
                double overflow = top + height - (area.Y + area.Height);
                clippedHeight = overflow > 0d ? height - overflow : height;
            }
            else if (top + height >= areaTop && top + height <= areaTop + areaHeight)
            {
                clippedTop = areaTop;
                clippedHeight = top + height - areaTop;
            }
            else
            {
                clippedTop = areaTop;
                clippedHeight = areaHeight;
            }

            double clippedLeft = left;
            double clippedWidth = width;
            // The same three cases horizontally. Example: area 0..200 with left 150 and width 100
            // gives 150 and 50.
            if (left >= areaLeft && left <= areaLeft + areaWidth)
            {
                double overflow = left + width - (areaLeft + areaWidth);
                clippedWidth = overflow > 0d ? width - overflow : width;
            }
            else if (left + width >= areaLeft && left + width <= areaLeft + areaWidth)
            {
                clippedLeft = areaLeft;
                clippedWidth = left + width - clippedLeft;
            }
            else
            {
                clippedLeft = areaLeft;
                clippedWidth = areaWidth;
            }

            clipped = new RectangleF((float)clippedLeft, (float)clippedTop, (float)clippedWidth, (float)clippedHeight);
            return true;
        }

        /// <summary>
        /// Adds the mapped web elements to the mapping result
        /// </summary>
        /// <param name="layoutDocument">The layout document holding the mapped elements</param>
        private void AddMappedWebElements(LayoutDocument layoutDocument)
        {
            // Only records with at least one recorded page become WebElements. Rectangles pair
            // GetItems with GetMarkers by position, so the two lists must be the same length.
            // Results accumulate in the options' result list.
            for (int k = 0; k < layoutDocument.GetRecords().Count; k++)
            {
                TextItem item = (TextItem)layoutDocument.GetRecords().GetByIndex(k);
                if (item.GetItems().Count != 0)
                {
                    WebElementPdfRectangle[] rectangles = new WebElementPdfRectangle[item.GetItems().Count];
                    for (int r = 0; r < item.GetItems().Count; r++)
                    {
                        rectangles[r] = new WebElementPdfRectangle((int)item.GetItems()[r], (RectangleF)item.GetMarkers()[r]);
                    }
                    Options.WebElementsMappingOptions.Result.Add(new WebElement(item.GetText(), rectangles, item.GetLabel(), item.GetStyle(), item.GetFormat(), item.GetTooltip()));
                }
            }
        }

        /// <summary>
        /// Draws a string on the document pdf
        /// </summary>
        /// <param name="pdf">Pdf document</param>
        /// <param name="text">Text string</param>
        /// <param name="pageHeight">Page height</param>
        /// <param name="pageWidth">Page width</param>
        private void DrawPoweredByText(PdfRenderContext pdf, string text, float pageHeight, float pageWidth)
        {
            if (pdf == null)
				throw new ArgumentNullException("pdf");
			if (text == null)
				throw new ArgumentNullException("str");

			int xToRight = 10;

            // A band across the full page width, 80 tall, with its top at half the page height,
            // added as a template so it appears on pages.
            LayoutItem2 template = pdf.GetTemplates().AddTemplate(new RectangleF(0, pageHeight / 2, pageWidth, 80));
            FontHandle font;

            // The standard Helvetica Bold is used only for the Full standard without tagging.
            // Otherwise an Arial font is added through AddFont, probably embedded for the stricter
            // standards.
            if (Options.PdfStandard == PdfStandard.Full && !Options.Tagged)
				font = pdf.GetFontLibrary().AddStandardFont(StandardFontFace.HelveticaBold);
			else
				font = pdf.GetFontLibrary().AddFont(new Font("arial", 14, FontStyle.Bold, GraphicsUnit.Point), true);
			font.SetSize(14);

			SizeF strSize = new SizeF(100, 50); // default

			TextDrawOptions conversionOptions = pdf.CreateGraphicsState();
			conversionOptions.SetMargins(new Margins2(xToRight, xToRight, 0, 0));
			conversionOptions.SetHorizontalAlign(HorizontalAlign2.Center);
			conversionOptions.SetColor(new PdfColor2(Color.Red));
			conversionOptions.SetMargins(new Margins2(xToRight * 2, 0, (int)strSize.Width, 0));

			// The text is drawn 10 from the left and 5 below the band top, one line tall, with the
			// centered, red options built above.
			template.GetRenderSurface().DrawStringInBoxStyled(xToRight, 5, pageWidth, font.GetLineHeight(), text, font, conversionOptions);
        }

		/// <summary>
		/// Removes the pages over the demo limit
		/// </summary>
		/// <param name="pdf">The pdf document</param>
		/// <returns>True if pages have been removed from the pdf</returns>
		private bool TrimDemoPages(PdfRenderContext pdf)
		{
            // A null document means nothing to trim, so it reports no removal.
            if (pdf == null)
				return false;

            bool removed = false;

            // remove pages
            try
            {
                // Removes pages from the end until 5 remain. An exception stops trimming silently,
                // and the return value still reports any pages already removed.
                while (pdf.GetPageTree().Count > 5)
                {
                    pdf.GetPageTree().Remove(pdf.GetPageTree()[pdf.GetPageTree().Count - 1]);
                    removed = true;
                }
            }
            catch { }

			return removed;
		}

		/// <summary>
		/// Draws the demo text on all the pdf pages
		/// </summary>
		/// <param name="pdf">Pdf document</param>
		/// <param name="addBlankPage">True to add a page explaining that the content could not be rendered</param>
		private void AddDemoWatermark(PdfDocument pdf, bool addBlankPage)
		{
			if (pdf == null)
				return;

			PdfFont font = null;
			PdfFont smallFont = null;
			PdfFont bigFont = null;
			PdfFont smallFontV2 = null;

			// All four fonts must be added; if any fails, the whole watermark is skipped.
			try
			{
				font = pdf.AddFont(PdfStandardFont.HelveticaBold);
				font.Size = 56;
				smallFont = pdf.AddFont(PdfStandardFont.Helvetica);
				smallFont.Size = 9;
				bigFont = pdf.AddFont(PdfStandardFont.HelveticaBold);
				bigFont.Size = 24;
				smallFontV2 = pdf.AddFont(PdfStandardFont.Helvetica);
				smallFontV2.Size = 12;
			}
			catch { return; }

			int c2 = pdf.Pages.Count;
			// Each page is watermarked on its own, so a failure on one page does not stop the
			// others.
			for (int i = 0; i < c2; i++)
			{
				try
				{
					this.AddWatermark(pdf, pdf.Pages[i], font, smallFont);
				}
				catch { }
			}

			// When demo trimming dropped pages, an explanation page is appended and watermarked
			// like the rest. Errors there are swallowed.
			if (addBlankPage)
			{
				try
				{
					PdfPage page = pdf.AddPage();

					this.AddErrorPage(page, bigFont, smallFontV2);

					this.AddWatermark(pdf, page, font, smallFont);
				}
				catch { }
			}
		}

		/// <summary>
		/// Draw text on page
		/// </summary>
		/// <param name="pdf">Pdf document</param>
		/// <param name="page">Page to draw</param>
		/// <param name="font">Font</param>
		/// <param name="smallFont">Small font</param>
		private void AddWatermark(PdfDocument pdf, PdfPage page, PdfFont font, PdfFont smallFont)
		{
            RectangleF clientRectangle = page.ClientRectangle;
			float a_fWidth = clientRectangle.Width;
			float a_fHeight = clientRectangle.Height;
            // The font size follows the page diagonal, diagonal over 18, capped at 56. Example: a
            // 555x752 client area has a diagonal of about 934.6, giving a size of about 51.9.
            float a_Diagonal = (float)Math.Sqrt(a_fWidth * a_fWidth + a_fHeight * a_fHeight);

            float fontSize = Math.Min(56f, a_Diagonal / 18f);
            FontHandle fontHandle = font.fontHandle;
            fontHandle.SetSize(fontSize);
            SizeF fontSizeF = fontHandle.MeasureText("www.selectpdf.com");

            // 0.7071 is cos 45°, the horizontal and vertical extent of the text after the 45
            // degree rotation. x centers that extent and is clamped at 0 when the text is wider
            // than the page; y starts half the rotated rise below the vertical center.
            float x = Math.Max(0f, (a_fWidth - fontSizeF.Width * 0.7071f) / 2f);
            float y = (a_fHeight + fontSizeF.Width * 0.7071f) / 2f;

			// draw with rotation
			TextDrawOptions options = pdf.NativeDocument.CreateGraphicsState();
            options.SetTextBreakMode(TextBreakMode.Cropping);
            options.SetRotation(45f);
            options.SetColor(new PdfColor2(Color.FromArgb(180, 180, 180)));
            options.SetTransparency(pdf.NativeDocument.AddElementWithId(35));

            page.NativePage.GetGraphics().DrawStringInBoxStyled(x, y, fontSizeF.Width + 20f, fontSizeF.Height + 4f, "www.selectpdf.com", fontHandle, options);

			SizeF fontSizeUrl = smallFont.GetTextSize("https://selectpdf.com");
			float urlWidth = fontSizeUrl.Width + 4;
			float urlHeight = fontSizeUrl.Height + 2;

			// A small link text sits in the bottom-right corner, clamped at 0 on tiny pages, and a
			// link annotation covers the same rectangle.
			float urlX = Math.Max(0, a_fWidth - urlWidth - 2);
			float urlY = Math.Max(0, a_fHeight - urlHeight - 2);

			PdfTextElement urlText = new PdfTextElement(urlX, urlY, urlWidth, urlHeight, "https://selectpdf.com", smallFont, new PdfColor(40, 80, 200));
			urlText.HorizontalAlign = PdfTextHorizontalAlign.Left;
			urlText.VerticalAlign = PdfTextVerticalAlign.Top;
			page.Add(urlText);

			PdfExternalLinkElement urlLink = new PdfExternalLinkElement(new RectangleF(urlX, urlY, urlWidth, urlHeight), "https://selectpdf.com");
			page.Add(urlLink);
		}

        /// <summary>
        /// Draw overlay text on a blank page indicating the page could not be converted
        /// </summary>
        /// <param name="page">Pdf page</param>
        /// <param name="font">Font</param>
        /// <param name="smallFont">Small font</param>
        private void AddErrorPage(PdfPage page, PdfFont font, PdfFont smallFont)
		{
			float pageWidth = page.ClientRectangle.Width;
			float pageHeight = page.ClientRectangle.Height;

			// Positions are fractions of the client size: the heading at 30% of the height, the
			// message from 40% spanning 80% of the width, and the link area at 72%, one small-font
			// line plus 8 tall.
			PdfTextElement text = new PdfTextElement(0, pageHeight * 0.3f, pageWidth, 60, "Oops!", font, new PdfColor(60, 60, 60));
			text.HorizontalAlign = PdfTextHorizontalAlign.Center;
			page.Add(text);

			PdfTextElement urlText = new PdfTextElement(pageWidth * 0.1f, pageHeight * 0.4f, pageWidth * 0.8f, pageHeight * 0.55f, "We are sorry, but this page could not be rendered. It might be blocked from robots in robots.txt file.", smallFont, new PdfColor(60, 60, 60));
			urlText.HorizontalAlign = PdfTextHorizontalAlign.Center;
			page.Add(urlText);

            float urlY = pageHeight * 0.72f;
			float urlHeight = smallFont.Size + 8;

			page.Add(new PdfExternalLinkElement(new RectangleF(pageWidth * 0.1f, urlY, pageWidth * 0.8f, urlHeight), "https://selectpdf.com"));
		}

		/// <summary>
		/// Builds a band as wide as the current last page and Header.Height tall, docked to the
		/// top. Each non-null section is bound into it, and the band becomes the document header.
		/// With applyVisibility, the first, odd and even flags go through Selectable, AllowResize
		/// and AllowMove.
		/// </summary>
		private void AddHeaderTemplate(PdfRenderContext pdf, bool applyVisibility)
		{
            if (pdf == null)
                throw new ArgumentNullException("Invalid pdf document");

            LayoutItem2 onHeaderTemplate = pdf.GetTemplates().AddTemplate(new SizeF(pdf.GetLastPage().GetWidth(), Header.Height));
            onHeaderTemplate.Dock(DockSide.Top);
            onHeaderTemplate.Visible(true);

			if (applyVisibility)
			{
				onHeaderTemplate.Selectable(Header.DisplayOnFirstPage);
				onHeaderTemplate.AllowResize(Header.DisplayOnOddPages);
				onHeaderTemplate.AllowMove(Header.DisplayOnEvenPages);
			}

			// A first page number of 1 needs no offset; for example 3 gives a start offset of 2.
			// The total pages offset is applied only when it is not zero.
			if (Header.FirstPageNumber != 1)
				onHeaderTemplate.FirstIndexOffset(Header.FirstPageNumber - 1);

			if (Header.TotalPagesOffset != 0)
				onHeaderTemplate.CountOffset(Header.TotalPagesOffset);

            foreach (PdfSectionElement sectionElement in Header.sections)
			{
				if (sectionElement == null)
					continue;

				// Html sections get the log file name before binding, so their rendering logs
				// under the same name.
				if (sectionElement is PdfHtmlSection)
					(sectionElement as PdfHtmlSection).LFN = Options.LFN;

				sectionElement.BindElement(onHeaderTemplate.GetRenderSurface(), pdf);
			}

            // Registered only after all sections are bound, so the template is complete when it is
            // set as the header.
            pdf.GetTemplates().SetHeader(onHeaderTemplate);
        }

		/// <summary>
		/// Mirror of AddHeaderTemplate using the footer settings and docked to the bottom. When
		/// changing one of the two, keep the other in step.
		/// </summary>
		private void AddFooterTemplate(PdfRenderContext pdf, bool applyVisibility)
		{
			if (pdf == null)
				throw new ArgumentNullException("Invalid pdf document");

			// footer
			LayoutItem2 onFooterTemplate = pdf.GetTemplates().AddTemplate(new SizeF(pdf.GetLastPage().GetWidth(), Footer.Height));
			onFooterTemplate.Dock(DockSide.Bottom);
			onFooterTemplate.Visible(true);

			if (applyVisibility)
			{
				onFooterTemplate.Selectable(Footer.DisplayOnFirstPage);
				onFooterTemplate.AllowResize(Footer.DisplayOnOddPages);
				onFooterTemplate.AllowMove(Footer.DisplayOnEvenPages);
			}

			if (Footer.FirstPageNumber != 1)
				onFooterTemplate.FirstIndexOffset(Footer.FirstPageNumber - 1);

			if (Footer.TotalPagesOffset != 0)
				onFooterTemplate.CountOffset(Footer.TotalPagesOffset);

            foreach (PdfSectionElement sectionElement in Footer.sections)
			{
				if (sectionElement == null)
					continue;

				if (sectionElement is PdfHtmlSection)
					(sectionElement as PdfHtmlSection).LFN = Options.LFN;

				sectionElement.BindElement(onFooterTemplate.GetRenderSurface(), pdf);
			}

			pdf.GetTemplates().SetFooter(onFooterTemplate);
		}

		/// <summary>
		/// Converts from PdfCompressionLevel enum to the internal compression level
		/// </summary>
		/// <param name="compressionLevel">Compression level</param>
		/// <returns>The internal compression level</returns>
		private CompressionLevel ConvertCompressionLevel(PdfCompressionLevel compressionLevel)
		{
            // Unknown values fall back to Normal, the same as the explicit Normal case.
            switch (compressionLevel) {
                case PdfCompressionLevel.NoCompression:
                    return CompressionLevel.NoCompression;
                case PdfCompressionLevel.Normal:
                    return CompressionLevel.Normal;
                case PdfCompressionLevel.Best:
                    return CompressionLevel.Best;
                default:
                    return CompressionLevel.Normal;
            }
		}

        /// <summary>
        /// Empty handlers. They exist only to supply delegates to the graphics setters in the
        /// WebKit path.
        /// </summary>
        private void OnRenderEvent(PageRegion a)
        {
        }

        private void OnRenderEvent(FlagHolder2 a)
        {
        }

        #endregion

        #endregion

        /// <summary>
        /// Creates the process-wide semaphore on first use under a lock, with initial and maximum
        /// counts read from MaximumConcurrentConversions at that moment. A later change to that
        /// value does not resize it. This method assigns the field only once, so reading it after
        /// the lock returns the same instance.
        /// </summary>
        internal static Semaphore AcquireConversionSlot()
		{
			lock (semaphoreLock)
			{
				if (conversionSemaphore == null)
					conversionSemaphore = new Semaphore(HtmlToPdfOptions.MaximumConcurrentConversions, HtmlToPdfOptions.MaximumConcurrentConversions);
			}

			return conversionSemaphore;
		}

		/// <summary>
		/// The lock object and the semaphore are static, so the concurrency limit spans all
		/// converter instances in the process.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private static object semaphoreLock = new object();
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private static Semaphore conversionSemaphore = null;

		private sealed partial class UrlConversionContext
		{
			/// <summary>
			/// Filled right after construction in the Blink path. The callbacks reach the converter
			/// through owner and the target document through document.
			/// </summary>
			public HtmlToPdf owner;
			public PdfRenderContext document;
		}

		private sealed partial class HtmlConversionContext
		{
			/// <summary>
			/// Filled right after construction in the Chromium path, with the same roles as in the
			/// Blink context.
			/// </summary>
			public HtmlToPdf owner;
			public PdfRenderContext document;
		}
    }
}
