/*
 * Converts a web address or an HTML string into a PDF document. It picks one of four rendering
 * paths, configures a DocumentEngine from the options, header and footer, and saves a summary of
 * the run in conversionResult. ConvertUrl and ConvertHtmlString choose the path from
 * Options.RenderingEngine, wrap the returned engine in a PdfDocument and give it the logger
 * factory. Each path applies page size, compression, viewer, metadata and security settings, then
 * renders the content and places header and footer templates. It also maps links, anchors and
 * bookmarks, and trims the result to PdfPageSizeLimit pages. Every path draws on one process-wide
 * semaphore, sized by HtmlToPdfOptions.MaximumConcurrentConversions, and bookmarks are appended to
 * Options.GetExtraOptions().GetItems().
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;

using Microsoft.Extensions.Logging;

namespace SelectPdf
{
    /// <summary>
    /// Represents a HTML to PDF converter
    /// </summary>
    public partial class HtmlToPdf
    {
        #region Fields

        /// <summary>
        /// Upper bound on the pages any path keeps. ApplyPageCutIfNeeded removes pages past it. The
        /// restricted WebKit path copies at most this many rendered pages. Blink and Chromium use
        /// it both in the default page range string and as MaxPages for post-processing. With a
        /// value of 5, a seven-page render ends with page indexes 0 to 4, and an error index of 6
        /// is pulled back to 4.
        /// </summary>
        private const int PdfPageSizeLimit = 5;

        /// <summary>
        /// Created once in the constructor and exposed through Options. Every conversion reads it.
        /// The bookmark steps also call Add on its extra-options item list, and nothing in this
        /// class removes those items, so repeated conversions on one converter keep appending to
        /// the same list.
        /// </summary>
        private HtmlToPdfOptions options;
        /// <summary>
        /// Read by DrawHeader and by every size calculation that subtracts Header.Height when
        /// Options.DisplayHeader is true; the per-page display flags are copied into layout flags
        /// or template settings depending on the path.
        /// </summary>
        private PdfHeader header;
        /// <summary>
        /// Read by DrawFooter and by the size calculations that subtract Footer.Height when
        /// Options.DisplayFooter is true; like the header, its first, odd and even page flags reach
        /// the document in two different ways depending on the path.
        /// </summary>
        private PdfFooter footer;

        /// <summary>
        /// Assigned at the very end of each conversion path, after trimming. If a path throws
        /// first, the field keeps the result of the previous call, which is null before any
        /// conversion has completed.
        /// </summary>
        HtmlToPdfResult conversionResult;
        /// <summary>
        /// Replaced only when a path receives a non-null ConversionReport. When the report is null
        /// the object from an earlier conversion stays here and is passed into the new
        /// HtmlToPdfResult unchanged.
        /// </summary>
        WebPageInformation webPageInformation;

        /// <summary>
        /// Given to HtmlToImage as its render ZoomLevel in both WebKit paths. This is separate from
        /// zoomLevel, which goes to the PDF render properties instead.
        /// </summary>
        float nReduceRendering = 0.1f;
        /// <summary>
        /// Passed as PageSplitFactor to the HtmlToImage render options in both WebKit paths; with
        /// no initializer it starts at the int default of zero.
        /// </summary>
        int pageSplitFactor;
        /// <summary>
        /// Passed to IRenderProperties.SetZoomLevel in both WebKit paths; it has no initializer, so
        /// it starts at 0f.
        /// </summary>
        float zoomLevel;
        /// <summary>
        /// Sent through SetWebPageJpegCompressionQuality, while jpegCompressionQuality below goes
        /// through SetJpegCompressionQuality; the two are independent settings on the same render
        /// properties.
        /// </summary>
        int webPageJpegCompressionQuality = 100;
        /// <summary>
        /// Quality value given to IRenderProperties.SetJpegCompressionQuality in both WebKit paths;
        /// it does not affect Options.JpegCompressionLevel, which the document engine receives
        /// separately.
        /// </summary>
        int jpegCompressionQuality = 75;

        /// <summary>
        /// Tuning flags passed into the engine setters. bUseBitmapReducingFilter and
        /// bOptimizeWebPageRendering reach SetEnableBitmapFilter and SetCompressionFlag in all four
        /// paths. The others reach IRenderProperties only in the WebKit paths.
        /// </summary>
        bool bOptimizeEncodingNonAsciiCharacters = true;
        bool bUseBitmapReducingFilter = true;
        bool bMacType42FontGenerator = true;
        /// <summary>
        /// This and the next two flags have no initializer, so a new converter starts with them
        /// false. The first selects CompressionFlag.Disabled, the second is copied into the
        /// CropMarginsWithoutHeaderFooter layout flag, and the third into
        /// SetDisplayHeaderFooterOnBlankPages.
        /// </summary>
        bool bOptimizeWebPageRendering;
        bool bCropRenderingMarginsWithoutHeaderFooter;
        bool bOptimizeDisplayHeaderFooterOnBlankPages;

        /// <summary>
        /// Owned by this converter. The first ConvertUrl or ConvertHtmlString call with each
        /// non-empty Options.LFN adds a FileLoggerProvider to it. The same factory is handed to
        /// HtmlToImage, BlinkRenderer and the resulting PdfDocument, so all of them log through it.
        /// </summary>
        private readonly ILoggerFactory loggerFactory;
        /// <summary>
        /// The Options.LFN values that already have a FileLoggerProvider in loggerFactory.
        /// </summary>
        private readonly Hashtable logFolders = new Hashtable();
        /// <summary>
        /// Created from loggerFactory in the constructor, before any file provider is added; it
        /// writes the trace and error entries around fetching, drawing and saving.
        /// </summary>
        private readonly ILogger logger;

        /// <summary>
        /// Lock object that serializes the lazy creation of conversionSemaphore inside
        /// GetConversionSemaphore, so concurrent first callers cannot create two semaphores.
        /// </summary>
        private static object semaphoreLock = new object();
        /// <summary>
        /// Static, so it is shared by every HtmlToPdf instance in the process. The WebKit paths
        /// wait on it directly, and Blink and Chromium hand it to their renderer options. It is
        /// created on first use, with MaximumConcurrentConversions as both the initial and the
        /// maximum count.
        /// </summary>
        private static Semaphore conversionSemaphore = null;

        #endregion

        #region Properties

        /// <summary>
        /// Creates a new HTML to PDF converter object with default settings
        /// </summary>
        public HtmlToPdf()
        {
            // Each converter gets its own options, header, footer and logger factory, so settings
            // on one instance never leak into another; only the static semaphore is shared.
            options = new HtmlToPdfOptions();
            header = new PdfHeader();
            footer = new PdfFooter();
            loggerFactory = new LoggerFactory();
            // The logger belongs to this converter's factory, so file providers added later by the
            // Convert methods receive the converter's own trace and error messages as well as
            // those of the components sharing the factory.
            logger = loggerFactory.CreateLogger<HtmlToPdf>();
        }

        /// <summary>
        /// Gets the conversion options
        /// </summary>
        public HtmlToPdfOptions Options
        {
            // Returns the live options object rather than a copy, so callers configure a
            // conversion by changing its properties before calling a Convert method.
            get { return options; }
        }

        /// <summary>
        /// Gets the PDF Header
        /// </summary>
        public PdfHeader Header
        {
            get { return header; }
        }

        /// <summary>
        /// Gets the PDF Footer
        /// </summary>
        public PdfFooter Footer
        {
            get { return footer; }
        }

        /// <summary>
        /// Gets the result after a conversion was executed
        /// </summary>
        public HtmlToPdfResult ConversionResult
        {
            // Null until the first conversion completes. After that it describes the most recent
            // conversion that reached its final step: page count, content sizes, final page size,
            // scale factor and error data.
            get { return conversionResult; }
        }
        #endregion

        #region String / Url conversions

        /// <summary>
        /// Converts a URL to a PDF document
        /// </summary>
        /// <param name="url">The URL of the web page that will be converted</param>
        /// <returns>The generated PDF document</returns>
        public PdfDocument ConvertUrl(string url)
        {
            // The engine check runs in a fixed order: Blink, then Chromium, then the restricted
            // WebKit path, then full WebKit. The restricted path is taken when that engine is
            // selected or when GlobalProperties.GetMultiTypeAssemblyUsage() is true. So the global
            // flag forces the restricted path only when neither Blink nor Chromium is chosen.
            PdfDocument doc = null;

            // A FileLoggerProvider is added only on the first call with each non-empty
            // Options.LFN, so three conversions with the same path add one provider.
            AddFileLoggerProvider();

            if (Options.RenderingEngine == RenderingEngine.Blink)
            {
                // The address is passed with a null HTML string, null base URLs and isUrl true, so
                // each path fetches by address. The base URL arguments only matter when converting
                // strings.
                doc = PdfDocument.CreateFromEngine(ConvertUrlBlink(url, null, null, null, true));
            }
            else if (Options.RenderingEngine == RenderingEngine.Chromium)
            {
                doc = PdfDocument.CreateFromEngine(ConvertUrlChromium(url, null, null, null, true));
            }
            else if (Options.RenderingEngine == RenderingEngine.WebKitRestricted || GlobalProperties.GetMultiTypeAssemblyUsage())
            {
                doc = PdfDocument.CreateFromEngine(ConvertUrlWebKitRestricted(url, null, null, null, true));
            }
            else
            {
                doc = PdfDocument.CreateFromEngine(ConvertUrlWebKit(url, null, null, null, true));
            }

            // The PdfDocument takes over this converter's logger factory and LFN value, so
            // operations performed later on the document can keep writing to the same log
            // destinations. LFN is set before the factory is handed over, so the document adds
            // no second provider for the same folder to it.
            doc.LFN = Options.LFN;
            doc.SetLoggerFactory(loggerFactory);

            return doc;
        }

        /// <summary>
        /// Converts an HTML string to PDF document
        /// </summary>
        /// <param name="htmlString">The HTML string that will be converted</param>
        /// <returns>The generated PDF document</returns>
        public PdfDocument ConvertHtmlString(string htmlString)
        {
            // Same dispatch as ConvertUrl. The HTML goes in as htmlString with isUrl false, and
            // both base URL arguments are null, so no base address is supplied for relative
            // resources.
            PdfDocument doc = null;

            AddFileLoggerProvider();

            if (Options.RenderingEngine == RenderingEngine.Blink)
            {
                doc = PdfDocument.CreateFromEngine(ConvertUrlBlink(null, htmlString, null, null, false));
            }
            else if (Options.RenderingEngine == RenderingEngine.Chromium)
            {
                // The Chromium path replaces a null or empty htmlString with a resource string
                // before rendering, while the other three paths pass the value through unchanged.
                doc = PdfDocument.CreateFromEngine(ConvertUrlChromium(null, htmlString, null, null, false));
            }
            else if (Options.RenderingEngine == RenderingEngine.WebKitRestricted || GlobalProperties.GetMultiTypeAssemblyUsage())
            {
                doc = PdfDocument.CreateFromEngine(ConvertUrlWebKitRestricted(null, htmlString, null, null, false));
            }
            else
            {
                doc = PdfDocument.CreateFromEngine(ConvertUrlWebKit(null, htmlString, null, null, false));
            }

            doc.LFN = Options.LFN;
            doc.SetLoggerFactory(loggerFactory);

            return doc;
        }

        /// <summary>
        /// Converts an HTML string to PDF document with resolving relative URLs
        /// </summary>
        /// <param name="htmlString">The HTML string that will be converted</param>
        /// <param name="baseUrl">Sets the base url used to resolve relative external resources links found in the HTML string</param>
        /// <returns>The generated PDF document</returns>
        public PdfDocument ConvertHtmlString(string htmlString, string baseUrl)
        {
            // The same baseUrl is passed twice. In the WebKit paths the first copy goes to the
            // fetch call and the second becomes the renderer's BaseUrl option. Blink and Chromium
            // only pass the first copy on to their renderers.
            PdfDocument doc = null;

            AddFileLoggerProvider();

            if (Options.RenderingEngine == RenderingEngine.Blink)
            {
                doc = PdfDocument.CreateFromEngine(ConvertUrlBlink(null, htmlString, baseUrl, baseUrl, false));
            }
            else if (Options.RenderingEngine == RenderingEngine.Chromium)
            {
                doc = PdfDocument.CreateFromEngine(ConvertUrlChromium(null, htmlString, baseUrl, baseUrl, false));
            }
            else if (Options.RenderingEngine == RenderingEngine.WebKitRestricted || GlobalProperties.GetMultiTypeAssemblyUsage())
            {
                doc = PdfDocument.CreateFromEngine(ConvertUrlWebKitRestricted(null, htmlString, baseUrl, baseUrl, false));
            }
            else
            {
                doc = PdfDocument.CreateFromEngine(ConvertUrlWebKit(null, htmlString, baseUrl, baseUrl, false));
            }

            doc.LFN = Options.LFN;
            doc.SetLoggerFactory(loggerFactory);

            return doc;
        }

        private void AddFileLoggerProvider()
        {
            if (string.IsNullOrEmpty(Options.LFN) || logFolders.ContainsKey(Options.LFN))
                return;
            logFolders.Add(Options.LFN, null);
            loggerFactory.AddProvider(new FileLoggerProvider(Options.LFN));
        }

        /// <summary>
        /// Throws HtmlToPdfException before any document is built when the options ask for
        /// something the WebKit paths do not produce. Both WebKit paths call it first; the Blink
        /// and Chromium paths never do. The restricted argument chooses which resource string is
        /// inserted into the messages and turns on one extra check.
        /// </summary>
        private void CheckPdfAStandardSupport(bool restricted)
        {
            // The name inserted into each message is a resource string chosen only by the
            // restricted flag; it does not depend on any option value.
            string name = restricted ? ResourceStrings.GetString(-1997758206) : ResourceStrings.GetString(-1997758155);

            // Fails whenever Options.GetWaitForLoadEnabled() is true, whatever PdfStandard is set.
            // Blink and Chromium turn the same flag into TaggedPdf instead of rejecting it.
            if (Options.GetWaitForLoadEnabled())
            {
                throw new HtmlToPdfException("PDF/A standards do not support digital signatures. This feature was ignored. Use " + name + " assembly from downloads.example if this feature is needed.");
            }

            // PDF/A-3a is rejected on both WebKit paths; the Blink and Chromium paths accept it
            // and switch on TaggedPdf for it.
            if (Options.PdfStandard == PdfStandard.PdfA3A)
            {
                throw new HtmlToPdfException("PDF/A-3a standard is only supported in " + name + " assembly. Use it from downloads.example if this standard is needed.");
            }

            // Only the restricted path also rejects PDF/A-3b and PDF/A-3u. The full WebKit path
            // accepts them and passes the standard to the DocumentEngine constructor.
            if (restricted)
            {
                if (Options.PdfStandard == PdfStandard.PdfA3B || Options.PdfStandard == PdfStandard.PdfA3U)
                {
                    throw new HtmlToPdfException("PDF/A standards 'PDF/A-3b' & 'PDF/A-3u' are not supported in this assembly.");
                }
            }
        }

        /// <summary>
        /// Full WebKit path. It configures a DocumentEngine, renders the content to bitmaps with
        /// HtmlToImage while holding a semaphore slot, and draws those bitmaps onto PDF pages
        /// according to the fit and page-break options. Then it trims to the page limit, turns
        /// collected bookmarks into BookmarkData and records the result. It returns the open engine
        /// for the caller to wrap or save. It throws HtmlToPdfException when the options are
        /// unsupported, the renderer returns no images or drawing fails.
        /// </summary>
        private DocumentEngine ConvertUrlWebKit(string url, string htmlString, string baseUrl, string baseUrlResolvedDefault, bool isUrl)
        {
            // Runs before anything is allocated, so an unsupported standard or flag fails without
            // creating a document or waiting on the semaphore.
            CheckPdfAStandardSupport(false);

            // The PDF standard and color space are mapped through PdfEnumMapper and fixed when the
            // engine is constructed, before any other setting is applied.
            DocumentEngine document = new DocumentEngine(PdfEnumMapper.ToPdfStandardKind(Options.PdfStandard), PdfEnumMapper.ToColorSpaceKind(Options.ColorSpace));
            document.SetAutoGenerateFormFields(true);
            document.SetEnableBitmapFilter(bUseBitmapReducingFilter);
            document.SetMargins(new ElementLocator(Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom));
            // A custom size is used exactly as given, and no orientation is applied to it. A named
            // size gets its dimensions from PageSizeConverter, and the orientation is set
            // separately. The renderer page size computed later swaps width and height for
            // Landscape to match.
            if (Options.PdfPageSize == PdfPageSize.Custom)
            {
                document.GetPageSettings().SetSize(Options.PdfPageCustomSize);
            }
            else
            {
                document.GetPageSettings().SetSize(PageSizeConverter.GetDimensions(Options.PdfPageSize));
                document.GetPageSettings().SetOrientation(Options.PdfPageOrientation == PdfPageOrientation.Portrait ? ClipOptions.Portrait : ClipOptions.Landscape);
            }
            // GetCompressionLevel maps NoCompression, Normal and Best one to one and falls back to
            // Normal for any other value.
            document.SetCompressionLevel(GetCompressionLevel(Options.PdfCompressionLevel));
            document.SetCompressionFlag(bOptimizeWebPageRendering ? CompressionFlag.Enabled : CompressionFlag.Disabled);
            document.SetJpegCompressionEnabled(Options.JpegCompressionEnabled);
            document.SetJpegCompressionLevel(Options.JpegCompressionLevel);

            // Viewer preferences are copied field by field. The three enum-valued ones go through
            // EnumMapper because the option and engine enums are different types.
            document.GetViewerPreferences().SetHideToolbar(Options.ViewerPreferences.HideToolbar);
            document.GetViewerPreferences().SetHideMenuBar(Options.ViewerPreferences.HideMenuBar);
            document.GetViewerPreferences().SetHideWindowUI(Options.ViewerPreferences.HideWindowUI);
            document.GetViewerPreferences().SetFitWindow(Options.ViewerPreferences.FitWindow);
            document.GetViewerPreferences().SetCenterWindow(Options.ViewerPreferences.CenterWindow);
            document.GetViewerPreferences().SetDisplayDocTitle(Options.ViewerPreferences.DisplayDocTitle);
            document.GetViewerPreferences().SetFullScreenExitMode(EnumMapper.FromLibraryFullScreenExitMode(Options.ViewerPreferences.NonFullScreenPageMode));
            document.GetViewerPreferences().SetPageLayout(EnumMapper.FromLibraryPageLayout(Options.ViewerPreferences.PageLayout));
            document.GetViewerPreferences().SetPageMode(EnumMapper.FromLibraryPageMode(Options.ViewerPreferences.PageMode));

            // Each metadata string is written only when it is neither null nor empty. For example,
            // an empty Author leaves whatever author the engine had by default.
            if (Options.PdfDocumentInformation.Author != null && Options.PdfDocumentInformation.Author != string.Empty)
            {
                document.GetDocumentInfo().SetAuthor(Options.PdfDocumentInformation.Author);
            }
            if (Options.PdfDocumentInformation.Producer != null && Options.PdfDocumentInformation.Producer != string.Empty)
            {
                document.GetDocumentInfo().SetProducer(Options.PdfDocumentInformation.Producer);
            }
            if (Options.PdfDocumentInformation.Keywords != null && Options.PdfDocumentInformation.Keywords != string.Empty)
            {
                document.GetDocumentInfo().SetKeywords(Options.PdfDocumentInformation.Keywords);
            }
            if (Options.PdfDocumentInformation.Subject != null && Options.PdfDocumentInformation.Subject != string.Empty)
            {
                document.GetDocumentInfo().SetSubject(Options.PdfDocumentInformation.Subject);
            }
            if (Options.PdfDocumentInformation.Title != null && Options.PdfDocumentInformation.Title != string.Empty)
            {
                document.GetDocumentInfo().SetTitle(Options.PdfDocumentInformation.Title);
            }

            // DateTime.MinValue is the default of an unset DateTime, so a creation date is written
            // only when the caller assigned one.
            if (Options.PdfDocumentInformation.CreationDate.CompareTo(DateTime.MinValue) != 0)
            {
                document.GetDocumentInfo().SetCreationDate(Options.PdfDocumentInformation.CreationDate);
            }

            // The language goes into the document catalog rather than the info dictionary. Among
            // the four paths, only this one sets it.
            if (Options.PdfDocumentInformation.Language != null && Options.PdfDocumentInformation.Language != string.Empty)
            {
                document.GetCatalog().SetLanguage(Options.PdfDocumentInformation.Language);
            }

            // Permissions and passwords are applied only when GetUserSet() reports that the
            // security options were set. In that case the key size is always 128 bits, whatever
            // passwords are given.
            if (Options.SecurityOptions.GetUserSet())
            {
                document.GetSecurity().SetCanAssembleDocument(Options.SecurityOptions.CanAssembleDocument);
                document.GetSecurity().SetCanCopyContent(Options.SecurityOptions.CanCopyContent);
                document.GetSecurity().SetCanAccessibilityCopyContent(Options.SecurityOptions.CanAccessibilityCopyContent);
                document.GetSecurity().SetCanEditAnnotations(Options.SecurityOptions.CanEditAnnotations);
                document.GetSecurity().SetCanEditContent(Options.SecurityOptions.CanEditContent);
                document.GetSecurity().SetCanFillFormFields(Options.SecurityOptions.CanFillFormFields);
                document.GetSecurity().SetCanPrint(Options.SecurityOptions.CanPrint);
                document.GetSecurity().SetKeySize(EncryptionKeyBits.Key128Bit);
                document.GetSecurity().SetOwnerPassword(Options.SecurityOptions.OwnerPassword);
                document.GetSecurity().SetUserPassword(Options.SecurityOptions.UserPassword);
            }

            // info is the document's render property object. Everything set on it here is read
            // when DrawImages runs. Later it also holds the link table and the conversion report
            // that the bookmark step reads back.
            IRenderProperties info = document.GetRenderProperties();

            // Bitmap drawing is always switched on in this path, text breaking uses cropping, and
            // overall page size optimization is always enabled; the remaining values come from
            // Options or the tuning fields.
            info.SetDrawViaBitmap(true);
            info.SetDrawViaBitmapPdf(true);
            info.SetTextBreakMode(TextBreakMode.Cropping);
            info.SetKeepTextsTogether(Options.KeepTextsTogether);
            info.SetKeepImagesTogether(Options.KeepImagesTogether);
            info.SetEmbedFonts(Options.EmbedFonts);
            info.SetExternalLinksEnabled(Options.ExternalLinksEnabled);
            info.SetInternalLinksEnabled(Options.InternalLinksEnabled);
            info.SetZoomLevel(zoomLevel);
            info.SetDrawBackground(Options.DrawBackground);
            info.SetJpegCompressionQuality(jpegCompressionQuality);
            info.SetWebPageJpegCompressionQuality(webPageJpegCompressionQuality);
            info.SetEncodeNonAsciiCharacters(bOptimizeEncodingNonAsciiCharacters);
            info.SetEmbedTrueTypeFonts(bMacType42FontGenerator);
            info.SetOptimizeOverallPageSize(true);
            info.SetDisplayHeaderFooterOnBlankPages(bOptimizeDisplayHeaderFooterOnBlankPages);
            info.SetPageBreakSettings(new PageBreakSettings());
            // The layout flags carry the header and footer first, odd and even page choices in
            // this path. DrawHeader and DrawFooter are called with false here, so the templates
            // themselves do not set them.
            info.GetLayoutFlags().HeaderOnFirstPage = Header.DisplayOnFirstPage;
            info.GetLayoutFlags().HeaderOnEvenPages = Header.DisplayOnEvenPages;
            info.GetLayoutFlags().HeaderOnOddPages = Header.DisplayOnOddPages;
            info.GetLayoutFlags().FooterOnFirstPage = Footer.DisplayOnFirstPage;
            info.GetLayoutFlags().FooterOnEvenPages = Footer.DisplayOnEvenPages;
            info.GetLayoutFlags().FooterOnOddPages = Footer.DisplayOnOddPages;
            // AvoidCutText is the inverse of Options.DisplayCutText: asking to display cut text
            // turns avoidance off.
            info.GetLayoutFlags().AvoidCutText = !Options.DisplayCutText;
            info.GetLayoutFlags().CropMarginsWithoutHeaderFooter = bCropRenderingMarginsWithoutHeaderFooter;
            info.GetLayoutFlags().EnhancedPageBreaks = Options.PageBreaksEnhancedAlgorithm;

            // The bitmap renderer is sized from WebPageWidth and WebPageHeight. It receives every
            // fetch setting: visible element, startup mode and script, proxy, credentials, load
            // times, cookies, headers, POST parameters, base URL, and selectors for bookmarks,
            // links and hidden form elements.
            HtmlToImage imgConverter = new HtmlToImage(Options.WebPageWidth, Options.WebPageHeight);
            imgConverter.LogFilePath = Options.LFN;
            imgConverter.SetLoggerFactory(loggerFactory);
            imgConverter.WebPageFixedSize = Options.WebPageFixedSize;
            imgConverter.SetVisibleElement(Options.GetHtmlUrl(), Options.GetContentHtml());
            imgConverter.StartupMode = Options.GetStartupMode();
            imgConverter.StartupScript = Options.GetClientState();
            imgConverter.ProxyOptions.HostName = Options.ProxyOptions.HostName;
            imgConverter.ProxyOptions.Username = Options.ProxyOptions.Username;
            imgConverter.ProxyOptions.Password = Options.ProxyOptions.Password;
            imgConverter.ProxyOptions.PortNumber = Options.ProxyOptions.PortNumber;
            imgConverter.ProxyOptions.Type = Options.ProxyOptions.Type;

            imgConverter.GetRenderOptions().JavaScriptEnabled = Options.JavaScriptEnabled;
            imgConverter.GetRenderOptions().PluginsEnabled = Options.PluginsEnabled;
            imgConverter.GetRenderOptions().AdjustPageHeight = Options.AllowContentHeightResize;
            imgConverter.GetRenderOptions().RenderOnTimeout = Options.RenderPageOnTimeout;
            imgConverter.GetRenderOptions().ScaleImages = Options.ScaleImages;
            imgConverter.GetRenderOptions().DenyLocalFileAccess = GlobalProperties.ForceDenyLocalFileAccess || Options.DenyLocalFileAccess;
            // MediaPrint is true only for the Print media type. The Blink and Chromium paths
            // instead treat every value other than Screen as print.
            imgConverter.GetRenderOptions().MediaPrint = Options.CssMediaType == HtmlToPdfCssMediaType.Print;
            imgConverter.GetRenderOptions().ZoomLevel = nReduceRendering;
            imgConverter.GetRenderOptions().PageSplitFactor = pageSplitFactor;
            imgConverter.GetRenderOptions().AuthenticationUsername = Options.Authentication.Username;
            imgConverter.GetRenderOptions().AuthenticationPassword = Options.Authentication.Password;
            imgConverter.GetRenderOptions().MinPageLoadTime = Options.MinPageLoadTime;
            imgConverter.GetRenderOptions().MaxPageLoadTime = Options.MaxPageLoadTime;
            imgConverter.GetRenderOptions().SecureProtocol = Options.SecureProtocol;
            // Cookies, headers and POST parameters are appended to the renderer's collections
            // through Add, not assigned, so the renderer's collections receive the caller's
            // entries.
            imgConverter.GetRenderOptions().HttpCookies.Add(Options.HttpCookies);
            imgConverter.GetRenderOptions().HttpHeaders.Add(Options.HttpHeaders);
            imgConverter.GetRenderOptions().HttpPostParameters.Add(Options.HttpPostParameters);
            imgConverter.GetRenderOptions().BitmapOptimization = true;
            // The renderer's BaseUrl option receives the second base URL argument, while the fetch
            // call below receives both; for ConvertUrl and the single-argument ConvertHtmlString
            // both are null.
            imgConverter.GetRenderOptions().BaseUrl = baseUrlResolvedDefault;
            imgConverter.GetRenderOptions().Bookmarks.CssSelectors = Options.PdfBookmarkOptions.CssSelectors;
            imgConverter.GetRenderOptions().Links.Selectors = Options.GetExtraOptions().GetSelectors();
            imgConverter.GetRenderOptions().Forms.Selectors = Options.GetHiddenWebElements().CssSelectors;

            // The renderer gets the page size in whole points: the custom size as given, or the
            // named size with width and height swapped for landscape. The casts truncate, so a
            // width of 595.3 becomes 595.
            if (Options.PdfPageSize == PdfPageSize.Custom)
            {
                imgConverter.PageWidthPoints = (int)Options.PdfPageCustomSize.Width;
                imgConverter.PageHeightPoints = (int)Options.PdfPageCustomSize.Height;
            }
            else
            {
                SizeF docSize = PageSizeConverter.GetDimensions(Options.PdfPageSize);
                if (Options.PdfPageOrientation == PdfPageOrientation.Portrait)
                {
                    imgConverter.PageWidthPoints = (int)docSize.Width;
                    imgConverter.PageHeightPoints = (int)docSize.Height;
                }
                else
                {
                    imgConverter.PageWidthPoints = (int)docSize.Height;
                    imgConverter.PageHeightPoints = (int)docSize.Width;
                }
            }

            // Removing the margins and, when shown, the header and footer heights leaves the
            // content area that each rendered page should fill. For example, 595 by 842 with
            // 20-point margins on every side and a 50-point header gives 555 by 752. Nothing here
            // clamps the result at zero.
            imgConverter.PageWidthPoints -= Options.MarginLeft + Options.MarginRight;
            imgConverter.PageHeightPoints -= Options.MarginTop + Options.MarginBottom;
            if (Options.DisplayHeader)
            {
                // Header.Height is truncated to an int before subtracting, so a 50.7-point header
                // removes 50 points here, while the page-size sums later in this method add the
                // full float value.
                imgConverter.PageHeightPoints -= (int)Header.Height;
            }
            if (Options.DisplayFooter)
            {
                imgConverter.PageHeightPoints -= (int)Footer.Height;
            }

            // These defaults reach the result if nothing overwrites them: error code -1, an empty
            // error area, no per-element rectangles, zero sizes and a scale factor of 1.
            int errorCode = -1;
            RectangleF errorArea = RectangleF.Empty;
            RectangleF[] domErrorElementsArea = null;
            float webPageWidth = 0f;
            float webPageHeight = 0f;
            float hPoints = 0f;
            float wPoints = 0f;
            float fReduceFactor = 1f;

            // WaitOne blocks until one of the shared slots is free. If the call throws,
            // semaphoreFailed records it, so the finally block does not release a slot this call
            // never took; the conversion then continues without one.
            bool semaphoreFailed = false;
            try
            {
                GetConversionSemaphore().WaitOne();
            }
            catch
            {
                semaphoreFailed = true;
            }

            // Declared outside the try so the finally block can dispose whatever was created, even
            // when fetching throws partway through.
            Image[] arrImgTemp = null;
            PageImage[] bitmaps = null;
            PdfFileContent[] bitmapsLinks = null;
            string outputPdfHtml = null;

            try
            {
                ConversionReport report = null;

                logger.LogTrace(ResourceStrings.GetString(-1997757237));

                // The fetch returns page images, PdfFileContent entries for the link table, a
                // report and the produced HTML. The HTML-string variant also takes both base URL
                // values.
                if (isUrl)
                    bitmaps = imgConverter.FetchUrlPagesWithErrors(url, out bitmapsLinks, out report, out outputPdfHtml);
                else
                    bitmaps = imgConverter.FetchHtmlPagesWithErrors(htmlString, baseUrl, baseUrlResolvedDefault, out bitmapsLinks, out report, out outputPdfHtml);

                // The images are taken out of their PageImage wrappers into a separate array for
                // drawing; both the wrappers and the extracted images are disposed in finally
                // blocks, and each slot is nulled after disposal.
                arrImgTemp = new Image[bitmaps.Length];
                for (int i = 0; i < arrImgTemp.Length; i++)
                {
                    arrImgTemp[i] = bitmaps[i].GetImage();
                }

                // The link table is keyed by each entry's file name. Hashtable.Add throws
                // ArgumentException on a duplicate key, which ends the conversion after the
                // finally blocks release resources.
                Hashtable linksHash = new Hashtable();
                if (bitmapsLinks != null)
                {
                    for (int x = 0; x < bitmapsLinks.Length; x++)
                    {
                        linksHash.Add(bitmapsLinks[x].GetFileName(), bitmapsLinks[x]);
                    }
                }

                // The link table is stored on info before drawing so DrawImages can look up
                // entries by file name.
                info.SetLinkTable(linksHash);

                logger.LogTrace(ResourceStrings.GetString(-1997757265));

                // Page title, keywords and description are captured only when a report came back;
                // otherwise webPageInformation keeps its previous value.
                if (report != null)
                {
                    webPageInformation = new WebPageInformation();
                    webPageInformation.Title = report.GetTitle();
                    webPageInformation.Keywords = report.GetKeywords();
                    webPageInformation.Description = report.GetDescription();
                }

                // The report is stored on info even when null; the bookmark step after trimming
                // reads it back through info.GetConversionReport().
                info.SetConversionReport(report);

                // A null or empty image array goes to the else branch and throws, with a message
                // worded by isUrl; nothing is drawn in that case.
                if (arrImgTemp != null && arrImgTemp.Length != 0)
                {
                    // The first image supplies the width for the whole page set and the pixel
                    // ratio used by the width-only fit branch.
                    Image img = arrImgTemp[0];

                    try
                    {
                        PointF dp = PointF.Empty;
                        SizeF docSizeFinal = default(SizeF);

                        // The content size in pixels takes its width from the first image and its
                        // height as the sum of all images. Two images of 1024 by 3000 and 1024 by
                        // 1200 give 1024 by 4200.
                        webPageWidth = img.Width;
                        webPageHeight = 0f;
                        foreach (Image imgTemp in arrImgTemp)
                            webPageHeight += imgTemp.Height;

                        // Both pixel sizes are converted to points at the page metrics'
                        // resolution. That makes wPoints and hPoints the content size at natural
                        // scale, before any fitting.
                        hPoints = document.GetPageSettings().GetMetrics().Convert(webPageHeight, MeasureUnit.Pixel, document.GetPageSettings().GetMetrics().GetResolution());
                        wPoints = document.GetPageSettings().GetMetrics().Convert(webPageWidth, MeasureUnit.Pixel, document.GetPageSettings().GetMetrics().GetResolution());

                        // When GetPageBreakEnabled() returns true, this block resizes the document
                        // so one page holds all the content. It adds margins and header and footer
                        // heights, then turns page breaking off in info.
                        if (Options.GetPageBreakEnabled())
                        {
                            // compute the new doc size
                            float newDocWidth = wPoints;
                            // One extra point is added to the height in the unscaled case. The
                            // scaled branches below replace the value and do not add it.
                            float newDocHeight = hPoints + 1f;
                            // NoAdjustment keeps the natural width. Any other mode scales wider
                            // content down to the page width, and AutoFit alone also scales
                            // narrower content up. Height always follows by the same ratio.
                            if (Options.AutoFitWidth != HtmlToPdfPageFitMode.NoAdjustment)
                            {
                                if (wPoints > document.GetPageSettings().GetWidth())
                                {
                                    // Shrinking to the page width: content 800 by 2000 on a
                                    // 500-point page gives a height of 2000 × 500/800 = 1250 and a
                                    // width of 500.
                                    newDocHeight = hPoints * (document.GetPageSettings().GetWidth() / wPoints);
                                    newDocWidth = document.GetPageSettings().GetWidth();
                                }
                                else if (Options.AutoFitWidth == HtmlToPdfPageFitMode.AutoFit && wPoints < document.GetPageSettings().GetWidth())
                                {
                                    // Under AutoFit, narrower content is enlarged to the page
                                    // width: content 400 by 2000 on a 500-point page gives a
                                    // factor of 1.25 and a height of 2500.
                                    newDocHeight = hPoints * (document.GetPageSettings().GetWidth() / wPoints);
                                    newDocWidth = document.GetPageSettings().GetWidth();
                                }
                            }
                            // Margins, then header and footer heights, are added on top so the
                            // content keeps the computed size. Continuing 500 by 1250 with
                            // 20-point margins and a 50-point header gives 540 by 1340.
                            newDocWidth += Options.MarginLeft + Options.MarginRight;
                            newDocHeight += Options.MarginTop + Options.MarginBottom;
                            if (Options.DisplayHeader)
                            {
                                newDocHeight += Header.Height;
                            }
                            if (Options.DisplayFooter)
                            {
                                newDocHeight += Footer.Height;
                            }
                            // Page breaks are switched off because the resized page already holds
                            // everything. The new size is set before DrawHeader and DrawFooter
                            // read the page width.
                            info.SetPageBreaksEnabled(false);
                            document.GetPageSettings().SetSize(new SizeF(newDocWidth, newDocHeight));
                        }
                        // The header and footer are drawn after any resize so their templates take
                        // the final page width. Passing false leaves the first, odd and even page
                        // choices to the layout flags set earlier.
                        if (Options.DisplayHeader)
                        {
                            DrawHeader(document, false);
                        }
                        if (Options.DisplayFooter)
                        {
                            DrawFooter(document, false);
                        }

                        // The first image's width in points; it is computed the same way as
                        // wPoints, and only the width-only fit branch below reads it.
                        float imageWidthPoints = document.GetPageSettings().GetMetrics().Convert((float)img.Width, MeasureUnit.Pixel, document.GetPageSettings().GetMetrics().GetResolution());
                        // docSizeFinal starts as the natural content size; each fit branch below
                        // may replace it, and its width becomes the drawing width passed to
                        // DrawImages.
                        docSizeFinal = new SizeF(wPoints, hPoints);

                        // Read after any resize above, so in the page-break branch these are the
                        // enlarged page dimensions and the fit tests below compare against them.
                        float pageWidth = document.GetPageSettings().GetWidth();
                        float pageHeight = document.GetPageSettings().GetHeight();

                        // With both width and height fitting enabled, page breaks are turned off
                        // and the content is scaled by a single factor, which keeps its
                        // proportions while it is fitted to one page.
                        if (Options.AutoFitWidth != HtmlToPdfPageFitMode.NoAdjustment && Options.AutoFitHeight != HtmlToPdfPageFitMode.NoAdjustment)
                        {
                            info.SetPageBreaksEnabled(false);

                            // Content that already fits is enlarged only when width fitting is
                            // AutoFit. The +1 on the width keeps the result just under the page
                            // width. Example: 300 by 400 on a 500 by 800 page gives factors 2 and
                            // 500/301 ≈ 1.661, so the size becomes about 498 by 664.
                            if (!(wPoints > pageWidth) && !(hPoints > pageHeight))
                            {
                                if (Options.AutoFitWidth == HtmlToPdfPageFitMode.AutoFit)
                                {
                                    float factorH = pageHeight / hPoints;
                                    float factorW = pageWidth / (wPoints + 1f);
                                    float reduceFactor = Math.Min(factorH, factorW);
                                    float newWidth = wPoints * reduceFactor;
                                    float newHeight = hPoints * reduceFactor;
                                    docSizeFinal = new SizeF(newWidth, newHeight);
                                }
                            }
                            else if (wPoints > pageWidth && hPoints > pageHeight)
                            {
                                // reduce to page size
                                float factorH = (hPoints + 1f) / pageHeight;
                                // When content overflows both ways, it is divided by the larger
                                // ratio. 1000 by 2000 on a 500 by 800 page gives factorH =
                                // 2001/800 ≈ 2.501 and factorW = 2, so it becomes about 400 by
                                // 800, just under the page height.
                                float factorW = wPoints / pageWidth;
                                float factorMax = Math.Max(factorH, factorW);
                                float newWidth = wPoints / factorMax;
                                float newHeight = hPoints / factorMax;
                                docSizeFinal = new SizeF(newWidth, newHeight);
                            }
                            else if (wPoints > pageWidth)
                            {
                                // When only the width overflows, the content is scaled to exactly
                                // the page width. 1000 by 600 on a 500-point page gives 500 by
                                // 300.
                                float factorW = wPoints / pageWidth;
                                float newWidth = wPoints / factorW;
                                float newHeight = hPoints / factorW;
                                docSizeFinal = new SizeF(newWidth, newHeight);
                            }
                            else
                            {
                                // The remaining case is height-only overflow. Dividing by (hPoints
                                // + 1) / pageHeight lands just under the page height: 400 by 1599
                                // on an 800-point page gives factor 2 and 200 by 799.5.
                                float factorH = (hPoints + 1f) / pageHeight;
                                float newWidth = wPoints / factorH;
                                float newHeight = hPoints / factorH;
                                docSizeFinal = new SizeF(newWidth, newHeight);
                            }
                        }
                        else if (Options.AutoFitHeight != HtmlToPdfPageFitMode.NoAdjustment)
                        {
                            // Height-only fitting also turns page breaks off. It shrinks content
                            // taller than the page using the same +1 rule, and shorter content
                            // keeps its natural size.
                            info.SetPageBreaksEnabled(false);

                            if (hPoints > pageHeight)
                            {
                                float factorH = (hPoints + 1f) / pageHeight;
                                float newWidth = wPoints / factorH;
                                float newHeight = hPoints / factorH;
                                docSizeFinal = new SizeF(newWidth, newHeight);
                            }
                        }
                        else if (Options.AutoFitWidth != HtmlToPdfPageFitMode.NoAdjustment)
                        {
                            // Width-only fitting leaves page breaking as configured and takes the
                            // height from the first image's pixel ratio. A 1000 by 3000 pixel
                            // first image on a 500-point page gives 500 by 1500.
                            if (imageWidthPoints > pageWidth)
                            {
                                // reduce to page size
                                float newWidth = pageWidth;
                                float newHeight = (float)img.Size.Height / img.Size.Width * pageWidth;
                                docSizeFinal = new SizeF(newWidth, newHeight);
                            }
                            else if (Options.AutoFitWidth == HtmlToPdfPageFitMode.AutoFit && imageWidthPoints < pageWidth)
                            {
                                // Under AutoFit, a first image narrower than the page is stretched
                                // to the page width, and the height grows by the same pixel ratio.
                                float newWidth = pageWidth;
                                float newHeight = (float)img.Size.Height / img.Size.Width * pageWidth;
                                docSizeFinal = new SizeF(newWidth, newHeight);
                            }
                        }

                        // -1 and the final width are passed to DrawImages unchanged; nothing else
                        // in this method reads or alters them.
                        float convertWidthAfterPrint = -1f;
                        float documentWidth = docSizeFinal.Width;

                        // fReduceFactor is the drawn width divided by the natural width, and it is
                        // reported in the result. Content 800 points wide drawn at 500 gives
                        // 0.625. When wPoints is zero the value stays 1, avoiding a division by
                        // zero.
                        if (wPoints > 0f)
                            fReduceFactor = docSizeFinal.Width / wPoints;

                        // Empty RenderingEvent callbacks are attached only while DrawImages runs
                        // and are removed in finally. Removing with freshly created delegates
                        // works because C# delegate equality compares target and method.
                        document.GetPageSettings().GetMetrics().AddPageHandler(new PageCallback(RenderingEvent));
                        document.GetPageSettings().GetMetrics().AddResultHandler(new ResultCallback(RenderingEvent));

                        try
                        {
                            logger.LogTrace("ConvertUrl - Convert Begin.");

                            // Draws all images from the origin, scaled to docSizeFinal.Width,
                            // using the settings on info. Through its out parameters it returns
                            // the error page index, that page's area and the per-element
                            // rectangles used by ApplyPageCutIfNeeded and the result.
                            document.GetPageSettings().GetMetrics().DrawImages(dp, arrImgTemp, docSizeFinal.Width, convertWidthAfterPrint, documentWidth, info, RectangleF.Empty, out errorCode, out errorArea, out domErrorElementsArea);

                            logger.LogTrace("ConvertUrl - Convert End.");
                        }
                        catch (Exception ex)
                        {
                            // The original exception is logged with its stack before being
                            // wrapped, because the HtmlToPdfException thrown next carries only the
                            // message text.
                            logger.LogError(ex, "ConvertUrl - Convert Exception.");

                            throw new HtmlToPdfException(string.Format("Conversion finished with following error: {0}", ex.Message));
                        }
                        finally
                        {
                            // Removal sits in finally so the handlers are detached even when
                            // drawing throws.
                            document.GetPageSettings().GetMetrics().RemovePageHandler(new PageCallback(RenderingEvent));
                            document.GetPageSettings().GetMetrics().RemoveResultHandler(new ResultCallback(RenderingEvent));
                        }
                    }
                    finally
                    {
                        // The inner finally disposes the drawn images and nulls each slot, so the
                        // outer finally, which walks the same array, skips them instead of
                        // disposing twice.
                        for (int i = 0; i < arrImgTemp.Length; i++)
                        {
                            if (arrImgTemp[i] != null)
                            {
                                arrImgTemp[i].Dispose();
                                arrImgTemp[i] = null;
                            }
                        }
                    }
                }
                else
                {
                    // Reached when the renderer returns an empty image array; the message depends
                    // on whether an address or an HTML string was being converted.
                    throw new HtmlToPdfException(isUrl ? "Could not convert URL to PDF: no data from renderer." : "Could not convert HTML string to PDF: no data from renderer.");
                }
            }
            finally
            {
                // Runs on success and on every exception raised after the semaphore wait.
                // Wrappers, link-table entries and any images still held are disposed once each,
                // and their slots are set to null.
                if (bitmaps != null)
                {
                    for (int i = 0; i < bitmaps.Length; i++)
                    {
                        if (bitmaps[i] != null)
                        {
                            bitmaps[i].Dispose();
                            bitmaps[i] = null;
                        }
                    }
                }
                if (bitmapsLinks != null)
                {
                    for (int i = 0; i < bitmapsLinks.Length; i++)
                    {
                        if (bitmapsLinks[i] != null)
                        {
                            bitmapsLinks[i].Dispose();
                            bitmapsLinks[i] = null;
                        }
                    }
                }
                if (arrImgTemp != null)
                {
                    for (int i = 0; i < arrImgTemp.Length; i++)
                    {
                        if (arrImgTemp[i] != null)
                        {
                            arrImgTemp[i].Dispose();
                            arrImgTemp[i] = null;
                        }
                    }
                }
                // Released only if WaitOne succeeded. Exceptions from Release are swallowed so a
                // cleanup failure cannot replace the conversion's own exception or result.
                if (!semaphoreFailed)
                {
                    try
                    {
                        GetConversionSemaphore().Release();
                    }
                    catch
                    {
                    }
                }
            }

            // Trimming runs after the semaphore is released. pagesCut tells the bookmark loop
            // below whether stored page indexes may now point past the last page.
            bool pagesCut = ApplyPageCutIfNeeded(document, ref errorCode, ref errorArea, ref domErrorElementsArea);

            ConversionReport bookmarksReport = info.GetConversionReport();
            // The bookmarks are read from the report stored on info, so nothing happens when the
            // renderer returned no report or no bookmark list.
            if (bookmarksReport != null && bookmarksReport.GetBookmarks() != null)
            {
                for (int i = 0; i < bookmarksReport.GetBookmarks().Count; i++)
                {
                    PageLinkGroup bookmark = (PageLinkGroup)bookmarksReport.GetBookmarks().GetByIndex(i);
                    // Bookmarks without recorded pages are skipped; page indexes and rectangles
                    // are parallel lists read at the same position.
                    if (bookmark.GetPageIndexes().Count == 0)
                    {
                        continue;
                    }

                    // After a cut, only fragments on surviving pages are kept, and a bookmark
                    // whose fragments all fell on removed pages is dropped. With five pages left,
                    // a bookmark on pages 2 and 6 keeps only page 2.
                    if (pagesCut)
                    {
                        ArrayList pageIndexes = new ArrayList();
                        ArrayList rectangles = new ArrayList();
                        for (int j = 0; j < bookmark.GetPageIndexes().Count; j++)
                        {
                            if ((int)bookmark.GetPageIndexes()[j] < document.GetPages().Count)
                            {
                                pageIndexes.Add(bookmark.GetPageIndexes()[j]);
                                rectangles.Add(bookmark.GetRectangles()[j]);
                            }
                        }
                        if (pageIndexes.Count != 0)
                        {
                            PageFragment[] fragments = new PageFragment[pageIndexes.Count];
                            for (int k = 0; k < pageIndexes.Count; k++)
                            {
                                fragments[k] = new PageFragment((int)pageIndexes[k], (RectangleF)rectangles[k]);
                            }
                            Options.GetExtraOptions().GetItems().Add(new BookmarkData(bookmark.GetText(), fragments, bookmark.GetTagName(), bookmark.GetLevel(), bookmark.GetParentId(), bookmark.GetId()));
                        }
                    }
                    else
                    {
                        // Without a cut, every recorded fragment is copied into BookmarkData
                        // unchanged.
                        PageFragment[] fragments = new PageFragment[bookmark.GetPageIndexes().Count];
                        for (int k = 0; k < bookmark.GetPageIndexes().Count; k++)
                        {
                            fragments[k] = new PageFragment((int)bookmark.GetPageIndexes()[k], (RectangleF)bookmark.GetRectangles()[k]);
                        }
                        BookmarkData bookmarkData = new BookmarkData(bookmark.GetText(), fragments, bookmark.GetTagName(), bookmark.GetLevel(), bookmark.GetParentId(), bookmark.GetId());
                        Options.GetExtraOptions().GetItems().Add(bookmarkData);
                    }
                }
            }

            // The result is assigned only when no exception has escaped. It holds the page count,
            // the content size in pixels and in points, the final page size, the scale factor and
            // the error data from drawing, as adjusted by trimming.
            conversionResult = new HtmlToPdfResult(document.GetPages().Count, new SizeF(webPageWidth, webPageHeight), new SizeF(wPoints, hPoints), document.GetPageSettings().GetSize(), fReduceFactor, errorCode, errorArea, domErrorElementsArea, webPageInformation, outputPdfHtml);
            return document;
        }

        /// <summary>
        /// Runs the full WebKit conversion and writes it to outStream. The document is closed in
        /// every case, while the stream stays open and remains the caller's. A save failure is
        /// logged and rethrown as HtmlToPdfException with the message only.
        /// </summary>
        private void SetPdfAStandardAndConvert(Stream outStream, string url, string htmlString, string baseUrl, string baseUrlResolvedDefault, bool isUrl)
        {
            // Conversion errors from ConvertUrlWebKit are not caught here; only failures during
            // Save are wrapped, and the document variable is only assigned when conversion
            // succeeded.
            DocumentEngine document = ConvertUrlWebKit(url, htmlString, baseUrl, baseUrlResolvedDefault, isUrl);
            try
            {
                logger.LogTrace("ConvertUrl - document.Save Begin.");

                document.Save(outStream);

                logger.LogTrace("ConvertUrl - document.Save End.");
            }
            catch (Exception ex)
            {
                logger.LogError(ex, "ConvertUrlWebKit - document.Save Exception.");

                throw new HtmlToPdfException(string.Format("Conversion finished with following error: {0}", ex.Message));
            }
            finally
            {
                // Close runs in finally, so the engine is closed whether saving succeeds or fails.
                document.Close();
            }
        }

        /// <summary>
        /// Restricted WebKit path. The renderer returns page streams that open as PDF documents,
        /// not bitmaps. When exactly one item comes back, its pages are drawn as templates into the
        /// target document; any other count draws nothing and leaves the document's initial pages
        /// as they are. Then it maps external links, internal links, anchors, named destinations
        /// and bookmarks from the report, with one set of arithmetic for a single tall page and
        /// another for separate pages, trims to the limit and records the result.
        /// </summary>
        private DocumentEngine ConvertUrlWebKitRestricted(string url, string htmlString, string baseUrl, string baseUrlResolvedDefault, bool isUrl)
        {
            // Besides the shared checks, passing true also rejects PDF/A-3b and PDF/A-3u for this
            // path.
            CheckPdfAStandardSupport(true);

            DocumentEngine document = new DocumentEngine(PdfEnumMapper.ToPdfStandardKind(Options.PdfStandard), PdfEnumMapper.ToColorSpaceKind(Options.ColorSpace));
            document.SetAutoGenerateFormFields(true);
            document.SetEnableBitmapFilter(bUseBitmapReducingFilter);
            document.SetMargins(new ElementLocator(Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom));
            if (Options.PdfPageSize == PdfPageSize.Custom)
            {
                document.GetPageSettings().SetSize(Options.PdfPageCustomSize);
            }
            else
            {
                document.GetPageSettings().SetSize(PageSizeConverter.GetDimensions(Options.PdfPageSize));
                document.GetPageSettings().SetOrientation(Options.PdfPageOrientation == PdfPageOrientation.Portrait ? ClipOptions.Portrait : ClipOptions.Landscape);
            }
            document.SetCompressionLevel(GetCompressionLevel(Options.PdfCompressionLevel));
            document.SetCompressionFlag(bOptimizeWebPageRendering ? CompressionFlag.Enabled : CompressionFlag.Disabled);
            document.SetJpegCompressionEnabled(Options.JpegCompressionEnabled);
            document.SetJpegCompressionLevel(Options.JpegCompressionLevel);

            document.GetViewerPreferences().SetHideToolbar(Options.ViewerPreferences.HideToolbar);
            document.GetViewerPreferences().SetHideMenuBar(Options.ViewerPreferences.HideMenuBar);
            document.GetViewerPreferences().SetHideWindowUI(Options.ViewerPreferences.HideWindowUI);
            document.GetViewerPreferences().SetFitWindow(Options.ViewerPreferences.FitWindow);
            document.GetViewerPreferences().SetCenterWindow(Options.ViewerPreferences.CenterWindow);
            document.GetViewerPreferences().SetDisplayDocTitle(Options.ViewerPreferences.DisplayDocTitle);
            document.GetViewerPreferences().SetFullScreenExitMode(EnumMapper.FromLibraryFullScreenExitMode(Options.ViewerPreferences.NonFullScreenPageMode));
            document.GetViewerPreferences().SetPageLayout(EnumMapper.FromLibraryPageLayout(Options.ViewerPreferences.PageLayout));
            document.GetViewerPreferences().SetPageMode(EnumMapper.FromLibraryPageMode(Options.ViewerPreferences.PageMode));

            if (Options.PdfDocumentInformation.Author != null && Options.PdfDocumentInformation.Author != string.Empty)
            {
                document.GetDocumentInfo().SetAuthor(Options.PdfDocumentInformation.Author);
            }
            if (Options.PdfDocumentInformation.Producer != null && Options.PdfDocumentInformation.Producer != string.Empty)
            {
                document.GetDocumentInfo().SetProducer(Options.PdfDocumentInformation.Producer);
            }
            if (Options.PdfDocumentInformation.Keywords != null && Options.PdfDocumentInformation.Keywords != string.Empty)
            {
                document.GetDocumentInfo().SetKeywords(Options.PdfDocumentInformation.Keywords);
            }
            if (Options.PdfDocumentInformation.Subject != null && Options.PdfDocumentInformation.Subject != string.Empty)
            {
                document.GetDocumentInfo().SetSubject(Options.PdfDocumentInformation.Subject);
            }
            if (Options.PdfDocumentInformation.Title != null && Options.PdfDocumentInformation.Title != string.Empty)
            {
                document.GetDocumentInfo().SetTitle(Options.PdfDocumentInformation.Title);
            }

            if (Options.PdfDocumentInformation.CreationDate.CompareTo(DateTime.MinValue) != 0)
            {
                document.GetDocumentInfo().SetCreationDate(Options.PdfDocumentInformation.CreationDate);
            }

            if (Options.SecurityOptions.GetUserSet())
            {
                document.GetSecurity().SetCanAssembleDocument(Options.SecurityOptions.CanAssembleDocument);
                document.GetSecurity().SetCanCopyContent(Options.SecurityOptions.CanCopyContent);
                document.GetSecurity().SetCanAccessibilityCopyContent(Options.SecurityOptions.CanAccessibilityCopyContent);
                document.GetSecurity().SetCanEditAnnotations(Options.SecurityOptions.CanEditAnnotations);
                document.GetSecurity().SetCanEditContent(Options.SecurityOptions.CanEditContent);
                document.GetSecurity().SetCanFillFormFields(Options.SecurityOptions.CanFillFormFields);
                document.GetSecurity().SetCanPrint(Options.SecurityOptions.CanPrint);
                document.GetSecurity().SetKeySize(EncryptionKeyBits.Key128Bit);
                document.GetSecurity().SetOwnerPassword(Options.SecurityOptions.OwnerPassword);
                document.GetSecurity().SetUserPassword(Options.SecurityOptions.UserPassword);
            }

            IRenderProperties info = document.GetRenderProperties();

            info.SetDrawViaBitmap(true);
            info.SetDrawViaBitmapPdf(true);
            info.SetTextBreakMode(TextBreakMode.Cropping);
            info.SetKeepTextsTogether(Options.KeepTextsTogether);
            info.SetKeepImagesTogether(Options.KeepImagesTogether);
            info.SetEmbedFonts(Options.EmbedFonts);
            info.SetExternalLinksEnabled(Options.ExternalLinksEnabled);
            info.SetInternalLinksEnabled(Options.InternalLinksEnabled);
            info.SetZoomLevel(zoomLevel);
            info.SetDrawBackground(Options.DrawBackground);
            info.SetJpegCompressionQuality(jpegCompressionQuality);
            info.SetWebPageJpegCompressionQuality(webPageJpegCompressionQuality);
            info.SetEncodeNonAsciiCharacters(bOptimizeEncodingNonAsciiCharacters);
            info.SetEmbedTrueTypeFonts(bMacType42FontGenerator);
            info.SetOptimizeOverallPageSize(true);
            info.SetDisplayHeaderFooterOnBlankPages(bOptimizeDisplayHeaderFooterOnBlankPages);
            info.SetPageBreakSettings(new PageBreakSettings());
            info.GetLayoutFlags().HeaderOnFirstPage = Header.DisplayOnFirstPage;
            info.GetLayoutFlags().HeaderOnEvenPages = Header.DisplayOnEvenPages;
            info.GetLayoutFlags().HeaderOnOddPages = Header.DisplayOnOddPages;
            info.GetLayoutFlags().FooterOnFirstPage = Footer.DisplayOnFirstPage;
            info.GetLayoutFlags().FooterOnEvenPages = Footer.DisplayOnEvenPages;
            info.GetLayoutFlags().FooterOnOddPages = Footer.DisplayOnOddPages;
            info.GetLayoutFlags().AvoidCutText = !Options.DisplayCutText;
            info.GetLayoutFlags().CropMarginsWithoutHeaderFooter = bCropRenderingMarginsWithoutHeaderFooter;
            info.GetLayoutFlags().EnhancedPageBreaks = Options.PageBreaksEnhancedAlgorithm;

            // The renderer starts from the same viewport size as the full path. Here the page size
            // and margin subtraction come before the other renderer settings, and the clip edges
            // are set to zero explicitly.
            HtmlToImage imgConverter = new HtmlToImage(Options.WebPageWidth, Options.WebPageHeight);
            imgConverter.LogFilePath = Options.LFN;
            imgConverter.SetLoggerFactory(loggerFactory);

            if (Options.PdfPageSize == PdfPageSize.Custom)
            {
                imgConverter.PageWidthPoints = (int)Options.PdfPageCustomSize.Width;
                imgConverter.PageHeightPoints = (int)Options.PdfPageCustomSize.Height;
            }
            else
            {
                SizeF docSize = PageSizeConverter.GetDimensions(Options.PdfPageSize);
                if (Options.PdfPageOrientation == PdfPageOrientation.Portrait)
                {
                    imgConverter.PageWidthPoints = (int)docSize.Width;
                    imgConverter.PageHeightPoints = (int)docSize.Height;
                }
                else
                {
                    imgConverter.PageWidthPoints = (int)docSize.Height;
                    imgConverter.PageHeightPoints = (int)docSize.Width;
                }
            }

            // Same content-area calculation as the full path: page size minus margins, then minus
            // the header and footer heights truncated to whole points when they are displayed.
            imgConverter.PageWidthPoints -= Options.MarginLeft + Options.MarginRight;
            imgConverter.PageHeightPoints -= Options.MarginTop + Options.MarginBottom;
            if (Options.DisplayHeader)
            {
                imgConverter.PageHeightPoints -= (int)Header.Height;
            }
            if (Options.DisplayFooter)
            {
                imgConverter.PageHeightPoints -= (int)Footer.Height;
            }
            // All four clip edges are zeroed so the rendered pages keep their full area; the full
            // path does not set these.
            imgConverter.ClipLeft = 0;
            imgConverter.ClipTop = 0;
            imgConverter.ClipRight = 0;
            imgConverter.ClipBottom = 0;

            imgConverter.WebPageFixedSize = Options.WebPageFixedSize;
            imgConverter.SetVisibleElement(Options.GetHtmlUrl(), Options.GetContentHtml());
            imgConverter.StartupMode = Options.GetStartupMode();
            imgConverter.StartupScript = Options.GetClientState();
            imgConverter.ProxyOptions.HostName = Options.ProxyOptions.HostName;
            imgConverter.ProxyOptions.Username = Options.ProxyOptions.Username;
            imgConverter.ProxyOptions.Password = Options.ProxyOptions.Password;
            imgConverter.ProxyOptions.PortNumber = Options.ProxyOptions.PortNumber;
            imgConverter.ProxyOptions.Type = Options.ProxyOptions.Type;

            imgConverter.GetRenderOptions().JavaScriptEnabled = Options.JavaScriptEnabled;
            imgConverter.GetRenderOptions().PluginsEnabled = Options.PluginsEnabled;
            imgConverter.GetRenderOptions().AdjustPageHeight = Options.AllowContentHeightResize;
            imgConverter.GetRenderOptions().RenderOnTimeout = Options.RenderPageOnTimeout;
            imgConverter.GetRenderOptions().ScaleImages = Options.ScaleImages;
            imgConverter.GetRenderOptions().DenyLocalFileAccess = GlobalProperties.ForceDenyLocalFileAccess || Options.DenyLocalFileAccess;
            imgConverter.GetRenderOptions().MediaPrint = Options.CssMediaType == HtmlToPdfCssMediaType.Print;
            imgConverter.GetRenderOptions().ZoomLevel = nReduceRendering;
            imgConverter.GetRenderOptions().PageSplitFactor = pageSplitFactor;
            imgConverter.GetRenderOptions().AuthenticationUsername = Options.Authentication.Username;
            imgConverter.GetRenderOptions().AuthenticationPassword = Options.Authentication.Password;
            imgConverter.GetRenderOptions().MinPageLoadTime = Options.MinPageLoadTime;
            imgConverter.GetRenderOptions().MaxPageLoadTime = Options.MaxPageLoadTime;
            imgConverter.GetRenderOptions().SecureProtocol = Options.SecureProtocol;
            imgConverter.GetRenderOptions().HttpCookies.Add(Options.HttpCookies);
            imgConverter.GetRenderOptions().HttpHeaders.Add(Options.HttpHeaders);
            imgConverter.GetRenderOptions().HttpPostParameters.Add(Options.HttpPostParameters);
            imgConverter.GetRenderOptions().BitmapOptimization = true;
            imgConverter.GetRenderOptions().BaseUrl = baseUrlResolvedDefault;
            imgConverter.GetRenderOptions().Bookmarks.CssSelectors = Options.PdfBookmarkOptions.CssSelectors;
            imgConverter.GetRenderOptions().Links.Selectors = Options.GetExtraOptions().GetSelectors();
            imgConverter.GetRenderOptions().Forms.Selectors = Options.GetHiddenWebElements().CssSelectors;

            int errorCode = -1;
            RectangleF errorArea = RectangleF.Empty;
            RectangleF[] domErrorElementsArea = null;
            float webPageWidth = 0f;
            float webPageHeight = 0f;
            float hPoints = 0f;
            float wPoints = 0f;
            float fReduceFactor = 1f;

            // Same semaphore protocol as the full path: a failed WaitOne is recorded so the
            // finally block does not release a slot that was never taken.
            bool semaphoreFailed = false;
            try
            {
                GetConversionSemaphore().WaitOne();
            }
            catch
            {
                semaphoreFailed = true;
            }

            // Declared outside the try so the finally block can dispose the pages, and so the
            // report can still be read after the try for link mapping.
            PageImage[] pages = null;
            ConversionReport report = null;
            string outputPdfHtml = null;

            try
            {
                logger.LogTrace(ResourceStrings.GetString(-1997756918));

                // These fetch calls return PageImage entries whose streams are opened as
                // DocumentEngine instances below, plus the report and output HTML; no link-file
                // list is produced on this path.
                if (isUrl)
                    pages = imgConverter.FetchUrlPagesWithLog(url, out report, out outputPdfHtml);
                else
                    pages = imgConverter.FetchHtmlPagesWithLog(htmlString, baseUrl, baseUrlResolvedDefault, out report, out outputPdfHtml);

                // Drawing happens only when exactly one item is returned. Its stream is copied
                // into a MemoryStream and opened as renderedDocument, whose pages become templates
                // on the target document.
                if (pages.Length == 1)
                {
                    MemoryStream pdfStream = new MemoryStream();
                    StreamCopier.Copy(pages[0].GetStream(), pdfStream);
                    DocumentEngine renderedDocument = new DocumentEngine(pdfStream);

                    // Header and footer are drawn with applyDisplaySettings true, so in this path
                    // the templates themselves carry the first, odd and even page choices.
                    if (Options.DisplayHeader)
                    {
                        DrawHeader(document, true);
                    }
                    if (Options.DisplayFooter)
                    {
                        DrawFooter(document, true);
                    }

                    // When page breaking is enabled, the page grows to hold every rendered page
                    // stacked one above the next, and it never shrinks. Example: 20-point margins,
                    // a 50-point header, content height 752 and three rendered pages give 40 + 50
                    // + 2256 = 2346 points.
                    if (Options.GetPageBreakEnabled())
                    {
                        // compute the new doc height
                        float newDocHeight = Options.MarginTop + Options.MarginBottom;
                        if (Options.DisplayHeader)
                        {
                            newDocHeight += Header.Height;
                        }
                        if (Options.DisplayFooter)
                        {
                            newDocHeight += Footer.Height;
                        }
                        // The content height added per rendered page is the truncated
                        // PageHeightPoints computed for the renderer, not each rendered page's own
                        // height.
                        newDocHeight += imgConverter.PageHeightPoints * renderedDocument.GetPages().Count;
                        // Only a taller result replaces the page size; when the configured page is
                        // already taller, the original size is kept.
                        if (newDocHeight > document.GetPageSettings().GetSize().Height)
                        {
                            document.GetPageSettings().SetSize(new SizeF(document.GetPageSettings().GetSize().Width, newDocHeight));
                        }
                    }

                    // In single-page mode each rendered page becomes a template drawn on the first
                    // document page, and the error data describes that one page.
                    if (Options.GetPageBreakEnabled())
                    {
                        ElementNode firstPage = document.GetPages()[0];
                        for (int i = 0; i < renderedDocument.GetPages().Count; i++)
                        {
                            IBoundsProvider template = renderedDocument.GetPages()[i].CreateTemplate();
                            // Template i is drawn at y = i × its own height, so three 752-point
                            // templates land at 0, 752 and 1504 on the first page.
                            firstPage.GetMetrics().DrawTemplate(new PointF(0f, i * template.GetSize().Height), template);
                        }
                        // The single page's bounds serve as both the one-element rectangle array
                        // and errorArea, with an error index of 0.
                        domErrorElementsArea = new RectangleF[1];
                        domErrorElementsArea[0] = document.GetPages()[0].GetMetrics().GetBounds();
                        errorCode = 0;
                        errorArea = document.GetPages()[0].GetMetrics().GetBounds();
                    }
                    else
                    {
                        // In paged mode at most PdfPageSizeLimit rendered pages are copied. The
                        // first goes onto the document's existing first page when there is one,
                        // and each later one onto a newly added page. Seven rendered pages give
                        // five document pages.
                        int pageCount = renderedDocument.GetPages().Count;
                        if (pageCount > PdfPageSizeLimit)
                        {
                            pageCount = PdfPageSizeLimit;
                        }
                        domErrorElementsArea = new RectangleF[pageCount];
                        for (int i = 0; i < pageCount; i++)
                        {
                            IBoundsProvider template = renderedDocument.GetPages()[i].CreateTemplate();
                            ElementNode targetPage;
                            // The first rendered page reuses an existing document page rather than
                            // adding one, so the page count equals the number of copied pages.
                            if (i == 0 && document.GetPages().Count > 0)
                            {
                                targetPage = document.GetPages()[0];
                            }
                            else
                            {
                                targetPage = document.AddPage();
                            }
                            targetPage.GetMetrics().DrawTemplate(new PointF(0f, 0f), template);
                            domErrorElementsArea[i] = new RectangleF(new PointF(0f, 0f), template.GetSize());
                        }
                        // The error index becomes the last page index and the error area that
                        // page's template rectangle; with five copied pages into a document that
                        // started with one page, the index is 4.
                        errorCode = document.GetPages().Count - 1;
                        errorArea = domErrorElementsArea[errorCode];
                    }
                }

                // Logged after drawing and before the report is read; reached only when fetching
                // and drawing did not throw.
                logger.LogTrace(ResourceStrings.GetString(-1997756679));

                // Page title, keywords and description are captured only when a report came back,
                // as in the other paths.
                if (report != null)
                {
                    webPageInformation = new WebPageInformation();
                    webPageInformation.Title = report.GetTitle();
                    webPageInformation.Keywords = report.GetKeywords();
                    webPageInformation.Description = report.GetDescription();
                }

                // The report is stored on info so the link passes below can read it back through
                // info.GetConversionReport().
                info.SetConversionReport(report);
            }
            finally
            {
                // Runs even when fetching throws; each page entry is disposed once and its slot
                // nulled. The rendered MemoryStream and renderedDocument are not part of this
                // cleanup.
                if (pages != null)
                {
                    for (int i = 0; i < pages.Length; i++)
                    {
                        if (pages[i] != null)
                        {
                            pages[i].Dispose();
                            pages[i] = null;
                        }
                    }
                }
                // Released only when the wait succeeded; exceptions from Release are swallowed
                // like in the full path.
                if (!semaphoreFailed)
                {
                    try
                    {
                        GetConversionSemaphore().Release();
                    }
                    catch
                    {
                    }
                }
            }

            // Link, anchor and bookmark mapping runs only when a report came back. scaleX is view
            // width over content width, and scaleY reuses it so proportions are kept: view 1024
            // and content 2048 give 0.5.
            if (report != null)
            {
                // Both widths are cast to float before dividing, so a content width of zero gives
                // an infinite or NaN scale instead of throwing.
                float scaleX = (float)report.GetViewWidth() / (float)report.GetContentWidth();
                float scaleY = scaleX;
                // The reported scale factor is the view width passed through the page metrics'
                // Convert with the resolution as source and pixels as target, divided by the
                // content width.
                fReduceFactor = document.GetPageSettings().GetMetrics().Convert((float)report.GetViewWidth(), document.GetPageSettings().GetMetrics().GetResolution(), MeasureUnit.Pixel) / report.GetContentWidth();

                // Links of both kinds are skipped for the Pdf_X_1a and Pdf_SiqQ_a conformance
                // levels; both flags test the same two levels.
                bool skipExternalLinks = document.GetConformance() == PdfConformance.Pdf_X_1a || document.GetConformance() == PdfConformance.Pdf_SiqQ_a;
                bool skipInternalLinks = document.GetConformance() == PdfConformance.Pdf_X_1a || document.GetConformance() == PdfConformance.Pdf_SiqQ_a;

                // In single-page mode every item goes onto page 0, and its top is shifted by the
                // view page height times (page number − 1). A link at y 100 on report page 3, with
                // view page height 1000 and scale 0.5, sits at 50 + 2000 = 2050.
                if (Options.GetPageBreakEnabled())
                {
                    int pageIndex = 0;
                    ElementNode page = document.GetPages()[pageIndex];
                    // The clipping area is the whole first page in its own units, starting at the
                    // origin.
                    RectangleF pageRect = new RectangleF(0f, 0f, page.GetWidth(), page.GetHeight());

                    if (!skipExternalLinks && report.GetExternalLinks() != null && info.IsExternalLinksEnabled())
                    {
                        foreach (LinkItem link in info.GetConversionReport().GetExternalLinks())
                        {
                            // Report page numbers are 1-based; a link with page number zero or
                            // less has no placement and is skipped.
                            if (link.GetPageNumber() > 0)
                            {
                                RectangleF bounds = link.GetBounds();
                                // Only the in-page position is scaled; the page offset uses the
                                // raw view page height.
                                double top = bounds.Y * scaleY + report.GetViewPageHeight() * (link.GetPageNumber() - 1);
                                double height = bounds.Height * scaleY;
                                double left = bounds.X * scaleX;
                                double width = bounds.Width * scaleX;
                                double areaTop = pageRect.Y;
                                double areaHeight = pageRect.Height;
                                double areaLeft = pageRect.X;
                                double areaWidth = pageRect.Width;

                                // Vertical overlap test: the link's top or its bottom lies inside
                                // the area, or the link spans the area entirely. The horizontal
                                // test below checks the same three cases.
                                if (top >= areaTop && top <= areaTop + areaHeight || top + height >= areaTop && top + height <= areaTop + areaHeight || top < areaTop && top + height > areaTop + areaHeight)
                                {
                                    // Only links that overlap the page both vertically and
                                    // horizontally get an annotation; the rest are silently
                                    // dropped.
                                    if (left >= areaLeft && left <= areaLeft + areaWidth || left + width >= areaLeft && left + width <= areaLeft + areaWidth || left < areaLeft && left + width > areaLeft + areaWidth)
                                    {
                                        string linkUrl = link.GetUrl();

                                        // Clipping keeps only the visible part. A link from 700 to
                                        // 900 on an 800-high area is cut to 700–800. One from −50
                                        // to 100 becomes 0–100, and one that spans the whole area
                                        // takes the area's full height.
                                        double clippedTop = top;
                                        double clippedHeight = height;
                                        if (top >= areaTop && top <= areaTop + areaHeight)
                                        {
                                            double overflow = top + height - (pageRect.Y + pageRect.Height);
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

                                        // Horizontal clipping follows the same three cases: trim
                                        // the right overflow, start at the left edge, or take the
                                        // full width.
                                        double clippedLeft = left;
                                        double clippedWidth = width;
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

                                        RectangleF linkRect = new RectangleF((float)clippedLeft, (float)clippedTop, (float)clippedWidth, (float)clippedHeight);
                                        // Each clipped external link becomes a URI annotation on
                                        // page 0, the only page in this mode.
                                        document.AddExternalLink(page, linkRect, linkUrl);
                                    }
                                }
                            }
                        }
                    }

                    // Internal links take three passes. First each link is clipped and its
                    // rectangle recorded with a page index. Next each anchor target is located and
                    // its Order set. Last, a destination is created for every link whose target
                    // was located, and the annotations are added.
                    if (!skipInternalLinks && report.GetInternalLinks() != null && info.IsInternalLinksEnabled())
                    {
                        for (int i = 0; i < info.GetConversionReport().GetInternalLinks().Count; i++)
                        {
                            LinkRegion link = (LinkRegion)info.GetConversionReport().GetInternalLinks().GetByIndex(i);
                            // The code treats the target's Depth() as its 1-based page number, the
                            // same way the anchor pass below uses it for the page offset.
                            if (link.GetPageNumber() > 0 && link.GetTarget().Depth() > 0)
                            {
                                RectangleF bounds = link.GetBounds();
                                // Links whose bounds the exclusion zone on info reports as
                                // contained are not mapped at all.
                                if (!info.GetExclusionZone().Contains((double)bounds.X, (double)bounds.Y, (double)bounds.Width, (double)bounds.Height))
                                {
                                    double top = bounds.Y * scaleY + report.GetViewPageHeight() * (link.GetPageNumber() - 1);
                                    double height = bounds.Height * scaleY;
                                    double left = bounds.X * scaleX;
                                    double width = bounds.Width * scaleX;
                                    double areaTop = pageRect.Y;
                                    double areaHeight = pageRect.Height;
                                    double areaLeft = pageRect.X;
                                    double areaWidth = pageRect.Width;

                                    if (top >= areaTop && top <= areaTop + areaHeight || top + height >= areaTop && top + height <= areaTop + areaHeight || top < areaTop && top + height > areaTop + areaHeight)
                                    {
                                        if (left >= areaLeft && left <= areaLeft + areaWidth || left + width >= areaLeft && left + width <= areaLeft + areaWidth || left < areaLeft && left + width > areaLeft + areaWidth)
                                        {
                                            double clippedTop = top;
                                            double clippedHeight = height;
                                            if (top >= areaTop && top <= areaTop + areaHeight)
                                            {
                                                double overflow = top + height - (pageRect.Y + pageRect.Height);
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

                                            RectangleF linkRect = new RectangleF((float)clippedLeft, (float)clippedTop, (float)clippedWidth, (float)clippedHeight);
                                            link.GetRectangles().Add(linkRect);
                                            link.GetPageIndexes().Add(pageIndex);
                                        }
                                    }
                                }
                            }
                        }

                        // Each anchor with a page is placed using the same page offset as the
                        // links, and it is marked as located only when it falls on the page.
                        for (int i = 0; i < info.GetConversionReport().GetAnchors().Count; i++)
                        {
                            ElementInfo anchor = (ElementInfo)info.GetConversionReport().GetAnchors().GetByIndex(i);
                            if (anchor.Depth() > 0)
                            {
                                RectangleF bounds = anchor.Bounds();
                                // The anchor top is rounded to three decimals before testing. The
                                // test is half-open, so an anchor exactly at the bottom or right
                                // edge is not located.
                                double top = bounds.Y * scaleY + report.GetViewPageHeight() * (anchor.Depth() - 1);
                                top = Math.Round(top, 3);
                                double left = bounds.X * scaleX;
                                double areaTop = pageRect.Y;
                                double areaHeight = pageRect.Height;
                                double areaLeft = pageRect.X;
                                double areaWidth = pageRect.Width;
                                if (top >= areaTop && top < areaTop + areaHeight && left >= areaLeft && left < areaLeft + areaWidth)
                                {
                                    // Location and Order are stored on the anchor object itself.
                                    // The next pass reads them through each link's GetTarget() and
                                    // uses only targets whose Order() is non-negative.
                                    anchor.Location(new PointF((float)left, (float)top));
                                    anchor.Order(pageIndex);
                                }
                            }
                        }

                        // This pass walks report.GetInternalLinks() directly, which is the same
                        // list the first pass read through info, so the rectangles recorded there
                        // are available here.
                        for (int i = 0; i < report.GetInternalLinks().Count; i++)
                        {
                            LinkRegion link = (LinkRegion)report.GetInternalLinks().GetByIndex(i);
                            if (link.GetPageNumber() > 0 && link.GetTarget().Depth() > 0)
                            {
                                try
                                {
                                    // Every destination is on page 0 here. Failures while building
                                    // a destination or adding one annotation are swallowed, so one
                                    // bad link does not stop the rest.
                                    if (link.GetPageIndexes().Count > 0 && link.GetTarget().Order() >= 0)
                                    {
                                        PointF location = link.GetTarget().Location();
                                        IPointState destination = document.CreateDestination(page, location);
                                        for (int j = 0; j < link.GetPageIndexes().Count; j++)
                                        {
                                            RectangleF linkRect = (RectangleF)link.GetRectangles()[j];
                                            try
                                            {
                                                document.AddInternalLink(page, destination, linkRect);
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

                    // Named destinations are created for every placed named anchor, using the same
                    // page offset. They get no bounds check against the page and are not gated by
                    // the conformance skip flags.
                    if (report.GetNamedAnchors() != null)
                    {
                        for (int i = 0; i < report.GetNamedAnchors().Count; i++)
                        {
                            AnchorItem namedAnchor = (AnchorItem)report.GetNamedAnchors().GetByIndex(i);
                            if (namedAnchor.GetPageNumber() > 0)
                            {
                                RectangleF bounds = namedAnchor.GetBounds();
                                // Computed in float, unlike the double arithmetic used for links,
                                // and passed straight to CreateDestination on page 0.
                                float top = bounds.Y * scaleY + report.GetViewPageHeight() * (namedAnchor.GetPageNumber() - 1);
                                float left = bounds.X * scaleX;
                                IPointState destination = document.CreateDestination(page, new PointF(left, top));
                                document.AddNamedDestination(namedAnchor.GetName(), destination);
                            }
                        }
                    }

                    // Bookmark rectangles are clipped to the page in the same way as links. A
                    // rectangle is recorded for page 0 only when both its width and height stay
                    // positive.
                    if (report.GetBookmarks() != null)
                    {
                        for (int i = 0; i < report.GetBookmarks().Count; i++)
                        {
                            PageLinkGroup bookmark = (PageLinkGroup)report.GetBookmarks().GetByIndex(i);
                            if (bookmark.GetPageNumber() > 0)
                            {
                                RectangleF bounds = bookmark.GetBounds();
                                double top = bounds.Y * scaleY + report.GetViewPageHeight() * (bookmark.GetPageNumber() - 1);
                                double height = bounds.Height * scaleY;
                                double left = bounds.X * scaleX;
                                double width = bounds.Width * scaleX;
                                double areaTop = pageRect.Y;
                                double areaHeight = pageRect.Height;
                                double areaLeft = pageRect.X;
                                double areaWidth = pageRect.Width;

                                if ((top >= areaTop && top <= areaTop + areaHeight || top + height >= areaTop && top + height <= areaTop + areaHeight || top < areaTop && top + height > areaTop + areaHeight) && (left >= areaLeft && left <= areaLeft + areaWidth || left + width >= areaLeft && left + width <= areaLeft + areaWidth || left < areaLeft && left + width > areaLeft + areaWidth))
                                {
                                    double clippedTop = top;
                                    double clippedHeight = height;
                                    if (top >= areaTop && top <= areaTop + areaHeight)
                                    {
                                        double overflow = top + height - (pageRect.Y + pageRect.Height);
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

                                    RectangleF bookmarkRect = new RectangleF((float)clippedLeft, (float)clippedTop, (float)clippedWidth, (float)clippedHeight);
                                    // A clipped rectangle with zero or negative size is not
                                    // recorded, so a bookmark that touches the page only at an
                                    // edge gets no fragment there.
                                    if (bookmarkRect.Height > 0f && bookmarkRect.Width > 0f)
                                    {
                                        bookmark.GetPageIndexes().Add(pageIndex);
                                        bookmark.GetRectangles().Add(bookmarkRect);
                                    }
                                }
                            }
                        }

                        // The second loop turns every bookmark with at least one recorded fragment
                        // into BookmarkData on the options' item list.
                        for (int i = 0; i < report.GetBookmarks().Count; i++)
                        {
                            PageLinkGroup bookmark = (PageLinkGroup)report.GetBookmarks().GetByIndex(i);
                            if (bookmark.GetPageIndexes().Count != 0)
                            {
                                PageFragment[] fragments = new PageFragment[bookmark.GetPageIndexes().Count];
                                for (int k = 0; k < bookmark.GetPageIndexes().Count; k++)
                                {
                                    fragments[k] = new PageFragment((int)bookmark.GetPageIndexes()[k], (RectangleF)bookmark.GetRectangles()[k]);
                                }
                                BookmarkData bookmarkData = new BookmarkData(bookmark.GetText(), fragments, bookmark.GetTagName(), bookmark.GetLevel(), bookmark.GetParentId(), bookmark.GetId());
                                Options.GetExtraOptions().GetItems().Add(bookmarkData);
                            }
                        }
                    }
                }
                else
                {
                    // In paged mode, coordinates are not shifted by page. Each item is clipped
                    // against a single view page and attached to page (page number − 1). Items
                    // whose page is beyond the document's page count are skipped.
                    if (!skipExternalLinks && report.GetExternalLinks() != null && info.IsExternalLinksEnabled())
                    {
                        // The clipping area is one view page sized from the report's view width
                        // and view page height, used for every page.
                        RectangleF pageRect = new RectangleF(0f, 0f, (float)report.GetViewWidth(), (float)report.GetViewPageHeight());
                        foreach (LinkItem link in info.GetConversionReport().GetExternalLinks())
                        {
                            // The upper bound keeps the page lookup below in range: with five
                            // document pages, a link on report page 6 is skipped.
                            if (link.GetPageNumber() > 0 && link.GetPageNumber() <= document.GetPages().Count)
                            {
                                RectangleF bounds = link.GetBounds();
                                double top = bounds.Y * scaleY;
                                double height = bounds.Height * scaleY;
                                double left = bounds.X * scaleX;
                                double width = bounds.Width * scaleX;
                                double areaTop = pageRect.Y;
                                double areaHeight = pageRect.Height;
                                double areaLeft = pageRect.X;
                                double areaWidth = pageRect.Width;

                                if (top >= areaTop && top <= areaTop + areaHeight || top + height >= areaTop && top + height <= areaTop + areaHeight || top < areaTop && top + height > areaTop + areaHeight)
                                {
                                    if (left >= areaLeft && left <= areaLeft + areaWidth || left + width >= areaLeft && left + width <= areaLeft + areaWidth || left < areaLeft && left + width > areaLeft + areaWidth)
                                    {
                                        string linkUrl = link.GetUrl();

                                        double clippedTop = top;
                                        double clippedHeight = height;
                                        if (top >= areaTop && top <= areaTop + areaHeight)
                                        {
                                            double overflow = top + height - (pageRect.Y + pageRect.Height);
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

                                        RectangleF linkRect = new RectangleF((float)clippedLeft, (float)clippedTop, (float)clippedWidth, (float)clippedHeight);
                                        // Report page numbers are 1-based, so page 3 maps to
                                        // document page index 2.
                                        int linkPageIndex = link.GetPageNumber() - 1;
                                        ElementNode linkPage = document.GetPages()[linkPageIndex];
                                        document.AddExternalLink(linkPage, linkRect, linkUrl);
                                    }
                                }
                            }
                        }
                    }

                    // Same three passes as in single-page mode, but every link, anchor and
                    // destination keeps its own page instead of being moved onto page 0.
                    if (!skipInternalLinks && report.GetInternalLinks() != null && info.IsInternalLinksEnabled())
                    {
                        RectangleF pageRect = new RectangleF(0f, 0f, (float)report.GetViewWidth(), (float)report.GetViewPageHeight());
                        for (int i = 0; i < info.GetConversionReport().GetInternalLinks().Count; i++)
                        {
                            LinkRegion link = (LinkRegion)info.GetConversionReport().GetInternalLinks().GetByIndex(i);
                            // Both the link's page and its target's page must exist in the
                            // document; a link into a trimmed or uncopied page is dropped.
                            if (link.GetPageNumber() > 0 && link.GetTarget().Depth() > 0 && link.GetPageNumber() <= document.GetPages().Count && link.GetTarget().Depth() <= document.GetPages().Count)
                            {
                                RectangleF bounds = link.GetBounds();
                                if (!info.GetExclusionZone().Contains((double)bounds.X, (double)bounds.Y, (double)bounds.Width, (double)bounds.Height))
                                {
                                    double top = bounds.Y * scaleY;
                                    double height = bounds.Height * scaleY;
                                    double left = bounds.X * scaleX;
                                    double width = bounds.Width * scaleX;
                                    double areaTop = pageRect.Y;
                                    double areaHeight = pageRect.Height;
                                    double areaLeft = pageRect.X;
                                    double areaWidth = pageRect.Width;

                                    if (top >= areaTop && top <= areaTop + areaHeight || top + height >= areaTop && top + height <= areaTop + areaHeight || top < areaTop && top + height > areaTop + areaHeight)
                                    {
                                        if (left >= areaLeft && left <= areaLeft + areaWidth || left + width >= areaLeft && left + width <= areaLeft + areaWidth || left < areaLeft && left + width > areaLeft + areaWidth)
                                        {
                                            double clippedTop = top;
                                            double clippedHeight = height;
                                            if (top >= areaTop && top <= areaTop + areaHeight)
                                            {
                                                double overflow = top + height - (pageRect.Y + pageRect.Height);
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

                                            RectangleF linkRect = new RectangleF((float)clippedLeft, (float)clippedTop, (float)clippedWidth, (float)clippedHeight);
                                            int linkPageIndex = link.GetPageNumber() - 1;
                                            // The recorded page index is the source page of the
                                            // link, which the third pass uses to pick the page
                                            // that receives the annotation.
                                            link.GetRectangles().Add(linkRect);
                                            link.GetPageIndexes().Add(linkPageIndex);
                                        }
                                    }
                                }
                            }
                        }

                        // Anchors are located with unshifted coordinates and the same half-open
                        // page test; only anchors on existing pages are considered.
                        for (int i = 0; i < info.GetConversionReport().GetAnchors().Count; i++)
                        {
                            ElementInfo anchor = (ElementInfo)info.GetConversionReport().GetAnchors().GetByIndex(i);
                            // The upper bound on Depth() keeps the later page lookup by Order in
                            // range.
                            if (anchor.Depth() > 0 && anchor.Depth() <= document.GetPages().Count)
                            {
                                RectangleF bounds = anchor.Bounds();
                                double top = bounds.Y * scaleY;
                                top = Math.Round(top, 3);
                                double left = bounds.X * scaleX;
                                double areaTop = pageRect.Y;
                                double areaHeight = pageRect.Height;
                                double areaLeft = pageRect.X;
                                double areaWidth = pageRect.Width;
                                // The anchor's page index is stored through Order so the link pass
                                // can fetch the destination page by it.
                                int anchorPageIndex = anchor.Depth() - 1;
                                if (top >= areaTop && top < areaTop + areaHeight && left >= areaLeft && left < areaLeft + areaWidth)
                                {
                                    anchor.Location(new PointF((float)left, (float)top));
                                    anchor.Order(anchorPageIndex);
                                }
                            }
                        }

                        // Each located target gets one destination, which is shared by all of that
                        // link's rectangles.
                        for (int i = 0; i < report.GetInternalLinks().Count; i++)
                        {
                            LinkRegion link = (LinkRegion)report.GetInternalLinks().GetByIndex(i);
                            if (link.GetPageNumber() > 0 && link.GetTarget().Depth() > 0 && link.GetPageNumber() <= document.GetPages().Count && link.GetTarget().Depth() <= document.GetPages().Count)
                            {
                                try
                                {
                                    if (link.GetPageIndexes().Count > 0 && link.GetTarget().Order() >= 0)
                                    {
                                        PointF location = link.GetTarget().Location();
                                        // The destination goes on the target's page, taken from
                                        // Order, and each annotation goes on the page recorded for
                                        // its rectangle.
                                        ElementNode targetPage = document.GetPages()[link.GetTarget().Order()];
                                        IPointState destination = document.CreateDestination(targetPage, location);
                                        for (int j = 0; j < link.GetPageIndexes().Count; j++)
                                        {
                                            RectangleF linkRect = (RectangleF)link.GetRectangles()[j];
                                            // Source pages are looked up from the recorded
                                            // indexes, which the first pass limited to the
                                            // document's page count.
                                            ElementNode sourcePage = document.GetPages()[(int)link.GetPageIndexes()[j]];
                                            try
                                            {
                                                document.AddInternalLink(sourcePage, destination, linkRect);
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

                    // Named destinations go on their own page using unshifted coordinates; anchors
                    // on pages beyond the document are skipped.
                    if (report.GetNamedAnchors() != null)
                    {
                        for (int i = 0; i < report.GetNamedAnchors().Count; i++)
                        {
                            AnchorItem namedAnchor = (AnchorItem)report.GetNamedAnchors().GetByIndex(i);
                            // The page range check is the only filter applied; unlike links, named
                            // anchors are not tested against the page area.
                            if (namedAnchor.GetPageNumber() > 0 && namedAnchor.GetPageNumber() <= document.GetPages().Count)
                            {
                                RectangleF bounds = namedAnchor.GetBounds();
                                float top = bounds.Y * scaleY;
                                float left = bounds.X * scaleX;
                                int anchorPageIndex = namedAnchor.GetPageNumber() - 1;
                                ElementNode anchorPage = document.GetPages()[anchorPageIndex];
                                IPointState destination = document.CreateDestination(anchorPage, new PointF(left, top));
                                document.AddNamedDestination(namedAnchor.GetName(), destination);
                            }
                        }
                    }

                    // Bookmarks are clipped against one view page and stored with their own page
                    // index; only positive-size rectangles are kept.
                    if (report.GetBookmarks() != null)
                    {
                        RectangleF pageRect = new RectangleF(0f, 0f, (float)report.GetViewWidth(), (float)report.GetViewPageHeight());
                        for (int i = 0; i < report.GetBookmarks().Count; i++)
                        {
                            PageLinkGroup bookmark = (PageLinkGroup)report.GetBookmarks().GetByIndex(i);
                            // Bookmarks on pages beyond the document are skipped, so trimming
                            // through the loop cap cannot leave a fragment on a missing page.
                            if (bookmark.GetPageNumber() > 0 && bookmark.GetPageNumber() <= document.GetPages().Count)
                            {
                                RectangleF bounds = bookmark.GetBounds();
                                double top = bounds.Y * scaleY;
                                double height = bounds.Height * scaleY;
                                double left = bounds.X * scaleX;
                                double width = bounds.Width * scaleX;
                                double areaTop = pageRect.Y;
                                double areaHeight = pageRect.Height;
                                double areaLeft = pageRect.X;
                                double areaWidth = pageRect.Width;
                                int bookmarkPageIndex = bookmark.GetPageNumber() - 1;

                                if ((top >= areaTop && top <= areaTop + areaHeight || top + height >= areaTop && top + height <= areaTop + areaHeight || top < areaTop && top + height > areaTop + areaHeight) && (left >= areaLeft && left <= areaLeft + areaWidth || left + width >= areaLeft && left + width <= areaLeft + areaWidth || left < areaLeft && left + width > areaLeft + areaWidth))
                                {
                                    double clippedTop = top;
                                    double clippedHeight = height;
                                    if (top >= areaTop && top <= areaTop + areaHeight)
                                    {
                                        double overflow = top + height - (pageRect.Y + pageRect.Height);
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

                                    RectangleF bookmarkRect = new RectangleF((float)clippedLeft, (float)clippedTop, (float)clippedWidth, (float)clippedHeight);
                                    // Zero-width or zero-height clipped rectangles are discarded,
                                    // and such a bookmark only gets BookmarkData if some other
                                    // fragment survives.
                                    if (bookmarkRect.Height > 0f && bookmarkRect.Width > 0f)
                                    {
                                        bookmark.GetPageIndexes().Add(bookmarkPageIndex);
                                        bookmark.GetRectangles().Add(bookmarkRect);
                                    }
                                }
                            }
                        }

                        // Bookmarks with at least one recorded fragment become BookmarkData in
                        // this step, which runs before trimming.
                        for (int i = 0; i < report.GetBookmarks().Count; i++)
                        {
                            PageLinkGroup bookmark = (PageLinkGroup)report.GetBookmarks().GetByIndex(i);
                            if (bookmark.GetPageIndexes().Count != 0)
                            {
                                PageFragment[] fragments = new PageFragment[bookmark.GetPageIndexes().Count];
                                for (int k = 0; k < bookmark.GetPageIndexes().Count; k++)
                                {
                                    fragments[k] = new PageFragment((int)bookmark.GetPageIndexes()[k], (RectangleF)bookmark.GetRectangles()[k]);
                                }
                                BookmarkData bookmarkData = new BookmarkData(bookmark.GetText(), fragments, bookmark.GetTagName(), bookmark.GetLevel(), bookmark.GetParentId(), bookmark.GetId());
                                Options.GetExtraOptions().GetItems().Add(bookmarkData);
                            }
                        }
                    }
                }
            }

            // The content size comes from the report rather than from images, and it is then
            // converted to points at the page resolution for the result.
            webPageWidth = report != null ? (float)report.GetContentWidth() : 0f;
            webPageHeight = report != null ? (float)report.GetContentHeight() : 0f;
            hPoints = document.GetPageSettings().GetMetrics().Convert(webPageHeight, MeasureUnit.Pixel, document.GetPageSettings().GetMetrics().GetResolution());
            wPoints = document.GetPageSettings().GetMetrics().Convert(webPageWidth, MeasureUnit.Pixel, document.GetPageSettings().GetMetrics().GetResolution());

            // The boolean result is ignored because the bookmark data for this path has already
            // been added above; trimming still adjusts the error index, area and rectangles.
            ApplyPageCutIfNeeded(document, ref errorCode, ref errorArea, ref domErrorElementsArea);

            // The result combines the trimmed page count, the report-based sizes, the final page
            // size, the scale factor and the error data from drawing.
            conversionResult = new HtmlToPdfResult(document.GetPages().Count, new SizeF(webPageWidth, webPageHeight), new SizeF(wPoints, hPoints), document.GetPageSettings().GetSize(), fReduceFactor, errorCode, errorArea, domErrorElementsArea, webPageInformation, outputPdfHtml);
            return document;
        }

        /// <summary>
        /// Blink path. It applies the same document settings and describes the page geometry once.
        /// It renders through EngineBinder with a BlinkRenderer into PDF bytes, then lets
        /// BlinkConverter.PostProcess merge that output into state.document with header and footer
        /// space, links, forms and bookmarks. No PDF/A check runs here, and this method does not
        /// wait on the semaphore; the renderer options receive it instead.
        /// </summary>
        private DocumentEngine ConvertUrlBlink(string url, string htmlString, string baseUrl, string baseUrlResolvedDefault, bool isUrl)
        {
            // The state object carries the converter and the target document; its Log and
            // CreateElement methods are passed as callbacks to the renderer and to
            // post-processing.
            BlinkConversionState state = new BlinkConversionState();
            state.owner = this;

            logger.LogTrace(ResourceStrings.GetString(-1997756713));

            // The target document gets the same construction, page size, compression, viewer,
            // metadata and security settings as the WebKit paths, without the catalog language
            // step.
            state.document = new DocumentEngine(PdfEnumMapper.ToPdfStandardKind(Options.PdfStandard), PdfEnumMapper.ToColorSpaceKind(Options.ColorSpace));
            state.document.SetAutoGenerateFormFields(true);
            state.document.SetEnableBitmapFilter(bUseBitmapReducingFilter);
            state.document.SetMargins(new ElementLocator(Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom));
            if (Options.PdfPageSize == PdfPageSize.Custom)
            {
                state.document.GetPageSettings().SetSize(Options.PdfPageCustomSize);
            }
            else
            {
                state.document.GetPageSettings().SetSize(PageSizeConverter.GetDimensions(Options.PdfPageSize));
                state.document.GetPageSettings().SetOrientation(Options.PdfPageOrientation == PdfPageOrientation.Portrait ? ClipOptions.Portrait : ClipOptions.Landscape);
            }
            state.document.SetCompressionLevel(GetCompressionLevel(Options.PdfCompressionLevel));
            state.document.SetCompressionFlag(bOptimizeWebPageRendering ? CompressionFlag.Enabled : CompressionFlag.Disabled);
            state.document.SetJpegCompressionEnabled(Options.JpegCompressionEnabled);
            state.document.SetJpegCompressionLevel(Options.JpegCompressionLevel);

            state.document.GetViewerPreferences().SetHideToolbar(Options.ViewerPreferences.HideToolbar);
            state.document.GetViewerPreferences().SetHideMenuBar(Options.ViewerPreferences.HideMenuBar);
            state.document.GetViewerPreferences().SetHideWindowUI(Options.ViewerPreferences.HideWindowUI);
            state.document.GetViewerPreferences().SetFitWindow(Options.ViewerPreferences.FitWindow);
            state.document.GetViewerPreferences().SetCenterWindow(Options.ViewerPreferences.CenterWindow);
            state.document.GetViewerPreferences().SetDisplayDocTitle(Options.ViewerPreferences.DisplayDocTitle);
            state.document.GetViewerPreferences().SetFullScreenExitMode(EnumMapper.FromLibraryFullScreenExitMode(Options.ViewerPreferences.NonFullScreenPageMode));
            state.document.GetViewerPreferences().SetPageLayout(EnumMapper.FromLibraryPageLayout(Options.ViewerPreferences.PageLayout));
            state.document.GetViewerPreferences().SetPageMode(EnumMapper.FromLibraryPageMode(Options.ViewerPreferences.PageMode));

            if (Options.PdfDocumentInformation.Author != null && Options.PdfDocumentInformation.Author != string.Empty)
            {
                state.document.GetDocumentInfo().SetAuthor(Options.PdfDocumentInformation.Author);
            }
            if (Options.PdfDocumentInformation.Producer != null && Options.PdfDocumentInformation.Producer != string.Empty)
            {
                state.document.GetDocumentInfo().SetProducer(Options.PdfDocumentInformation.Producer);
            }
            if (Options.PdfDocumentInformation.Keywords != null && Options.PdfDocumentInformation.Keywords != string.Empty)
            {
                state.document.GetDocumentInfo().SetKeywords(Options.PdfDocumentInformation.Keywords);
            }
            if (Options.PdfDocumentInformation.Subject != null && Options.PdfDocumentInformation.Subject != string.Empty)
            {
                state.document.GetDocumentInfo().SetSubject(Options.PdfDocumentInformation.Subject);
            }
            if (Options.PdfDocumentInformation.Title != null && Options.PdfDocumentInformation.Title != string.Empty)
            {
                state.document.GetDocumentInfo().SetTitle(Options.PdfDocumentInformation.Title);
            }

            if (Options.PdfDocumentInformation.CreationDate.CompareTo(DateTime.MinValue) != 0)
            {
                state.document.GetDocumentInfo().SetCreationDate(Options.PdfDocumentInformation.CreationDate);
            }

            if (Options.SecurityOptions.GetUserSet())
            {
                state.document.GetSecurity().SetCanAssembleDocument(Options.SecurityOptions.CanAssembleDocument);
                state.document.GetSecurity().SetCanCopyContent(Options.SecurityOptions.CanCopyContent);
                state.document.GetSecurity().SetCanAccessibilityCopyContent(Options.SecurityOptions.CanAccessibilityCopyContent);
                state.document.GetSecurity().SetCanEditAnnotations(Options.SecurityOptions.CanEditAnnotations);
                state.document.GetSecurity().SetCanEditContent(Options.SecurityOptions.CanEditContent);
                state.document.GetSecurity().SetCanFillFormFields(Options.SecurityOptions.CanFillFormFields);
                state.document.GetSecurity().SetCanPrint(Options.SecurityOptions.CanPrint);
                state.document.GetSecurity().SetKeySize(EncryptionKeyBits.Key128Bit);
                state.document.GetSecurity().SetOwnerPassword(Options.SecurityOptions.OwnerPassword);
                state.document.GetSecurity().SetUserPassword(Options.SecurityOptions.UserPassword);
            }

            // One geometry object feeds both the renderer work area and post-processing. It takes
            // the page size, whether it is custom, landscape whenever the orientation is not
            // Portrait, the margins, and the header and footer heights only when they are
            // displayed.
            PageGeometry geometry = PageGeometry.Create(Options.PdfPageSize == PdfPageSize.Custom ? Options.PdfPageCustomSize : PageSizeConverter.GetDimensions(Options.PdfPageSize), Options.PdfPageSize == PdfPageSize.Custom, Options.PdfPageOrientation != PdfPageOrientation.Portrait, Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom, Options.DisplayHeader ? Header.Height : 0f, Options.DisplayFooter ? Footer.Height : 0f);

            BlinkRenderOptions conversionOptions = new BlinkRenderOptions();
            // With no explicit PageRanges, a default is built from a resource prefix and
            // PdfPageSizeLimit, so the renderer is limited to the page cap. An explicit value is
            // passed through unchanged.
            conversionOptions.PageRanges = string.IsNullOrEmpty(Options.PageRanges) ? ResourceStrings.GetString(-1997742718) + PdfPageSizeLimit.ToString() : Options.PageRanges;
            // Local file access is denied when either the global setting or the options request
            // it; neither can switch the other off.
            conversionOptions.DenyLocalFileAccess = GlobalProperties.ForceDenyLocalFileAccess || Options.DenyLocalFileAccess;
            conversionOptions.MinPageLoadTime = Options.MinPageLoadTime;
            conversionOptions.MaxPageLoadTime = Options.MaxPageLoadTime;
            conversionOptions.EnginePath = Options.BlinkEnginePath;
            conversionOptions.TemporaryFilesPath = Options.BlinkEngineTemporaryFilesPath;
            // Tagged output is requested for the same two conditions that make
            // CheckPdfAStandardSupport throw on the WebKit paths.
            conversionOptions.TaggedPdf = Options.GetWaitForLoadEnabled() || Options.PdfStandard == PdfStandard.PdfA3A;
            conversionOptions.ViewSize = new Size(Options.WebPageWidth, Options.WebPageHeight);
            conversionOptions.ViewFixedSize = Options.WebPageFixedSize;
            // Any media type other than Screen selects print media here, unlike the WebKit paths,
            // which require Print.
            conversionOptions.MediaPrint = Options.CssMediaType != HtmlToPdfCssMediaType.Screen;
            // A null window status becomes an empty string before it reaches the renderer options.
            conversionOptions.WindowStatus = Options.WindowStatus ?? string.Empty;
            conversionOptions.ContentHtml = Options.GetContentHtml();
            conversionOptions.JavaScriptEnabled = Options.JavaScriptEnabled;
            conversionOptions.OfflineMode = Options.EnableOfflineMode;
            conversionOptions.WebGlEnabled = Options.WebGlEnabled;
            // The renderer's work area is the content area from the geometry, that is, the page
            // minus margins and displayed header and footer.
            conversionOptions.WorkAreaSize = new SizeF((float)geometry.ContentWidth, (float)geometry.ContentHeight);
            conversionOptions.LazyImagesLoadingEnabled = Options.LazyImagesLoadingEnabled;
            conversionOptions.LazyImagesLoadingDelay = Options.LazyImagesLoadingDelay;
            conversionOptions.LaunchTimeout = Options.BlinkEngineLaunchTimeout;
            conversionOptions.LaunchMaxTries = Options.BlinkEngineLaunchMaxTries;
            conversionOptions.MaxThreadPoolWorkers = Options.BlinkMaxThreadPoolWorkers;
            conversionOptions.ClickElementsSelectors = Options.ClickElementsSelectors;
            conversionOptions.ClickElementsDelayBefore = Options.ClickElementsDelayBefore;
            conversionOptions.ClickElementsDelayAfter = Options.ClickElementsDelayAfter;
            conversionOptions.FormsCssSelectors = Options.GetHiddenWebElements().CssSelectors;
            conversionOptions.BookmarksCssSelectors = Options.PdfBookmarkOptions.CssSelectors;
            conversionOptions.LinksCssSelectors = Options.GetExtraOptions().GetSelectors();
            conversionOptions.StartupScript = Options.GetClientState();
            conversionOptions.PostLoadingScript = Options.PostLoadingScript;
            conversionOptions.PostLoadingScriptDelayAfter = Options.PostLoadingScriptDelayAfter;
            conversionOptions.CustomCSS = Options.CustomCSS;
            // Manual startup is enabled only for HtmlToPdfStartupMode.Manual; the startup script
            // is passed separately above.
            conversionOptions.ManualStartup = Options.GetStartupMode() == HtmlToPdfStartupMode.Manual;
            if (Options.LoginOptions != null)
            {
                conversionOptions.LoginPage = Options.LoginOptions.LoginPage;
                conversionOptions.UsernameFieldSelector = Options.LoginOptions.UsernameFieldSelector;
                conversionOptions.PasswordFieldSelector = Options.LoginOptions.PasswordFieldSelector;
                conversionOptions.SubmitButtonSelector = Options.LoginOptions.SubmitButtonSelector;
                conversionOptions.LoginUsername = Options.LoginOptions.Username;
                conversionOptions.LoginPassword = Options.LoginOptions.Password;
                conversionOptions.LoginDelayBefore = Options.LoginOptions.DelayBefore;
                conversionOptions.LoginDelayAfter = Options.LoginOptions.DelayAfter;
            }
            conversionOptions.ExternalBrowserEndpoint = Options.ExternalBrowserEndpoint;
            conversionOptions.DrawBackground = Options.DrawBackground;
            conversionOptions.ProxyHostName = Options.ProxyOptions.HostName;
            conversionOptions.ProxyPort = Options.ProxyOptions.PortNumber;
            conversionOptions.ProxyUsername = Options.ProxyOptions.Username;
            conversionOptions.ProxyPassword = Options.ProxyOptions.Password;
            conversionOptions.Cookies = Options.HttpCookies;
            conversionOptions.Headers = Options.HttpHeaders;
            conversionOptions.PostParameters = Options.HttpPostParameters;
            conversionOptions.ServerAuthenticationUser = Options.Authentication.Username;
            conversionOptions.ServerAuthenticationPassword = Options.Authentication.Password;
            conversionOptions.AllowContentHeightResize = Options.AllowContentHeightResize;
            // The shared conversion semaphore is handed to the renderer options, so Blink
            // conversions count against the same limit as the WebKit paths.
            conversionOptions.Semaphore = GetConversionSemaphore();
            // Renderer log messages are routed into the state object's Log method through the
            // ConversionLogger delegate.
            conversionOptions.Logger = new ConversionLogger(state.Log);

            // The renderer logs through this converter's factory and receives Options.LFNB, while
            // the document and header sections use Options.LFN.
            BlinkRenderer renderer = new BlinkRenderer(loggerFactory, Options.LFNB);
            // Configure runs before Render; link, form, anchor and hidden data are read from the
            // renderer after rendering for post-processing.
            EngineBinder.Configure(conversionOptions, renderer);

            ConversionReport report;
            string outputPdfHtml;
            // Render returns PDF bytes, which are opened through a MemoryStream as a separate
            // DocumentEngine. The report and output HTML come back as out parameters, and the
            // report may be null.
            DocumentEngine renderedDocument = new DocumentEngine(new MemoryStream(EngineBinder.Render(conversionOptions, renderer, isUrl, url, htmlString, baseUrl, out report, out outputPdfHtml)));

            // Post-processing options mirror the geometry and the header and footer sizes so
            // rendered pages can be placed inside the target pages' content area.
            PdfPostProcessOptions postOptions = new PdfPostProcessOptions();
            postOptions.ContentWidth = geometry.ContentWidth;
            postOptions.ContentHeight = geometry.ContentHeight;
            postOptions.PageWidth = geometry.PageWidth;
            postOptions.PageHeight = geometry.PageHeight;
            postOptions.MarginTop = Options.MarginTop;
            postOptions.MarginBottom = Options.MarginBottom;
            postOptions.HeaderHeight = Options.DisplayHeader ? Header.Height : 0f;
            postOptions.FooterHeight = Options.DisplayFooter ? Footer.Height : 0f;
            postOptions.PageBreakEnabled = Options.GetPageBreakEnabled();
            postOptions.ExternalLinksEnabled = Options.ExternalLinksEnabled;
            postOptions.InternalLinksEnabled = Options.InternalLinksEnabled;
            // MaxPages caps the number of pages post-processing places, in addition to the trim
            // after it.
            postOptions.MaxPages = PdfPageSizeLimit;
            // Bookmarks are enabled only when at least one bookmark CSS selector is configured.
            postOptions.BookmarksEnabled = Options.PdfBookmarkOptions.CssSelectors != null && Options.PdfBookmarkOptions.CssSelectors.Length != 0;
            // Link processing needs configured link selectors and non-empty link data from the
            // renderer; either missing turns it off.
            postOptions.LinksEnabled = Options.GetExtraOptions().GetSelectors() != null && Options.GetExtraOptions().GetSelectors().Length != 0 && !string.IsNullOrEmpty(renderer.GetLinkData());
            postOptions.LinkData = renderer.GetLinkData();
            postOptions.FormData = renderer.GetFormData();
            postOptions.AnchorData = renderer.GetAnchorData();
            postOptions.HiddenData = renderer.GetHiddenData();
            postOptions.TaggedPdf = Options.GetWaitForLoadEnabled() || Options.PdfStandard == PdfStandard.PdfA3A;
            postOptions.PageStyleText = Options.GetPageStyleText();
            // The title comes from the page script text when there is any, otherwise from the
            // report's title, and is null when there is no report.
            postOptions.DocumentTitle = !string.IsNullOrEmpty(Options.GetPageScriptText()) ? Options.GetPageScriptText() : report != null ? report.GetTitle() : null;
            // When the target already has a page, post-processing starts on it instead of adding a
            // new first page.
            postOptions.FirstPage = state.document.GetPages().Count > 0 ? state.document.GetPages()[0] : null;
            postOptions.FirstPageIndex = 0;
            // Element creation and logging during post-processing call back into the state object.
            postOptions.ElementFactory = new ElementFactory(state.CreateElement);
            postOptions.Log = new ConverterLog(state.Log);
            postOptions.SourceName = ResourceStrings.GetString(-1997747757);

            // PostProcess fills state.document from the rendered document and returns bookmark
            // page sets and error data.
            ConversionOutput output = BlinkConverter.PostProcess(state.document, renderedDocument, postOptions);

            // Each bookmark page set becomes BookmarkData whose fragments pair a page index with a
            // rectangle, appended to the options' item list.
            foreach (ConversionPageSet pageSet in output.Bookmarks)
            {
                PageFragment[] fragments = new PageFragment[pageSet.Fragments.Count];
                for (int i = 0; i < fragments.Length; i++)
                {
                    KeyValuePair<int, RectangleF> fragment = pageSet.Fragments[i];
                    fragments[i] = new PageFragment(fragment.Key, fragment.Value);
                }
                Options.GetExtraOptions().GetItems().Add(new BookmarkData(pageSet.Text, fragments, pageSet.TagName, pageSet.Level, pageSet.ParentId, pageSet.Id));
            }

            if (report != null)
            {
                webPageInformation = new WebPageInformation();
                webPageInformation.Title = report.GetTitle();
                webPageInformation.Keywords = report.GetKeywords();
                webPageInformation.Description = report.GetDescription();
            }

            // The error data from post-processing goes through the same trim as the other paths,
            // so the error index never points past the last kept page.
            int errorCode = output.ErrorPageIndex;
            RectangleF errorArea = output.ErrorArea;
            RectangleF[] domErrorElementsArea = output.ErrorRectangles;
            ApplyPageCutIfNeeded(state.document, ref errorCode, ref errorArea, ref domErrorElementsArea);

            // The web page and PDF sizes and the scale factor come from ConversionStats built from
            // the report and the finished document, not computed inline.
            ConversionStats stats = ConversionStats.Create(report, state.document);
            conversionResult = new HtmlToPdfResult(state.document.GetPages().Count, new SizeF(stats.WebPageWidth, stats.WebPageHeight), new SizeF(stats.PdfWidth, stats.PdfHeight), state.document.GetPageSettings().GetSize(), stats.ScaleFactor, errorCode, errorArea, domErrorElementsArea, webPageInformation, outputPdfHtml);

            logger.LogTrace("ConvertUrl - Convert End.");

            // The returned engine is state.document, the same object post-processing filled and
            // trimming shortened.
            return state.document;
        }

        /// <summary>
        /// Chromium path. It follows the Blink structure: shared document settings, geometry,
        /// render options, rendering to PDF bytes, then BlinkConverter.PostProcess. It adds an
        /// engine name, a render-on-timeout setting, a maximum conversion time, content trimming, a
        /// crop area, a scale factor from the report and an access key. Login options are applied
        /// only when present, and an empty HTML string is replaced before rendering.
        /// </summary>
        private DocumentEngine ConvertUrlChromium(string url, string htmlString, string baseUrl, string baseUrlResolvedDefault, bool isUrl)
        {
            // As in Blink, the state object holds the converter and target document and provides
            // the log and element callbacks.
            CefConversionState state = new CefConversionState();
            state.owner = this;

            logger.LogTrace(ResourceStrings.GetString(-1997756548));

            state.document = new DocumentEngine(PdfEnumMapper.ToPdfStandardKind(Options.PdfStandard), PdfEnumMapper.ToColorSpaceKind(Options.ColorSpace));
            state.document.SetAutoGenerateFormFields(true);
            state.document.SetEnableBitmapFilter(bUseBitmapReducingFilter);
            state.document.SetMargins(new ElementLocator(Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom));
            if (Options.PdfPageSize == PdfPageSize.Custom)
            {
                state.document.GetPageSettings().SetSize(Options.PdfPageCustomSize);
            }
            else
            {
                state.document.GetPageSettings().SetSize(PageSizeConverter.GetDimensions(Options.PdfPageSize));
                state.document.GetPageSettings().SetOrientation(Options.PdfPageOrientation == PdfPageOrientation.Portrait ? ClipOptions.Portrait : ClipOptions.Landscape);
            }
            state.document.SetCompressionLevel(GetCompressionLevel(Options.PdfCompressionLevel));
            state.document.SetCompressionFlag(bOptimizeWebPageRendering ? CompressionFlag.Enabled : CompressionFlag.Disabled);
            state.document.SetJpegCompressionEnabled(Options.JpegCompressionEnabled);
            state.document.SetJpegCompressionLevel(Options.JpegCompressionLevel);

            state.document.GetViewerPreferences().SetHideToolbar(Options.ViewerPreferences.HideToolbar);
            state.document.GetViewerPreferences().SetHideMenuBar(Options.ViewerPreferences.HideMenuBar);
            state.document.GetViewerPreferences().SetHideWindowUI(Options.ViewerPreferences.HideWindowUI);
            state.document.GetViewerPreferences().SetFitWindow(Options.ViewerPreferences.FitWindow);
            state.document.GetViewerPreferences().SetCenterWindow(Options.ViewerPreferences.CenterWindow);
            state.document.GetViewerPreferences().SetDisplayDocTitle(Options.ViewerPreferences.DisplayDocTitle);
            state.document.GetViewerPreferences().SetFullScreenExitMode(EnumMapper.FromLibraryFullScreenExitMode(Options.ViewerPreferences.NonFullScreenPageMode));
            state.document.GetViewerPreferences().SetPageLayout(EnumMapper.FromLibraryPageLayout(Options.ViewerPreferences.PageLayout));
            state.document.GetViewerPreferences().SetPageMode(EnumMapper.FromLibraryPageMode(Options.ViewerPreferences.PageMode));

            if (Options.PdfDocumentInformation.Author != null && Options.PdfDocumentInformation.Author != string.Empty)
            {
                state.document.GetDocumentInfo().SetAuthor(Options.PdfDocumentInformation.Author);
            }
            if (Options.PdfDocumentInformation.Producer != null && Options.PdfDocumentInformation.Producer != string.Empty)
            {
                state.document.GetDocumentInfo().SetProducer(Options.PdfDocumentInformation.Producer);
            }
            if (Options.PdfDocumentInformation.Keywords != null && Options.PdfDocumentInformation.Keywords != string.Empty)
            {
                state.document.GetDocumentInfo().SetKeywords(Options.PdfDocumentInformation.Keywords);
            }
            if (Options.PdfDocumentInformation.Subject != null && Options.PdfDocumentInformation.Subject != string.Empty)
            {
                state.document.GetDocumentInfo().SetSubject(Options.PdfDocumentInformation.Subject);
            }
            if (Options.PdfDocumentInformation.Title != null && Options.PdfDocumentInformation.Title != string.Empty)
            {
                state.document.GetDocumentInfo().SetTitle(Options.PdfDocumentInformation.Title);
            }

            if (Options.PdfDocumentInformation.CreationDate.CompareTo(DateTime.MinValue) != 0)
            {
                state.document.GetDocumentInfo().SetCreationDate(Options.PdfDocumentInformation.CreationDate);
            }

            if (Options.SecurityOptions.GetUserSet())
            {
                state.document.GetSecurity().SetCanAssembleDocument(Options.SecurityOptions.CanAssembleDocument);
                state.document.GetSecurity().SetCanCopyContent(Options.SecurityOptions.CanCopyContent);
                state.document.GetSecurity().SetCanAccessibilityCopyContent(Options.SecurityOptions.CanAccessibilityCopyContent);
                state.document.GetSecurity().SetCanEditAnnotations(Options.SecurityOptions.CanEditAnnotations);
                state.document.GetSecurity().SetCanEditContent(Options.SecurityOptions.CanEditContent);
                state.document.GetSecurity().SetCanFillFormFields(Options.SecurityOptions.CanFillFormFields);
                state.document.GetSecurity().SetCanPrint(Options.SecurityOptions.CanPrint);
                state.document.GetSecurity().SetKeySize(EncryptionKeyBits.Key128Bit);
                state.document.GetSecurity().SetOwnerPassword(Options.SecurityOptions.OwnerPassword);
                state.document.GetSecurity().SetUserPassword(Options.SecurityOptions.UserPassword);
            }

            PageGeometry geometry = PageGeometry.Create(Options.PdfPageSize == PdfPageSize.Custom ? Options.PdfPageCustomSize : PageSizeConverter.GetDimensions(Options.PdfPageSize), Options.PdfPageSize == PdfPageSize.Custom, Options.PdfPageOrientation != PdfPageOrientation.Portrait, Options.MarginLeft, Options.MarginTop, Options.MarginRight, Options.MarginBottom, Options.DisplayHeader ? Header.Height : 0f, Options.DisplayFooter ? Footer.Height : 0f);

            BlinkRenderOptions conversionOptions = new BlinkRenderOptions();
            // The engine name is a resource string set on the shared options type so the Chromium
            // renderer is selected.
            conversionOptions.EngineName = ResourceStrings.GetString(-1997756627);
            conversionOptions.DenyLocalFileAccess = GlobalProperties.ForceDenyLocalFileAccess || Options.DenyLocalFileAccess;
            conversionOptions.MinPageLoadTime = Options.MinPageLoadTime;
            conversionOptions.MaxPageLoadTime = Options.MaxPageLoadTime;
            // Unlike Blink, this path passes RenderOnTimeout and MaxConversionTime from the
            // options.
            conversionOptions.RenderOnTimeout = Options.RenderPageOnTimeout;
            conversionOptions.MaxConversionTime = Options.MaxConversionTime;
            conversionOptions.EnginePath = Options.CefEnginePath;
            conversionOptions.TemporaryFilesPath = Options.CefEngineTemporaryFilesPath;
            conversionOptions.ViewSize = new Size(Options.WebPageWidth, Options.WebPageHeight);
            conversionOptions.ViewFixedSize = Options.WebPageFixedSize;
            conversionOptions.ManagedContentTrimming = Options.ManagedContentTrimming;
            // Ink rendering is on only when content trimming is enabled and its mode is Ink; the
            // mode alone does nothing.
            conversionOptions.ManagedContentTrimmingInkRendering = Options.ManagedContentTrimming && Options.ManagedContentTrimmingMode == ManagedContentTrimmingMode.Ink;
            conversionOptions.MediaPrint = Options.CssMediaType != HtmlToPdfCssMediaType.Screen;
            conversionOptions.JavaScriptEnabled = Options.JavaScriptEnabled;
            conversionOptions.WorkAreaSize = new SizeF((float)geometry.ContentWidth, (float)geometry.ContentHeight);
            conversionOptions.ClickElementsSelectors = Options.ClickElementsSelectors;
            conversionOptions.ClickElementsDelayBefore = Options.ClickElementsDelayBefore;
            conversionOptions.ClickElementsDelayAfter = Options.ClickElementsDelayAfter;
            conversionOptions.FormsCssSelectors = Options.GetHiddenWebElements().CssSelectors;
            conversionOptions.BookmarksCssSelectors = Options.PdfBookmarkOptions.CssSelectors;
            conversionOptions.LinksCssSelectors = Options.GetExtraOptions().GetSelectors();
            conversionOptions.StartupScript = Options.GetClientState();
            conversionOptions.PostLoadingScript = Options.PostLoadingScript;
            conversionOptions.PostLoadingScriptDelayAfter = Options.PostLoadingScriptDelayAfter;
            conversionOptions.CustomCSS = Options.CustomCSS;
            conversionOptions.ManualStartup = Options.GetStartupMode() == HtmlToPdfStartupMode.Manual;
            conversionOptions.TaggedPdf = Options.GetWaitForLoadEnabled() || Options.PdfStandard == PdfStandard.PdfA3A;
            conversionOptions.DrawBackground = Options.DrawBackground;
            conversionOptions.AllowContentHeightResize = Options.AllowContentHeightResize;
            conversionOptions.LazyImagesLoadingEnabled = Options.LazyImagesLoadingEnabled;
            conversionOptions.LazyImagesLoadingDelay = Options.LazyImagesLoadingDelay;
            conversionOptions.WebGlEnabled = Options.WebGlEnabled;
            conversionOptions.OfflineMode = Options.EnableOfflineMode;
            conversionOptions.WindowStatus = Options.WindowStatus ?? string.Empty;
            conversionOptions.ContentHtml = Options.GetContentHtml();
            // Uses the same default page range rule as Blink: a resource prefix plus
            // PdfPageSizeLimit when PageRanges is empty.
            conversionOptions.PageRanges = string.IsNullOrEmpty(Options.PageRanges) ? ResourceStrings.GetString(-1997742718) + PdfPageSizeLimit.ToString() : Options.PageRanges;
            // Here the render options get Options.LFN as the log path, while Blink passes
            // Options.LFNB to its renderer.
            conversionOptions.LogFilePath = Options.LFN;
            conversionOptions.ProxyHostName = Options.ProxyOptions.HostName;
            conversionOptions.ProxyPort = Options.ProxyOptions.PortNumber;
            conversionOptions.ProxyUsername = Options.ProxyOptions.Username;
            conversionOptions.ProxyPassword = Options.ProxyOptions.Password;
            conversionOptions.Cookies = Options.HttpCookies;
            conversionOptions.Headers = Options.HttpHeaders;
            conversionOptions.PostParameters = Options.HttpPostParameters;
            conversionOptions.ServerAuthenticationUser = Options.Authentication.Username;
            conversionOptions.ServerAuthenticationPassword = Options.Authentication.Password;

            // Login settings are copied only when LoginOptions is not null, as in the Blink path.
            if (Options.LoginOptions != null)
            {
                conversionOptions.LoginPage = Options.LoginOptions.LoginPage;
                conversionOptions.UsernameFieldSelector = Options.LoginOptions.UsernameFieldSelector;
                conversionOptions.PasswordFieldSelector = Options.LoginOptions.PasswordFieldSelector;
                conversionOptions.SubmitButtonSelector = Options.LoginOptions.SubmitButtonSelector;
                conversionOptions.LoginUsername = Options.LoginOptions.Username;
                conversionOptions.LoginPassword = Options.LoginOptions.Password;
                conversionOptions.LoginDelayBefore = Options.LoginOptions.DelayBefore;
                conversionOptions.LoginDelayAfter = Options.LoginOptions.DelayAfter;
            }

            // The shared conversion semaphore is handed over here as well, so Chromium conversions
            // count against the same limit.
            conversionOptions.Semaphore = GetConversionSemaphore();
            conversionOptions.Logger = new ConversionLogger(state.Log);

            // Configure fills the settings from the options before the access key is derived from
            // the settings' product key.
            CefConverterSettings settings = new CefConverterSettings();
            CefConverter.Configure(conversionOptions, settings);
            // The access key is set after Configure because it is created from the product key
            // that settings then hold.
            settings.SetAccessKey(AccessKeyFactory.Create(settings.GetProductKey()));

            // For an HTML conversion with a null or empty string, a resource string is rendered
            // instead, so the renderer never receives empty content.
            if (!isUrl && string.IsNullOrEmpty(htmlString))
            {
                htmlString = ResourceStrings.GetString(-1997756633);
            }

            ConversionReport report;
            string outputPdfHtml;
            // Rendering returns PDF bytes, which are opened as a separate DocumentEngine, plus the
            // report and output HTML.
            DocumentEngine renderedDocument = new DocumentEngine(new MemoryStream(CefConverter.Render(conversionOptions, settings, isUrl, url, htmlString, baseUrl, out report, out outputPdfHtml)));

            PdfPostProcessOptions postOptions = new PdfPostProcessOptions();
            postOptions.ContentWidth = geometry.ContentWidth;
            postOptions.ContentHeight = geometry.ContentHeight;
            postOptions.PageWidth = geometry.PageWidth;
            postOptions.PageHeight = geometry.PageHeight;
            postOptions.MarginTop = Options.MarginTop;
            postOptions.MarginBottom = Options.MarginBottom;
            postOptions.HeaderHeight = Options.DisplayHeader ? Header.Height : 0f;
            postOptions.FooterHeight = Options.DisplayFooter ? Footer.Height : 0f;
            postOptions.PageBreakEnabled = Options.GetPageBreakEnabled();
            postOptions.ExternalLinksEnabled = Options.ExternalLinksEnabled;
            postOptions.InternalLinksEnabled = Options.InternalLinksEnabled;
            postOptions.MaxPages = PdfPageSizeLimit;
            postOptions.BookmarksEnabled = Options.PdfBookmarkOptions.CssSelectors != null && Options.PdfBookmarkOptions.CssSelectors.Length != 0;
            // Unlike Blink, link processing depends only on configured selectors, not on data
            // returned by the renderer.
            postOptions.LinksEnabled = Options.GetExtraOptions().GetSelectors() != null && Options.GetExtraOptions().GetSelectors().Length != 0;
            // Text, form, anchor, hidden and viewport data are read from the settings after
            // rendering and passed on to post-processing.
            postOptions.TextData = settings.GetTextData();
            // The crop area is computed from the rendered document and the crop image, bounds and
            // scale that the settings hold after rendering.
            postOptions.CropArea = ImageCropper.Compute(renderedDocument, settings.GetCropImage(), settings.GetCropBounds(), (float)settings.GetCropScale());
            postOptions.AllowContentHeightResize = Options.AllowContentHeightResize;
            postOptions.FormData = settings.GetFormData();
            postOptions.AnchorData = settings.GetAnchorData();
            postOptions.ViewportWidth = settings.GetViewportWidth();
            postOptions.ViewportHeight = settings.GetViewportHeight();
            postOptions.HiddenData = settings.GetHiddenData();
            // The scale factor is the report's scale when it is positive; a missing report or a
            // scale of zero gives 1.
            postOptions.ScaleFactor = report != null && report.GetScale() > 0d ? (float)report.GetScale() : 1f;
            postOptions.UseScaleFactor = true;
            postOptions.TaggedPdf = Options.GetWaitForLoadEnabled() || Options.PdfStandard == PdfStandard.PdfA3A;
            postOptions.PageStyleText = Options.GetPageStyleText();
            postOptions.DocumentTitle = !string.IsNullOrEmpty(Options.GetPageScriptText()) ? Options.GetPageScriptText() : report != null ? report.GetTitle() : null;
            postOptions.FirstPage = state.document.GetPages().Count > 0 ? state.document.GetPages()[0] : null;
            postOptions.FirstPageIndex = 0;
            postOptions.ElementFactory = new ElementFactory(state.CreateElement);
            postOptions.Log = new ConverterLog(state.Log);
            postOptions.SourceName = ResourceStrings.GetString(-1997756648);

            // Chromium output goes through the same BlinkConverter.PostProcess as Blink, so
            // bookmarks and error data come back in the same form.
            ConversionOutput output = BlinkConverter.PostProcess(state.document, renderedDocument, postOptions);

            foreach (ConversionPageSet pageSet in output.Bookmarks)
            {
                PageFragment[] fragments = new PageFragment[pageSet.Fragments.Count];
                for (int i = 0; i < fragments.Length; i++)
                {
                    KeyValuePair<int, RectangleF> fragment = pageSet.Fragments[i];
                    fragments[i] = new PageFragment(fragment.Key, fragment.Value);
                }
                Options.GetExtraOptions().GetItems().Add(new BookmarkData(pageSet.Text, fragments, pageSet.TagName, pageSet.Level, pageSet.ParentId, pageSet.Id));
            }

            if (report != null)
            {
                webPageInformation = new WebPageInformation();
                webPageInformation.Title = report.GetTitle();
                webPageInformation.Keywords = report.GetKeywords();
                webPageInformation.Description = report.GetDescription();
            }

            int errorCode = output.ErrorPageIndex;
            RectangleF errorArea = output.ErrorArea;
            RectangleF[] domErrorElementsArea = output.ErrorRectangles;
            ApplyPageCutIfNeeded(state.document, ref errorCode, ref errorArea, ref domErrorElementsArea);

            ConversionStats stats = ConversionStats.Create(report, state.document);
            conversionResult = new HtmlToPdfResult(state.document.GetPages().Count, new SizeF(stats.WebPageWidth, stats.WebPageHeight), new SizeF(stats.PdfWidth, stats.PdfHeight), state.document.GetPageSettings().GetSize(), stats.ScaleFactor, errorCode, errorArea, domErrorElementsArea, webPageInformation, outputPdfHtml);

            logger.LogTrace("ConvertUrl - Convert End.");

            return state.document;
        }

        #endregion

        #region Common

        #region Header & Footer drawing

        /// <summary>
        /// Draws one centered line of text onto a new template at top / 2, 80 points high and width
        /// wide. Standard Helvetica Bold is used only for PdfStandard.Full without
        /// GetWaitForLoadEnabled(); otherwise Courier New 14 bold is added as a system font. It
        /// also writes margins, alignment and back color into the document's shared render
        /// properties.
        /// </summary>
        private void DrawText(DocumentEngine document, string text, float top, float width)
        {
            // Both arguments are required; a null document or text throws ArgumentNullException
            // before any template is created.
            if (document == null)
            {
                throw new System.ArgumentNullException("renderDocument");
            }
            if (text == null)
            {
                throw new System.ArgumentNullException(ResourceStrings.GetString(-1997756467));
            }

            int spacing = 10;
            // The template's vertical position is half of top, so a top of 100 places it at y 50.
            PageHandle headerRect = document.GetTemplates().Create(new RectangleF(0f, top / 2f, width, 80f));

            // The font choice depends on the standard: the standard font is used only for Full
            // output without GetWaitForLoadEnabled(), otherwise a system font is added.
            ITextStyle font = null;
            if (Options.PdfStandard == PdfStandard.Full && !Options.GetWaitForLoadEnabled())
            {
                font = document.GetFonts().AddStandardFont(StandardFont.HelveticaBold);
            }
            else
            {
                font = document.GetFonts().AddSystemFont(new Font("Courier New", 14f, FontStyle.Bold, GraphicsUnit.Point), true);
            }

            // The size is set to 14 explicitly, which also covers the standard font, since only
            // the system font was created with a size.
            font.SetFontSize(14f);
            SizeF size = new SizeF(100f, 50f);
            IRenderProperties node = document.GetRenderProperties();
            // The second SetMargins call below replaces this one, leaving left 20, top 0, right
            // 100 and bottom 0.
            node.SetMargins(new ElementLocator(spacing, spacing, 0f, 0f));
            node.SetTextAlignment(TextAlignment.Center);
            node.SetBackColor(new NativeColor(Color.Red));
            node.SetMargins(new ElementLocator(spacing * 2, 0f, (int)size.Width, 0f));

            // The line is drawn at x 10, y 5 in the template, using the font's line height and the
            // render properties set above.
            headerRect.GetCanvas().DrawText(spacing, 5f, width, font.GetLineHeight(), text, font, node);
        }

        /// <summary>
        /// Enforces PdfPageSizeLimit on a finished document. When the document is null or already
        /// within the limit it returns false and changes nothing. Otherwise it removes pages from
        /// the end, shortens the per-page rectangle array and moves an out-of-range error index
        /// back to the last kept page, then returns true.
        /// </summary>
        private static bool ApplyPageCutIfNeeded(DocumentEngine document, ref int errorCode, ref RectangleF errorArea, ref RectangleF[] linkActionList)
        {
            // A document at exactly the limit, five pages, is left alone and reported as not cut.
            if (document == null || document.GetPages().Count <= PdfPageSizeLimit)
            {
                return false;
            }

            // Pages are removed one at a time from the end, so seven pages leave indexes 0 to 4 in
            // their original order.
            while (document.GetPages().Count > PdfPageSizeLimit)
            {
                document.GetPages().Remove(document.GetPages()[document.GetPages().Count - 1]);
            }

            // The rectangle array is replaced by a copy of its first five entries; shorter arrays
            // and null are left as they are.
            if (linkActionList != null && linkActionList.Length > PdfPageSizeLimit)
            {
                RectangleF[] newLinkActionList = new RectangleF[PdfPageSizeLimit];
                Array.Copy(linkActionList, newLinkActionList, PdfPageSizeLimit);

                linkActionList = newLinkActionList;
            }

            // An error index of −1 or one within range is kept. An index of 7 becomes 4, and the
            // error area becomes the matching rectangle when the array has one.
            if (errorCode >= PdfPageSizeLimit)
            {
                errorCode = PdfPageSizeLimit - 1;
                if (linkActionList != null && errorCode < linkActionList.Length)
                {
                    errorArea = linkActionList[errorCode];
                }
                else
                {
                    // Without a matching rectangle, the error area falls back to the bounds of the
                    // last kept page.
                    errorArea = document.GetPages()[errorCode].GetMetrics().GetBounds();
                }
            }

            return true;
        }

        /// <summary>
        /// Builds a cacheable template docked to the top, as wide as the current page and
        /// Header.Height tall. It renders every non-null header section into it and registers it as
        /// the document header. It must run after the page size is final, because the width is read
        /// here.
        /// </summary>
        private void DrawHeader(DocumentEngine document, bool applyDisplaySettings)
        {
            if (document == null)
            {
                throw new System.ArgumentNullException("renderDocument");
            }

            // The template width comes from the page settings at call time, which is why the full
            // WebKit path draws the header after resizing the page.
            PageHandle template = document.GetTemplates().Create(new SizeF(document.GetPageSettings().GetWidth(), Header.Height));
            template.SetDocking(DockSide.Top);
            template.SetCacheable(true);

            // With true, the template itself takes the first, odd and even page choices; with
            // false those choices are left to the layout flags set by the caller.
            if (applyDisplaySettings)
            {
                template.SetShowOnFirstPage(Header.DisplayOnFirstPage);
                template.SetShowOnOddPages(Header.DisplayOnOddPages);
                template.SetShowOnEvenPages(Header.DisplayOnEvenPages);
            }

            // FirstPageNumber is passed minus one, so a first number of 5 sets a start of 4; the
            // default of 1 sets nothing.
            if (Header.FirstPageNumber != 1)
            {
                template.SetStartPageNumber(Header.FirstPageNumber - 1);
            }

            // A total pages offset is set only when it is non-zero.
            if (Header.TotalPagesOffset != 0)
            {
                template.SetTotalPagesOffset(Header.TotalPagesOffset);
            }

            foreach (PdfSectionElement element in Header.sections)
            {
                if (element != null)
                {
                    // HTML sections receive Options.LFN just before rendering so their own
                    // conversion logs to the same file.
                    if (element is PdfHtmlSection)
                    {
                        ((PdfHtmlSection)element).LFN = Options.LFN;
                    }
                    element.renderDocument(template.GetCanvas(), document);
                }
            }

            // The template is registered only after all sections have been drawn into its canvas.
            document.GetTemplates().AddHeader(template);
        }

        /// <summary>
        /// Same procedure as DrawHeader for the footer: the template is docked to the bottom and
        /// Footer.Height tall, with the same display, numbering and section handling.
        /// </summary>
        private void DrawFooter(DocumentEngine document, bool applyDisplaySettings)
        {
            if (document == null)
            {
                throw new System.ArgumentNullException("renderDocument");
            }

            // The width is read from the current page settings, so the footer must also be drawn
            // after any page resize.
            PageHandle template = document.GetTemplates().Create(new SizeF(document.GetPageSettings().GetWidth(), Footer.Height));
            template.SetDocking(DockSide.Bottom);
            template.SetCacheable(true);

            // As in DrawHeader, the page display choices go onto the template only when the caller
            // asks for it.
            if (applyDisplaySettings)
            {
                template.SetShowOnFirstPage(Footer.DisplayOnFirstPage);
                template.SetShowOnOddPages(Footer.DisplayOnOddPages);
                template.SetShowOnEvenPages(Footer.DisplayOnEvenPages);
            }

            // Page numbering starts at FirstPageNumber − 1 when it differs from 1, matching the
            // header rule.
            if (Footer.FirstPageNumber != 1)
            {
                template.SetStartPageNumber(Footer.FirstPageNumber - 1);
            }

            if (Footer.TotalPagesOffset != 0)
            {
                template.SetTotalPagesOffset(Footer.TotalPagesOffset);
            }

            // Null sections are skipped with continue; HTML sections receive LFN before rendering.
            foreach (PdfSectionElement element in Footer.sections)
            {
                if (element == null)
                {
                    continue;
                }
                if (element is PdfHtmlSection)
                {
                    ((PdfHtmlSection)element).LFN = Options.LFN;
                }
                element.renderDocument(template.GetCanvas(), document);
            }

            // The footer template is registered after its sections are drawn, mirroring AddHeader
            // in DrawHeader.
            document.GetTemplates().AddFooter(template);
        }

        /// <summary>
        /// Maps the public compression enum to the engine's kind one to one.
        /// </summary>
        private CompressionLevelKind GetCompressionLevel(PdfCompressionLevel compressionLevel)
        {
            switch (compressionLevel)
            {
                case PdfCompressionLevel.NoCompression:
                    return CompressionLevelKind.NoCompression;
                case PdfCompressionLevel.Normal:
                    return CompressionLevelKind.Normal;
                case PdfCompressionLevel.Best:
                    return CompressionLevelKind.Best;
                // Any value outside the three named levels falls back to Normal instead of
                // throwing.
                default:
                    return CompressionLevelKind.Normal;
            }
        }

        /// <summary>
        /// Empty callback used as the result handler while DrawImages runs in the full WebKit path;
        /// it only has to match the delegate type.
        /// </summary>
        private void RenderingEvent(LayoutItem item)
        {
        }

        /// <summary>
        /// Empty callback used as the page handler while drawing; the two overloads let the same
        /// name fit both delegate types.
        /// </summary>
        private void RenderingEvent(PdfPageHookArgs args)
        {
        }

        /// <summary>
        /// Lazily creates the process-wide semaphore under a lock, so concurrent first callers get
        /// the same instance. Its initial and maximum counts are both MaximumConcurrentConversions;
        /// with 4, at most four conversions hold slots at once.
        /// </summary>
        internal static Semaphore GetConversionSemaphore()
        {
            lock (semaphoreLock)
            {
                if (conversionSemaphore == null)
                {
                    // The capacity is read once, when the semaphore is created; later changes to
                    // MaximumConcurrentConversions do not affect an existing instance.
                    conversionSemaphore = new Semaphore(HtmlToPdfOptions.MaximumConcurrentConversions, HtmlToPdfOptions.MaximumConcurrentConversions);
                }
            }
            // Returned after the lock is released; every call after the first gets the same
            // instance.
            return conversionSemaphore;
        }

        #endregion

        #endregion

        private sealed partial class BlinkConversionState
        {
            /// <summary>
            /// owner links back to the converter; document is the target that post-processing fills
            /// and ConvertUrlBlink returns.
            /// </summary>
            public HtmlToPdf owner;
            public DocumentEngine document;
        }

        private sealed partial class CefConversionState
        {
            /// <summary>
            /// owner links back to the converter; document is the target that post-processing fills
            /// and ConvertUrlChromium returns.
            /// </summary>
            public HtmlToPdf owner;
            public DocumentEngine document;
        }
    }
}
