/*
 * Wraps a native Document2 object behind a public PDF document API. Every constructor first
 * creates or opens that native document and then calls Initialize, which builds the page, font and
 * template collections, the information, security, viewer preference and open action wrappers, and
 * a fresh logger factory around it. Most members forward to those collections or straight to the
 * native document, converting public enums with PdfEnumConverter and rethrowing failures as
 * PdfDocumentException. The documentAttachedToPage flag, set only by FromNative, blocks or ignores
 * changes to margins, header, footer and compression, and skips the evaluation stamp and stream
 * detaching. Every Save overload runs the stamp step before writing the native document out.
 */
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;

namespace SelectPdf
{
    /// <summary>
    /// A PDF document representation
    /// </summary>
    public partial class PdfDocument
    {
        #region Fields

        /// <summary>
        /// Native document that nearly every member forwards to. FromNative replaces it right after
        /// construction, and Append compares it by reference to detect two wrappers over one native
        /// document.
        /// </summary>
        internal Document2 pdfDocument;
        /// <summary>
        /// True only for wrappers made by FromNative. While it is set, the Margins setter throws,
        /// the header, footer and compression setters do nothing, and SetFreeTrialStamp and
        /// DetachStream return at once.
        /// </summary>
        internal bool documentAttachedToPage;
        /// <summary>
        /// This field and the wrapper fields below are all created by Initialize around the current
        /// pdfDocument, so they must be rebuilt whenever pdfDocument is swapped, as FromNative does
        /// before calling Initialize.
        /// </summary>
        private PdfPageCollection pages;
        private PdfFontCollection fonts;
        private PdfTemplateCollection templates;
        private PdfMargins margins;
        private PdfDocumentInformation docInfo;
        private PdfDocumentSecurity docSecurity;
        private PdfViewerPreferences viewerPreferences;
        private PdfDocumentOpenAction documentOpenAction;
        /// <summary>
        /// Log file name. Initialize resets it to null, and each new non-empty value assigned
        /// through LFN adds one more provider to loggerFactory.
        /// </summary>
        private string lfn;
        /// <summary>
        /// Replaced together with logger by Initialize and SetLoggerFactory. The logger is always
        /// recreated from the current factory, so the two never point at different factories.
        /// </summary>
        private ILoggerFactory loggerFactory;
        private ILogger logger;

        #endregion

        #region Constructors

        /// <summary>
        /// Create an empty PDF document
        /// </summary>
        public PdfDocument()
        {
            // Any failure while building the native document or the wrappers is rethrown as
            // PdfDocumentException, carrying the inner message text after a fixed prefix.
            try
            {
                // Initialize must run after the native document exists, because the margins are
                // read from its page size and every wrapper is constructed around this object.
                this.pdfDocument = new Document2();
                Initialize(false);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured on PdfDocument creation: " + ex.Message);
            }
        }

        /// <summary>
        /// Create an empty PDF document with specified standard fonts version
        /// </summary>
        /// <param name="pdfStandard">Standard fonts version</param>
        public PdfDocument(PdfStandard pdfStandard)
        {
            try
            {
                // Only the standard version comes from the caller. The colour space is always RGB
                // for documents created this way.
                this.pdfDocument = new Document2(PdfEnumConverter.ToLocalStandard(pdfStandard),
                    PdfEnumConverter.ToLocalColorSpace(PdfColorSpace.RGB));
                Initialize(false);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured on PdfDocument creation: " + ex.Message);
            }
        }

        /// <summary>
        /// Open an existing PDF document from a Stream
        /// </summary>
        /// <param name="stream">Stream containing the PDF document</param>
        public PdfDocument(Stream stream)
        {
            // Null is checked outside the try block, so this message reaches the caller as is
            // instead of being wrapped with the creation prefix.
            if (stream == null)
            {
                throw new PdfDocumentException("stream cannot be null");
            }
            try
            {
                this.pdfDocument = new Document2(stream);
                Initialize(false);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured on PdfDocument creation: " + ex.Message);
            }
        }

        /// <summary>
        /// Open an existing PDF document from a file path
        /// </summary>
        /// <param name="fileName">Full file path of the PDF document</param>
        public PdfDocument(string fileName)
        {
            // Only null is rejected here. An empty or nonexistent path reaches Document2, and its
            // failure is then wrapped with the creation prefix.
            if (fileName == null)
            {
                throw new PdfDocumentException("fileName cannot be null");
            }
            try
            {
                this.pdfDocument = new Document2(fileName);
                Initialize(false);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured on PdfDocument creation: " + ex.Message);
            }
        }

        /// <summary>
        /// Open an existing PDF document from a Stream
        /// </summary>
        /// <param name="stream">Stream containing the PDF document</param>
        /// <param name="password">Password for opening the document</param>
        public PdfDocument(Stream stream, string password)
        {
            // Both arguments are checked before any native work, each with its own message. Use
            // the single-argument overloads for documents that have no password.
            if (stream == null)
            {
                throw new PdfDocumentException("stream cannot be null");
            }
            if (password == null)
            {
                throw new PdfDocumentException("password cannot be null");
            }
            try
            {
                this.pdfDocument = new Document2(stream, password);
                Initialize(false);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured on PdfDocument creation: " + ex.Message);
            }
        }

        /// <summary>
        /// Open an existing PDF document from a file path
        /// </summary>
        /// <param name="fileName">Full file path of the PDF document</param>
        /// <param name="password">Password for opening the document</param>
        public PdfDocument(string fileName, string password)
        {
            // Same checks as the stream overload: a null file name is reported before a null
            // password, and neither is wrapped with the creation prefix.
            if (fileName == null)
            {
                throw new PdfDocumentException("fileName cannot be null");
            }
            if (password == null)
            {
                throw new PdfDocumentException("password cannot be null");
            }
            try
            {
                this.pdfDocument = new Document2(fileName, password);
                Initialize(false);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured on PdfDocument creation: " + ex.Message);
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the pages collection of the document
        /// </summary>
        public PdfPageCollection Pages
        {
            get { return this.pages; }
        }

        /// <summary>
        /// Gets the fonts collection of the document
        /// </summary>
        public PdfFontCollection Fonts
        {
            get { return this.fonts; }
        }

        /// <summary>
        /// Gets the templates collection of the document
        /// </summary>
        public PdfTemplateCollection Templates
        {
            get { return this.templates; }
        }

        /// <summary>
        /// Gets the bookmarks of the document
        /// </summary>
        public PdfBookmarksCollection Bookmarks
        {
            // A new PdfBookmarksCollection is built on every read, so repeated reads give separate
            // wrappers over the same document outline. Append relies on this to reach the native
            // collection of both documents.
            get
            {
                PdfBookmarksCollection result;
                try
                {
                    result = new PdfBookmarksCollection(this);
                }
                catch (Exception ex)
                {
                    throw new PdfDocumentException("An error occured while getting bookmarks: " + ex.Message);
                }

                return result;
            }
        }

        /// <summary>
        /// Gets or sets the pages margins of the document
        /// </summary>
        public PdfMargins Margins
        {
            get { return this.margins; }
            set
            {
                // Margins are fixed once the document is attached to a page. Otherwise the new
                // value is stored and its native margins are passed to SetPageSize. A null value
                // is stored first and then fails when nativeMargins is read.
                if (documentAttachedToPage)
                {
                    throw new PdfDocumentException("Margins could not be set while the document is attached to a page");
                }
                else
                {
                    this.margins = value;
                    this.pdfDocument.SetPageSize(this.margins.nativeMargins);
                }
            }
        }

        /// <summary>
        /// Stores margins without calling SetPageSize and without the attached-page check that the
        /// Margins setter performs.
        /// </summary>
        internal void SetMargins(PdfMargins margins)
        {
            this.margins = margins;
        }

        /// <summary>
        /// Gets or sets the log file name
        /// </summary>
        public string LFN
        {
            // Each new non-empty name adds a PrefixLoggerProvider to the current factory.
            // Assigning the current name again does nothing, and null or empty only clears the
            // stored name without removing providers.
            set
            {
                if (string.Equals(lfn, value))
                {
                    return;
                }
                lfn = value;

                if (!string.IsNullOrEmpty(lfn))
                {
                    loggerFactory.AddProvider(new PrefixLoggerProvider(lfn));
                }
            }
            get
            {
                return lfn;
            }
        }

        /// <summary>
        /// Gets or sets the header template of the pages
        /// </summary>
        public PdfTemplate Header
        {
            set
            {
                // While attached to a page the assignment is ignored without any error, unlike
                // Margins, which throws in the same state.
                if (!documentAttachedToPage)
                {
                    templates.Header = (PdfTemplate)value;
                }
            }
            get
            {
                // The document's current log file name is copied onto the template on every read,
                // so a header picks up an LFN set after the header was assigned.
                PdfTemplate header = templates.Header;

                if (header != null)
                {
                    header.LFN = LFN;
                }

                return header;
            }
        }

        /// <summary>
        /// Gets or sets the footer template of the pages
        /// </summary>
        public PdfTemplate Footer
        {
            set
            {
                // Ignored without error while attached to a page, matching the Header setter.
                if (!documentAttachedToPage)
                {
                    templates.Footer = (PdfTemplate)value;
                }
            }
            get
            {
                // Like Header, the current LFN is copied onto the footer each time it is read.
                PdfTemplate footer = templates.Footer;

                if (footer != null)
                {
                    footer.LFN = LFN;
                }

                return footer;
            }
        }

        /// <summary>
        /// Add a new template to the document
        /// </summary>
        /// <param name="width">Template width in document units</param>
        /// <param name="height">Template height in document units</param>
        /// <returns>New template object</returns>
        public PdfTemplate AddTemplate(float width, float height)
        {
            // The new template receives the log file name current at this moment. Later LFN
            // changes on the document are not copied to templates made here.
            PdfTemplate template = templates.Add(width, height);
            template.LFN = LFN;

            return template;
        }

        /// <summary>
        /// Add a new template to the document
        /// </summary>
        /// <param name="bounds">Template's rectangle</param>
        /// <returns>New template object</returns>
        public PdfTemplate AddTemplate(RectangleF bounds)
        {
            // Same as the width and height overload, with the size and position taken from the
            // rectangle.
            PdfTemplate template = templates.Add(bounds);
            template.LFN = LFN;

            return template;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Add a new page with the default settings
        /// </summary>
        /// <returns>A new page object</returns>
        public PdfPage AddPage()
        {
            // Uses the collection's default settings for size, margins and orientation.
            return pages.Add();
        }

        /// <summary>
        /// Add a new page with custom margins settings and the default pages orientation and size
        /// </summary>
        /// <param name="pageMargins">Custom margins settings</param>
        /// <returns>A new page object</returns>
        public PdfPage AddPage(PdfMargins pageMargins)
        {
            return pages.Add(pageMargins);
        }

        /// <summary>
        /// Add a new page with custom margins settings, custom size and the default pages 
        /// orientation
        /// </summary>
        /// <param name="pageSize">Custom page size</param>
        /// <param name="pageMargins">Pages margins</param>
        /// <returns>A new page object</returns>
        public PdfPage AddPage(PdfCustomPageSize pageSize, PdfMargins pageMargins)
        {
            return pages.Add(pageSize, pageMargins);
        }

        /// <summary>
        /// Add a new page with custom margins settings and the default page size, 
        /// but with a custom orientation
        /// </summary>
        /// <param name="pageSize">Custom page size</param>
        /// <param name="pageMargins">Pages margins</param>
        /// <param name="pageOrientation">Custom page orientation</param>
        /// <returns>A new page object</returns>
        public PdfPage AddPage(PdfCustomPageSize pageSize, PdfMargins pageMargins,
            PdfPageOrientation pageOrientation)
        {
            return pages.Add(pageSize, pageMargins, pageOrientation);
        }

        /// <summary>
        /// Add an existing page to the document
        /// </summary>
        /// <param name="pdfPage">Existing page to add</param>
        public void AddPage(PdfPage pdfPage)
        {
            // The page object is handed to the collection as is. Append uses this same call for
            // pages that belong to another document.
            pages.Add(pdfPage);
        }

        /// <summary>
        /// Insert a new page in a custom position
        /// </summary>
        /// <param name="index">The page position in pages order</param>
        /// <param name="pageSize">Custom page size</param>
        /// <param name="pageMargins">Pages margins</param>
        /// <param name="pageOrientation">Custom page orientation</param>
        /// <returns>A new page object</returns>
        public PdfPage InsertPage(int index, PdfCustomPageSize pageSize, PdfMargins pageMargins,
            PdfPageOrientation pageOrientation)
        {
            // The index is forwarded unchanged; range handling is left to the page collection.
            return pages.Insert(index, pageSize, pageMargins, pageOrientation);
        }

        /// <summary>
        /// Insert an existing page in a custom position
        /// </summary>
        /// <param name="pageIndex">The page position in pages order</param>
        /// <param name="pdfPage">The page to insert</param>
        public void InsertPage(int pageIndex, PdfPage pdfPage)
        {
            pages.Insert(pageIndex, pdfPage);
        }

        /// <summary>
        /// Append another document to this document - all pages and bookmarks
        /// from the source document will be copied to this one
        /// </summary>
        /// <param name="doc">The document to append</param>
        /// <exception cref="PdfDocumentException">If doc is null, append to self or to doc that is attached to the same stream</exception>
        public void Append(PdfDocument doc)
        {
            // doc cannot be null
            if (doc == null)
            {
                throw new PdfDocumentException("doc to append cannot be null");
            }

            // cannot append document to self or to another document that is attached to the same stream
            if (doc == this || doc.pdfDocument == this.pdfDocument)
            {
                throw new PdfDocumentException("cannot append document to self or to another document attached to the same stream");
            }

            // get the pages count before append
            int pagesCountBefore = this.Pages.Count;

            // append pages
            try
            {
                // Pages are added one by one in source order. With 3 pages here and 2 in doc, they
                // become indexes 3 and 4, and pagesCountBefore (3) marks where the imported range
                // starts.
                for (int i = 0; i < doc.Pages.Count; i++)
                {
                    PdfPage page = doc.Pages[i];
                    page.Rotation = page.Rotation;
                    this.Pages.Add(page);
                }
            }
            catch (Exception ex)
            {
                // A failure here aborts Append after some pages may already have been added, so
                // the page count can end up between the old and the full new count.
                throw new PdfDocumentException("An error occured appending pages to document: " + ex.Message);
            }

            // append bookmarks
            try
            {
                // Bookmark import and the three native merge steps below each sit in their own
                // empty catch, so a failure in one is ignored and the remaining steps still run.
                foreach (PdfBookmark bookmark in doc.Bookmarks)
                {
                    this.Bookmarks.pdfBookmarksCollection.AddItem(bookmark.bookmark);
                }
            }
            catch
            {
            }

            try
            {
                // Form fields of the source native document are imported after its pages have been
                // added here.
                this.pdfDocument.ImportFormFields(doc.pdfDocument);
            }
            catch
            {
            }

            try
            {
                // Imports the range just added: it starts at pagesCountBefore and spans the pages
                // appended, so in the example above start 3 and count 2.
                this.pdfDocument.ImportPageRange(doc.pdfDocument, pagesCountBefore, this.Pages.Count - pagesCountBefore);
            }
            catch
            {
            }

            try
            {
                this.pdfDocument.MergeDocument(doc.pdfDocument);
            }
            catch
            {
            }

            // The source native document is added to this document's sub-documents list outside
            // any try block, so a failure here does reach the caller, unwrapped.
            this.pdfDocument.GetSubDocuments().Add(doc.pdfDocument);
        }

        /// <summary>
        /// Remove a specified page from the document
        /// </summary>
        /// <param name="pdfPage">page to remove</param>
        public void RemovePage(PdfPage pdfPage)
        {
            // Removal by object; the collection decides how a page from another document is
            // handled.
            pages.Remove(pdfPage);
        }

        /// <summary>
        /// Remove a page at specified position
        /// </summary>
        /// <param name="index">The index of the page to remove</param>
        public void RemovePageAt(int index)
        {
            // The index is forwarded unchanged to the page collection.
            pages.RemoveAt(index);
        }

        /// <summary>
        /// Add a font to the document, based on a .NET framework font
        /// </summary>
        /// <param name="font">.NET framework font</param>
        /// <returns>A new font object</returns>
        public PdfFont AddFont(Font font)
        {
            // Embedding defaults to true for this overload.
            return fonts.Add(font, true);
        }

        /// <summary>
        /// Add a font to the document, based on a .NET framework font, specifying if the 
        /// font should be embedded to the document
        /// </summary>
        /// <param name="font">.NET framework font</param>
        /// <param name="embedFont">Embed font</param>
        /// <returns>A new font object</returns>
        public PdfFont AddFont(Font font, bool embedFont)
        {
            return fonts.Add(font, embedFont);
        }

        /// <summary>
        /// Add a TrueType font to the document, based on a TTF font file
        /// </summary>
        /// <param name="fontFileName">TrueType font file name</param>
        /// <returns>A new font object</returns>
        public PdfFont AddFont(string fontFileName)
        {
            // The file name is forwarded unchanged; loading and validating the TrueType file
            // happens in the font collection.
            return fonts.Add(fontFileName);
        }

        /// <summary>
        /// Add a standard font to the document
        /// </summary>
        /// <param name="stdFont">Standard font you want to add</param>
        /// <returns>A new font object</returns>
        public PdfFont AddFont(PdfStandardFont stdFont)
        {
            return fonts.Add(stdFont);
        }

        /// <summary>
        /// Add a standard CJK font to the document
        /// </summary>
        /// <param name="stdCJKFont">Standard CJK font you want to add</param>
        /// <returns>A new font object</returns>
        public PdfFont AddFont(PdfStandardCJKFont stdCJKFont)
        {
            return fonts.Add(stdCJKFont);
        }

        #endregion

        #region Static methods

        /// <summary>
        /// Get the number of pages of a PDF document
        /// </summary>
        /// <param name="fileName">Full file path of the PDF document</param>
        /// <returns>Number of pages in the PDF file</returns>
        public static int GetPagesCount(string fileName)
        {
            int pagesCount =0;
            // The file is opened read-only with FileShare.Read, so other readers are not blocked,
            // and the finally block closes it even when counting throws. A missing file throws
            // FileNotFoundException here, unwrapped, before the stream overload runs.
            Stream stream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
            try
            {
                pagesCount = GetPagesCount(stream);
            }
            finally
            {
                stream.Close();
            }

            return pagesCount;
        }

        /// <summary>
        /// Get the number of pages of a PDF document
        /// </summary>
        /// <param name="stream">Stream containing the PDF document</param>
        /// <returns>Number of pages in the PDF file</returns>
        public static int GetPagesCount(Stream stream)
        {
            int pagesCount = 0;
            try
            {
                // The count comes from Document2.GetPageCount without creating a PdfDocument or
                // any wrappers. Any failure is rethrown with the pages count prefix.
                pagesCount = Document2.GetPageCount(stream);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured while getting pages count: " + ex.Message);
            }

            return pagesCount;
        }

        #endregion

        #region Internal methods

        /// <summary>
        /// Builds a wrapper around an existing native document and marks it as attached to a page,
        /// which restricts several setters and skips the stamp on save.
        /// </summary>
        internal static PdfDocument FromNative(Document2 pdfDocument)
        {
            PdfDocument result = null;
            try
            {
                PdfDocument document = new PdfDocument(true);

                // The native document is swapped in and the flag set before Initialize runs, so
                // every wrapper is built around the given native document rather than any document
                // the constructor created.
                document.pdfDocument = pdfDocument;
                document.documentAttachedToPage = true;
                document.Initialize(true);

                result = document;
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured on PdfDocument creation: " + ex.Message);
            }

            return result;
        }

        internal void Initialize(bool forPage)
        {
            // Margins are read from the native page size before anything else, so they mirror
            // whatever the native document already holds.
            margins = new PdfMargins(pdfDocument.GetPageSize());

            // Every wrapper is created from scratch, so calling Initialize again drops any
            // collections and settings objects that were held before.
            pages = new PdfPageCollection(this);
            fonts = new PdfFontCollection(this);
            templates = new PdfTemplateCollection(this);

            docInfo = new PdfDocumentInformation(this);
            // The producer entry is set on every initialization, including for documents opened
            // from a file or stream.
            docInfo.SetProducer("SelectPdf");

            docSecurity = new PdfDocumentSecurity(this);

            viewerPreferences = new PdfViewerPreferences(this);
            documentOpenAction = new PdfDocumentOpenAction(this);

            // Logging is reset: the log file name is cleared and a new factory with no providers
            // is created, so nothing is logged until LFN or SetLoggerFactory adds one.
            lfn = null;
            loggerFactory = new LoggerFactory();
            logger = loggerFactory.CreateLogger<PdfDocument>();
        }

        internal void SetLoggerFactory(ILoggerFactory loggerFactory)
        {
            // A null factory is replaced by a new empty one. Providers added earlier through LFN
            // stay on the old factory, and later Save errors go to the new one.
            this.loggerFactory = loggerFactory ?? new LoggerFactory();
            this.logger = this.loggerFactory.CreateLogger<PdfDocument>();
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Close method, necessary if you want to close after you open with PdfDocument(Stream)
        /// constructor
        /// </summary>
        public void Close()
        {
            try
            {
                // Failures from Dispose3 are rethrown as PdfDocumentException with a closing
                // prefix.
                pdfDocument.Dispose3();
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured while closing the document: " + ex.Message);
            }
        }

        /// <summary>
        /// DetachStream method, necessary if you want to remove stream reference after you open with PdfDocument(Stream)
        /// constructor
        /// </summary>
        public void DetachStream()
        {
            // Wrappers made by FromNative return without clearing anything.
            if (documentAttachedToPage) return;

            try
            {
                pdfDocument.ClearStream();
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured while detaching stream: " + ex.Message);
            }
        }

        /// <summary>
        /// Decides whether the evaluation notice is drawn: it is shown unless a license key is set
        /// and validates to a kind other than Trial. A Limited license whose GetIssuedAt value is
        /// earlier than now throws HtmlToPdfException, which stops the save before anything is
        /// written.
        /// </summary>
        private void SetFreeTrialStamp()
        {
            if (documentAttachedToPage)
                return;

            bool showStamp = true;

            // check license key
            if (!string.IsNullOrEmpty(GlobalProperties.LicenseKey))
            {
                ReceiptRecord licenseKeyClass = VersionValidator.ValidateVersion(GlobalProperties.LicenseKey);
                if (licenseKeyClass.GetStatus() == LicenseType.Limited)
                {
                    if (DateTime.Now.CompareTo(licenseKeyClass.GetIssuedAt()) > 0)
                    {
                        throw new HtmlToPdfException("Your license expired! Please contact us at support@cyvovex.com");
                    }
                }

                if (licenseKeyClass.GetKind() != ProductType.Trial)
                {
                    showStamp = false;
                }
            }

            // Height and width are read from the last page every time, even when no stamp is drawn
            // afterwards.
            float height = pdfDocument.GetLastPage().GetHeight();
            float width = pdfDocument.GetLastPage().GetWidth();

            // When a stamp is shown, it is added as a new template on the native document, so
            // every Save call that shows it adds one more.
            if (showStamp)
            {
                // set stamp
                SetFreeTrialStamp(pdfDocument, "Created with a free evaluation version of SelectPdf", height, width);
            }
        }

        /// <summary>
        /// Draws stampText in red and centred on a new document template that is 80 units tall,
        /// spans maxWidth and has its top at half of maxHeight. For an 842 by 595 page that is the
        /// rectangle (0, 421, 595, 80), with the text drawn at x 10 and y 5.
        /// </summary>
        void SetFreeTrialStamp(Document2 pdfDocument, string stampText,
            float maxHeight, float maxWidth)
        {
            if (pdfDocument == null)
            {
                throw new ArgumentNullException("pdfDocument");
            }
            if (stampText == null)
            {
                throw new ArgumentNullException("stampText");
            }

            // itemsMargin gives the 10-unit horizontal inset and text x offset, and twice its
            // value, 20, is used in the second margins setting.
            int itemsMargin = 10;

            // get a new template
            LayoutItem2 stampItem = pdfDocument.GetTemplates().Add(new RectangleF(0, maxHeight / 2, maxWidth, 80));
            Font2 pdfFont = null;
            // A standard Helvetica Bold face is used only when the document has no conformance
            // level and GetEmbedsFiles is false. In every other case Arial 14 bold is added with
            // its embed flag set to true.
            if (pdfDocument.GetConformanceLevel() == PdfConformance2.None && !pdfDocument.GetEmbedsFiles())
            {
                pdfFont = pdfDocument.GetFontLibrary().Add(StandardFontFace.HelveticaBold);
            }
            else
            {
                pdfFont = pdfDocument.GetFontLibrary().Add(new Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Point), true);
            }
            // The size is set to 14 for both font branches, so the standard face matches the Arial
            // one.
            pdfFont.SetSize(14f);

            // Fixed size; only its width, 100, is used, as the third value of the second margins
            // setting.
            SizeF stampTextSize = new SizeF(100, 50);

            // text formatting
            RenderContext2 textFormatting = pdfDocument.CreateGraphicsState();
            textFormatting.Set(new Margins2(itemsMargin, itemsMargin, 0, 0));
            textFormatting.SetAlignment(HorizontalAlign2.Center);
            textFormatting.Set(new ColorValue(Color.Red));
            textFormatting.Set(new Margins2(itemsMargin * 2, 0, (int)stampTextSize.Width, 0));

            // draw text
            stampItem.GetRenderSurface().DrawText(itemsMargin, 5, maxWidth,
                                     pdfFont.GetHeight(), stampText, pdfFont,
                                      textFormatting);
        }

        /// <summary>
        /// Save the document into a file on disk
        /// </summary>
        /// <param name="fileName">Full file path of the PDF document</param>
        public void Save(string fileName)
        {
            // The stamp step runs before every save. The license check in it can throw before the
            // file is touched.
            SetFreeTrialStamp();

            try
            {
                // Failures are logged through the current logger and then rethrown with a saving
                // prefix.
                pdfDocument.Save(fileName);
            }
            catch (ThreadAbortException)
            {
            }
            catch (Exception ex)
            {
                logger.LogError(ex, "An error occured while saving the document");
                throw new PdfDocumentException("An error occured while saving the document: " + ex.Message);
            }
        }

        /// <summary>
        /// Save the document into a stream
        /// </summary>
        /// <param name="stream">Stream to write the PDF document into</param>
        public void Save(Stream stream)
        {
            SetFreeTrialStamp();

            try
            {
                // The caller's stream is written by SaveToStream; this method neither closes nor
                // rewinds it.
                pdfDocument.SaveToStream(stream);
            }
            catch (ThreadAbortException)
            {
            }
            catch (Exception ex)
            {
                logger.LogError(ex, "An error occured while saving the document");
                throw new PdfDocumentException("An error occured while saving the document: " + ex.Message);
            }
        }

        /// <summary>
        /// Save the document into an array of bytes
        /// </summary>
        /// <returns>A new array of bytes</returns>
        public byte[] Save()
        {
            SetFreeTrialStamp();

            byte[] byteArray = null;
            // The stream is a local buffer and is disposed in the finally block, whether the save
            // succeeds or fails.
            MemoryStream ms = new MemoryStream();

            try
            {
                pdfDocument.SaveToStream(ms);
                byteArray = new byte[ms.Length];
                // GetBuffer returns the whole internal buffer, which can be larger than the data
                // written, so only ms.Length bytes are copied. For example, 70000 bytes written
                // into a 131072-byte buffer yield a 70000-byte array.
                Array.Copy(ms.GetBuffer(), byteArray, byteArray.Length);
            }
            catch (ThreadAbortException)
            {
            }
            catch (Exception ex)
            {
                logger.LogError(ex, "An error occured while saving the document");
                throw new PdfDocumentException("An error occured while saving the document: " + ex.Message);
            }
            finally
            {
                ms.Dispose();
            }

            return byteArray;
        }

        /// <summary>
        /// Gets the Document Info object, which provides access to document information properies
        /// </summary>
        public PdfDocumentInformation DocumentInformation
        {
            get { return docInfo; }
        }

        /// <summary>
        /// Gets the Security object, which provides access to the document security settings and properies
        /// </summary>
        public PdfDocumentSecurity Security
        {
            get { return docSecurity; }
        }

        /// <summary>
        /// Gets the Viewer Preferences object, which provides access to the document viewer preferences settings
        /// </summary>
        public PdfViewerPreferences ViewerPreferences
        {
            get { return this.viewerPreferences; }
        }

        /// <summary>
        /// Gets the Document Open Action object, which provides access to document open action settings
        /// </summary>
        public PdfDocumentOpenAction OpenAction
        {
            get { return this.documentOpenAction; }
        }

        /// <summary>
        /// Gets/sets if the PDF document is tagged (it applies only to PDF/A-1a and PDF/A-2a)
        /// </summary>
        public bool Tagged
        {
            get { return pdfDocument.GetEmbedsFiles(); }
            set { pdfDocument.SetEmbedsFiles(value); }
        }

        /// <summary>
        /// Begin a tag (PDF tags)
        /// </summary>
        /// <param name="tagType">Specifies the type of tag</param>
        public void BeginTag(PdfTagType tagType)
        {
            // The tag type is converted to its tag name and passed to AppendContent. Each BeginTag
            // is closed by a matching EndTag, which calls FlushContent.
            pdfDocument.AppendContent(PdfEnumConverter.ToTagName(tagType));
        }

        /// <summary>
        /// End a tag (PDF tags)
        /// </summary>
        public void EndTag()
        {
            pdfDocument.FlushContent();
        }

        /// <summary>
        /// Gets/sets the natural language and locale for the document (PDF tags)
        /// </summary>
        public string Language
        {
            get { return pdfDocument.GetContentKeywords(); }
            set { pdfDocument.SetContentKeywords(value); }
        }

        /// <summary>
        /// Gets/sets the document title
        /// </summary>
        public string Title
        {
            get { return pdfDocument.GetContentTitle(); }
            set { pdfDocument.SetContentAuthor(value); }
        }

        /// <summary>
        /// Add a new bookmark (outline item) to the document 
        /// </summary>
        /// <param name="text">The bookmark text</param>
        /// <param name="destination">The bookmark destination</param>
        /// <returns>A new bookmark object</returns>
        public PdfBookmark AddBookmark(string text, PdfDestination destination)
        {
            NativeBookmark pdfBookmark;
            try
            {
                // destination is dereferenced inside the try, so a null destination comes out as
                // PdfDocumentException rather than NullReferenceException.
                pdfBookmark = pdfDocument.GetImageResources().AddItem(text, destination.pdfDestination);
                // The native item is wrapped together with this document, so the returned bookmark
                // stays tied to it.
                return PdfBookmark.Wrap(this, pdfBookmark);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured while adding bookmark: " + ex.Message);
            }
        }

        /// <summary>
        /// Add a child bookmark (outline item) to an existing bookmark
        /// </summary>
        /// <param name="text">The bookmark text</param>
        /// <param name="destination">The bookmark destination</param>
        /// <param name="parent">The parent bookmark</param>
        /// <returns>A new bookmark object</returns>
        public PdfBookmark AddBookmark(string text, PdfDestination destination, PdfBookmark parent)
        {
            // parent is checked outside the try, so this message reaches the caller unwrapped. A
            // null destination is still wrapped below.
            if (parent == null)
            {
                throw new PdfDocumentException("Parent bookmark cannot be null");
            }

            NativeBookmark pdfBookmark;
            try
            {
                // The new item is added to the children of the parent's native bookmark, so it
                // nests one level under parent.
                pdfBookmark = parent.bookmark.GetChildren().AddItem(text, destination.pdfDestination);
                return PdfBookmark.Wrap(this, pdfBookmark);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured while adding bookmark: " + ex.Message);
            }
        }

        /// <summary>
        /// Add an associated file to PDF document
        /// </summary>
        /// <param name="filePath">The file path of the file</param>
        /// <param name="relationship">The relationship between file and the PDF document</param>
        /// <param name="mimeType">MIME type of the file</param>
        /// <param name="description">Description of the file</param>
        public void AddAssociatedFile(string filePath, PdfAttachmentRelationship relationship,
            string mimeType, string description)
        {
            try
            {
                // The public relationship value is converted to the native one; the path, MIME
                // type and description are forwarded unchanged.
                pdfDocument.AddEmbeddedFile(filePath, PdfEnumConverter.ToLocalAttachmentRelationship(relationship), mimeType, description);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured while adding associated file: " + ex.Message);
            }
        }

        /// <summary>
        /// Add an associated file to PDF document
        /// </summary>
        /// <param name="stream">The stream with file content</param>
        /// <param name="fileName">file name</param>
        /// <param name="relationship">The relationship between file and the PDF document</param>
        /// <param name="mimeType">MIME type of the file</param>
        /// <param name="description">Description of the file</param>
        public void AddAssociatedFile(Stream stream, string fileName, PdfAttachmentRelationship relationship,
            string mimeType, string description)
        {
            try
            {
                // Same conversion as the path overload, with the file content and name taken from
                // the caller's stream instead of a path.
                pdfDocument.AddEmbeddedFileStream(stream, fileName, PdfEnumConverter.ToLocalAttachmentRelationship(relationship), mimeType, description);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured while adding associated file: " + ex.Message);
            }
        }

        /// <summary>
        /// Add an XMP Extension Schema to PDF document
        /// </summary>
        /// <param name="prefix">The prefix that will be used in XMP</param>
        /// <param name="namespaceUri">The namespace URI</param>
        /// <param name="schemaName">The schema name</param>
        /// <param name="properties">The properties</param>
        public void AddXmpExtensionSchema(string prefix, string namespaceUri, string schemaName,
            IDictionary<string, string> properties)
        {
            try
            {
                // Prefix, namespace, schema name and properties are forwarded unchanged. The
                // invoice methods call this with the properties they build.
                pdfDocument.AddMetadataEntry(prefix, namespaceUri, schemaName, properties);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException("An error occured while adding XMP extension: " + ex.Message);
            }
        }

        /// <summary>
        /// Add a ZUGFeRD/Factur-X XML invoice as an associated file and the identification metadata.
        /// For ZUGFeRD the XML must be named zugferd-invoice.xml. For this method the document must be PDF/A-3b.
        /// </summary>
        /// <param name="invoiceXml">The stream with invoice XML content</param>
        /// <param name="profile">The ZUGFeRD profile</param>
        /// <param name="relationship">The relationship between the XML file and the PDF document</param>
        public void AddZugferdInvoice(Stream invoiceXml, ZugferdProfile profile,
            PdfAttachmentRelationship relationship)
        {
            // Overloads without a schema default to FacturX10.
            AddZugferdInvoice(invoiceXml, profile, relationship, ZugferdSchema.FacturX10);
        }

        /// <summary>
        /// Add a ZUGFeRD/Factur-X XML invoice as an associated file and the identification metadata.
        /// </summary>
        /// <param name="invoiceXml">The stream with invoice XML content</param>
        /// <param name="profile">The ZUGFeRD profile</param>
        /// <param name="relationship">The relationship between the XML file and the PDF document</param>
        /// <param name="schema">The ZUGFeRD XMP schema used for identification metadata</param>
        public void AddZugferdInvoice(Stream invoiceXml, ZugferdProfile profile,
            PdfAttachmentRelationship relationship, ZugferdSchema schema)
        {
            if (invoiceXml == null)
            {
                throw new PdfDocumentException("Invoice XML stream cannot be null");
            }

            // Only the three PDF/A-3 levels are accepted. Any other level, including none, throws
            // before the stream is read.
            if (pdfDocument.GetConformanceLevel() != PdfConformance2.Pdf_A_3b &&
                pdfDocument.GetConformanceLevel() != PdfConformance2.Pdf_A_3u &&
                pdfDocument.GetConformanceLevel() != PdfConformance2.Pdf_A_3a)
            {
                throw new PdfDocumentException("ZUGFeRD/Factur-X invoice requires a PDF/A-3 document");
            }

            // The caller's stream is copied into memory in 8192-byte chunks, starting from its
            // current position, and the copy is rewound. The attachment therefore receives a
            // stream owned by this method, and the caller's stream is left at its end.
            MemoryStream xmlCopy = new MemoryStream();
            byte[] buffer = new byte[8192];
            int count;
            while ((count = invoiceXml.Read(buffer, 0, buffer.Length)) > 0)
            {
                xmlCopy.Write(buffer, 0, count);
            }
            xmlCopy.Position = 0;

            // The file name depends on the schema first: Zugferd20 always gives
            // zugferd-invoice.xml, while FacturX10 with the XRechnung profile gives xrechnung.xml.
            string fileName = GetZugferdFileName(profile, schema);
            AddAssociatedFile(xmlCopy, fileName, relationship, "text/xml",
                schema == ZugferdSchema.Zugferd20 ? "ZUGFeRD XML invoice" : "Factur-X XML invoice");

            Dictionary<string, string> zugferdProperties = new Dictionary<string, string>();
            zugferdProperties["rdf:about"] = "";
            string zfPrefix = schema == ZugferdSchema.Zugferd20 ? "zf" : "fx";
            // The metadata points at the same file name that was used for the attachment, so the
            // two always match.
            zugferdProperties[zfPrefix + ":DocumentFileName"] = fileName;
            zugferdProperties[zfPrefix + ":DocumentType"] = schema == ZugferdSchema.Zugferd20 ? "INVOICE" : "INVOICE";
            // The level text comes from the profile, for example En16931 gives EN 16931. An
            // unknown profile throws here, after the XML has already been attached.
            zugferdProperties[zfPrefix + ":ConformanceLevel"] = GetZugferdConformanceLevel(profile);

            // The prefix, namespace and schema name written to the metadata are chosen by schema.
            // Every schema other than Zugferd20 uses the Factur-X values.
            if (schema == ZugferdSchema.Zugferd20)
            {
                AddXmpExtensionSchema("zf", "urn:ferd:CrossIndustryDocument:invoice:1p0#",
                    "ZUGFeRD PDFA Extension Schema", zugferdProperties);
            }
            else
            {
                AddXmpExtensionSchema("fx", "urn:factur-x:pdfa:CrossIndustryDocument:invoice:1p0#",
                    "Factur-X PDFA Extension Schema", zugferdProperties);
            }
        }

        /// <summary>
        /// Add a ZUGFeRD/Factur-X XML invoice as an associated file and the identification metadata.
        /// </summary>
        /// <param name="invoiceXmlPath">The full path of the XML invoice file</param>
        /// <param name="profile">The ZUGFeRD profile</param>
        /// <param name="relationship">The relationship between the XML file and the PDF document</param>
        public void AddZugferdInvoice(string invoiceXmlPath, ZugferdProfile profile,
            PdfAttachmentRelationship relationship)
        {
            AddZugferdInvoice(invoiceXmlPath, profile, relationship, ZugferdSchema.FacturX10);
        }

        /// <summary>
        /// Add a ZUGFeRD/Factur-X XML invoice as an associated file and the identification metadata.
        /// </summary>
        /// <param name="invoiceXmlPath">The full path of the XML invoice file</param>
        /// <param name="profile">The ZUGFeRD profile</param>
        /// <param name="relationship">The relationship between the XML file and the PDF document</param>
        /// <param name="schema">The ZUGFeRD XMP schema used for identification metadata</param>
        public void AddZugferdInvoice(string invoiceXmlPath, ZugferdProfile profile,
            PdfAttachmentRelationship relationship, ZugferdSchema schema)
        {
            // Null or empty paths are rejected first, then missing files, each with its own
            // message.
            if (string.IsNullOrEmpty(invoiceXmlPath))
            {
                throw new PdfDocumentException("Invoice XML file path cannot be null or empty");
            }

            if (!File.Exists(invoiceXmlPath))
            {
                throw new PdfDocumentException("Invoice XML file not found: " + invoiceXmlPath);
            }

            // The using block closes the file once the stream overload has copied it into memory,
            // even if that overload throws.
            using (FileStream fs = File.OpenRead(invoiceXmlPath))
            {
                AddZugferdInvoice(fs, profile, relationship, schema);
            }
        }

        /// <summary>
        /// Picks the attachment file name from the schema first and the profile second. For a
        /// non-Zugferd20 schema, every profile except XRechnung gives factur-x.xml.
        /// </summary>
        private static string GetZugferdFileName(ZugferdProfile profile, ZugferdSchema schema)
        {
            if (schema == ZugferdSchema.Zugferd20)
            {
                return "zugferd-invoice.xml";
            }

            if (profile == ZugferdProfile.XRechnung)
            {
                return "xrechnung.xml";
            }

            return "factur-x.xml";
        }

        /// <summary>
        /// Maps each of the six known profiles to the level text written into the metadata. Any
        /// other value throws PdfDocumentException.
        /// </summary>
        private static string GetZugferdConformanceLevel(ZugferdProfile profile)
        {
            switch (profile)
            {
                case ZugferdProfile.Minimum:
                    return "MINIMUM";
                case ZugferdProfile.BasicWL:
                    return "BASIC WL";
                case ZugferdProfile.Basic:
                    return "BASIC";
                case ZugferdProfile.En16931:
                    return "EN 16931";
                case ZugferdProfile.Extended:
                    return "EXTENDED";
                case ZugferdProfile.XRechnung:
                    return "XRECHNUNG";
                default:
                    throw new PdfDocumentException("Unknown ZUGFeRD profile");
            }
        }

        /// <summary>
        /// Gets/sets the PDF compression level (default is Normal)
        /// </summary>
        public PdfCompressionLevel CompressionLevel
        {
            // Reads the native level and converts it to the public enum on every access.
            get { return PdfEnumConverter.ToPdfCompressionLevel(pdfDocument.GetCompressionLevel()); }
            set
            {
                // Ignored without error while attached to a page.
                if (!documentAttachedToPage)
                {
                    pdfDocument.SetCompressionLevel(PdfEnumConverter.ToLocalCompressionLevel(value));
                }
            }
        }

        /// <summary>
        /// Gets/sets if JPEG compression is enabled (it applies only to PDF/A-1a and PDF/A-2a documents)
        /// </summary>
        public bool JpegCompressionEnabled
        {
            get { return pdfDocument.GetIsClosed(); }
            set
            {
                // Ignored without error while attached to a page, like the other compression
                // setters.
                if (!documentAttachedToPage)
                {
                    pdfDocument.SetIsClosed(value);
                }
            }
        }

        /// <summary>
        /// Gets/sets the JPEG compression level used for IMG elements (it applies only to PDF/A-1a and PDF/A-2a documents)
        /// (minimum value is 0 - max compression and 100 - max quality)
        /// </summary>
        public int JpegCompressionLevel
        {
            get { return pdfDocument.GetPageIndex(); }
            set
            {
                if (!documentAttachedToPage)
                {
                    // Values are clamped to the range 0 to 100 instead of being rejected: -5
                    // stores 0 and 150 stores 100.
                    if (value < 0)
                    {
                        value = 0;
                    }
                    if (value > 100)
                    {
                        value = 100;
                    }
                    pdfDocument.SetPageIndex(value);
                }
            }
        }
        #endregion
    }
}
