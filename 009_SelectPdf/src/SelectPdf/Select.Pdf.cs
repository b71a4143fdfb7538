/*
 * Holds plain settings objects, a conversion result and a few page elements that hand their work
 * to a native rendering layer. The option classes for proxy, viewer and login store whatever they
 * are given, with no checks; their defaults come from field initializers. The result object is
 * filled once through its internal constructor and is mostly read-only afterwards. The action
 * classes and the two elements each wrap a native handle or native call, and turn any failure into
 * a PdfDocumentException whose text comes from MessageCatalog. Render on an element takes a canvas
 * and returns the page index and rectangle it affected. Every backing field is marked
 * DebuggerBrowsable Never, so debuggers show only the public properties.
 */
using System;
using System.Diagnostics;
using System.Drawing;

namespace SelectPdf
{
    /// <summary>
    /// Plain holder of proxy settings: each property reads or writes its field directly, so null
    /// strings, a zero or negative port and any enum value are kept as given.
    /// </summary>
    public class HtmlToPdfProxyOptions
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string hostName;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string password;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int portNumber;
        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private NetworkProxyType type = NetworkProxyType.None;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string username;
        
        /// <summary>
        /// Leaves the strings null and the port at 0; callers set only the values they need.
        /// </summary>
        public HtmlToPdfProxyOptions()
        {
        }
        public string HostName
        {
            get
            {
                return hostName;
            }
            set
            {
                hostName = value;
            }
        }
        public string Password
        {
            get
            {
                return password;
            }
            set
            {
                password = value;
            }
        }
        public int PortNumber
        {
            get
            {
                return portNumber;
            }
            set
            {
                portNumber = value;
            }
        }
        public NetworkProxyType Type
        {
            get
            {
                return type;
            }
            set
            {
                type = value;
            }
        }
        public string Username
        {
            get
            {
                return username;
            }
            set
            {
                username = value;
            }
        }
    }
    /// <summary>
    /// Snapshot of one conversion, built only by the internal constructor; only PdfPageLastIndex
    /// and PdfPageLastRectangle can be changed afterwards.
    /// </summary>
    public class HtmlToPdfResult
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int pdfPageCount = -1;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SizeF webPageSize = SizeF.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SizeF webViewSize = SizeF.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SizeF pdfPageSize = SizeF.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float pdfPageScaleFactor = 1f;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int pdfPageLastIndex = -1;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private RectangleF pdfPageLastRectangle = RectangleF.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private RectangleF[] pdfPagesRectangles;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string consoleLog = string.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private WebPageInformation webPageInformation;
        
        /// <summary>
        /// Stores each argument as is. The rectangles array is kept by reference, not copied, and a
        /// null console log replaces the string.Empty default.
        /// </summary>
        internal HtmlToPdfResult(int pdfPageCount, SizeF webPageSize, SizeF webViewSize, SizeF pdfPageSize, float pdfPageScaleFactor, int pdfPageLastIndex, RectangleF pdfPageLastRectangle, RectangleF[] pdfPagesRectangles, WebPageInformation webPageInformation, string consoleLog)
        {
            this.pdfPageCount = pdfPageCount;
            this.webPageSize = webPageSize;
            this.webViewSize = webViewSize;
            this.pdfPageScaleFactor = pdfPageScaleFactor;
            this.pdfPageSize = pdfPageSize;
            this.pdfPageLastIndex = pdfPageLastIndex;
            this.pdfPageLastRectangle = pdfPageLastRectangle;
            this.pdfPagesRectangles = pdfPagesRectangles;
            this.webPageInformation = webPageInformation;
            this.consoleLog = consoleLog;
        }
        public int PdfPageCount
        {
            get
            {
                return pdfPageCount;
            }
        }
        public SizeF WebPageSize
        {
            get
            {
                return webPageSize;
            }
        }
        public SizeF PdfPageSize
        {
            get
            {
                return pdfPageSize;
            }
        }
        public float PdfPageScaleFactor
        {
            get
            {
                return pdfPageScaleFactor;
            }
        }
        /// <summary>
        /// Settable, so code that continues drawing after a conversion can update where the last
        /// content ended.
        /// </summary>
        public int PdfPageLastIndex
        {
            get
            {
                return pdfPageLastIndex;
            }
            set
            {
                pdfPageLastIndex = value;
            }
        }
        /// <summary>
        /// Paired with PdfPageLastIndex; the two should describe the same page when either is
        /// changed.
        /// </summary>
        public RectangleF PdfPageLastRectangle
        {
            get
            {
                return pdfPageLastRectangle;
            }
            set
            {
                pdfPageLastRectangle = value;
            }
        }
        /// <summary>
        /// Returns the stored array itself, so changes made through it by a caller are seen by
        /// every later reader of this result.
        /// </summary>
        public RectangleF[] PdfPagesRectangles
        {
            get
            {
                return pdfPagesRectangles;
            }
        }
        /// <summary>
        /// Never returns null: if the constructor got null, the first read creates an empty
        /// WebPageInformation and caches it, so later reads return that same instance.
        /// </summary>
        public WebPageInformation WebPageInformation
        {
            get
            {
                if (webPageInformation == null)
                {
                    webPageInformation = new WebPageInformation();
                }
                return webPageInformation;
            }
        }
        /// <summary>
        /// May be null when the constructor was given null.
        /// </summary>
        public string ConsoleLog
        {
            get
            {
                return consoleLog;
            }
        }
    }
    /// <summary>
    /// Reader display settings; the bool flags default to false, PageLayout defaults to OneColumn
    /// and the other enums start at their zero value.
    /// </summary>
    public class HtmlToPdfViewerPreferences
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool hideToolbar;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool hideMenuBar;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool hideWindowUI;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool fitWindow;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool centerWindow;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool displayDocTitle;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfViewerFullScreenExitMode nonFullScreenPageMode;
        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfViewerPageLayout pageLayout = PdfViewerPageLayout.OneColumn;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfViewerTextOrder textOrder;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfViewerPageMode pageMode;
        
        public HtmlToPdfViewerPreferences()
        {
        }
        public bool HideToolbar
        {
            get
            {
                return hideToolbar;
            }
            set
            {
                hideToolbar = value;
            }
        }
        public bool HideMenuBar
        {
            get
            {
                return hideMenuBar;
            }
            set
            {
                hideMenuBar = value;
            }
        }
        public bool HideWindowUI
        {
            get
            {
                return hideWindowUI;
            }
            set
            {
                hideWindowUI = value;
            }
        }
        public bool FitWindow
        {
            get
            {
                return fitWindow;
            }
            set
            {
                fitWindow = value;
            }
        }
        public bool CenterWindow
        {
            get
            {
                return centerWindow;
            }
            set
            {
                centerWindow = value;
            }
        }
        public bool DisplayDocTitle
        {
            get
            {
                return displayDocTitle;
            }
            set
            {
                displayDocTitle = value;
            }
        }
        public PdfViewerFullScreenExitMode NonFullScreenPageMode
        {
            get
            {
                return nonFullScreenPageMode;
            }
            set
            {
                nonFullScreenPageMode = value;
            }
        }
        public PdfViewerPageMode PageMode
        {
            get
            {
                return pageMode;
            }
            set
            {
                pageMode = value;
            }
        }
        public PdfViewerPageLayout PageLayout
        {
            get
            {
                return pageLayout;
            }
            set
            {
                pageLayout = value;
            }
        }
    }
    /// <summary>
    /// Holds the values for a login step: the page, the selectors of the user name field, the
    /// password field and the submit button, plus the credentials. Nothing is checked here, so a
    /// null selector or password is stored as is.
    /// </summary>
    public class LoginOptions
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string loginPage;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string usernameFieldSelector;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string passwordFieldSelector;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string submitButtonSelector;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string username;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string password;
        /// <summary>
        /// Both delays start at 20 and accept any int, including zero or negative values; no limit
        /// is applied here.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int delayBefore = 20;
        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private int delayAfter = 20;
        
        public LoginOptions()
        {
        }
        public string LoginPage
        {
            get
            {
                return loginPage;
            }
            set
            {
                loginPage = value;
            }
        }
        public string UsernameFieldSelector
        {
            get
            {
                return usernameFieldSelector;
            }
            set
            {
                usernameFieldSelector = value;
            }
        }
        public string PasswordFieldSelector
        {
            get
            {
                return passwordFieldSelector;
            }
            set
            {
                passwordFieldSelector = value;
            }
        }
        public string SubmitButtonSelector
        {
            get
            {
                return submitButtonSelector;
            }
            set
            {
                submitButtonSelector = value;
            }
        }
        public string Username
        {
            get
            {
                return username;
            }
            set
            {
                username = value;
            }
        }
        public string Password
        {
            get
            {
                return password;
            }
            set
            {
                password = value;
            }
        }
        public int DelayBefore
        {
            get
            {
                return delayBefore;
            }
            set
            {
                delayBefore = value;
            }
        }
        public int DelayAfter
        {
            get
            {
                return delayAfter;
            }
            set
            {
                delayAfter = value;
            }
        }
    }
    public partial class PdfActionGoTo : PdfAction
    {
        /// <summary>
        /// Native action handle; every property of this class reads or writes through it, with
        /// nothing cached on the managed side.
        /// </summary>
        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        internal ITypedItem nativeAction;
        /// <summary>
        /// Remembered from the destination's page so the Destination getter can rebuild a
        /// PdfDestination tied to that document.
        /// </summary>
        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfDocument document;
        /// <summary>
        /// A null destination fails before any native call. Any exception from CreateGoToAction is
        /// replaced by a PdfDocumentException and the original error is dropped. The document is
        /// stored only after the native action exists.
        /// </summary>
        public PdfActionGoTo(PdfDestination destination)
        {
            if (destination == null)
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75918056));
            }
            try
            {
                nativeAction = PdfRenderContext.CreateGoToAction(destination.NativeDestination);
            }

            catch
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75918027));
            }

            document = destination.Page.Document;
        }
        /// <summary>
        /// Each read builds a new PdfDestination from the native item, so two reads return
        /// different wrapper objects for the same target.
        /// </summary>
        public PdfDestination Destination
        {
            get
            {
                try
                {
                    return PdfDestination.CreateFromNative(document, nativeAction.GetItemType());
                }

                catch
                {
                    throw new PdfDocumentException(MessageCatalog.Decode(-75918622));
                }
            }
            // Rejects null with the same catalog message as the constructor, then updates the
            // native action in place. The document field is not changed here.
            set
            {
                if (value == null)
                {
                    throw new PdfDocumentException(MessageCatalog.Decode(-75918056));
                }
                try
                {
                    nativeAction.SetItemType(value.NativeDestination);
                }

                catch
                {
                    throw new PdfDocumentException(MessageCatalog.Decode(-75918704));
                }
            }
        }
        /// <summary>
        /// Wraps a native action that already exists instead of creating one through
        /// PdfRenderContext; the document field is not set on this path.
        /// </summary>
        internal static PdfActionGoTo CreateFromNative(ITypedItem nativeAction)
        {
            PdfActionGoTo action = new PdfActionGoTo();
            action.nativeAction = nativeAction;
            return action;
        }
    }
    public partial class PdfActionJavaScript : PdfAction
    {
        /// <summary>
        /// Native handle whose identifier holds the script text.
        /// </summary>
        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        internal IIdentifiedItem nativeAction;
        /// <summary>
        /// Only null is rejected; an empty string passes the check and goes on to native creation.
        /// </summary>
        public PdfActionJavaScript(string javaScript)
        {
            if (javaScript == null)
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75918778));
            }
            try
            {
                nativeAction = PdfRenderContext.CreateJavaScriptAction(javaScript);
            }

            catch
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75918725));
            }
        }
        /// <summary>
        /// Reads and writes the script directly on the native handle. The setter does not check for
        /// null; whatever the native call throws becomes a PdfDocumentException.
        /// </summary>
        public string JavaScript
        {
            get
            {
                try
                {
                    return nativeAction.GetIdentifier();
                }

                catch
                {
                    throw new PdfDocumentException(MessageCatalog.Decode(-75918827));
                }
            }
            set
            {
                try
                {
                    nativeAction.SetIdentifier(value);
                }

                catch
                {
                    throw new PdfDocumentException(MessageCatalog.Decode(-75918400));
                }
            }
        }
        /// <summary>
        /// Same wrapping pattern as the go-to action: the given handle is adopted as is, with no
        /// native creation.
        /// </summary>
        internal static PdfActionJavaScript CreateFromNative(IIdentifiedItem nativeAction)
        {
            PdfActionJavaScript action = new PdfActionJavaScript();
            action.nativeAction = nativeAction;
            return action;
        }
    }
    /// <summary>
    /// Note annotation placed on a page. Its settings stay in fields until Render, so changing them
    /// after rendering does not alter an annotation that has already been added.
    /// </summary>
    public class PdfAnnotationElement : PdfPageElement
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private RectangleF rectangle;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string text;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool open;
        /// <summary>
        /// Starts at the enum's zero value unless Icon is set.
        /// </summary>
        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfAnnotationIcon icon;
        
        public PdfAnnotationElement(RectangleF rectangle, string text)
        {
            this.rectangle = rectangle;
            this.text = text;
        }
        public RectangleF Rectangle
        {
            get
            {
                return rectangle;
            }
            set
            {
                rectangle = value;
            }
        }
        public string Text
        {
            get
            {
                return text;
            }
            set
            {
                text = value;
            }
        }
        public bool Open
        {
            get
            {
                return open;
            }
            set
            {
                open = value;
            }
        }
        public PdfAnnotationIcon Icon
        {
            get
            {
                return icon;
            }
            set
            {
                icon = value;
            }
        }
        /// <summary>
        /// Always reports true, regardless of the annotation's settings.
        /// </summary>
        [global::System.Runtime.CompilerServices.SpecialName]
        internal override bool IsFlattened()
        {
            return true;
        }
        /// <summary>
        /// Needs a PdfPage, because it uses the page's document and native page; a null canvas or
        /// any other canvas type fails before anything is added.
        /// </summary>
        internal override PdfRenderingResult Render(PdfCanvas canvas)
        {
            if (canvas == null)
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75918337));
            }

            if (!(canvas is PdfPage))
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75918435));
            }

            PdfPage page = canvas as PdfPage;
            PdfDocument document = page.Document;
            IStyled annotation = null;
            // A native failure is rethrown with the catalog message formatted around the inner
            // exception's text.
            try
            {
                annotation = document.NativeDocument.AddImageNamed(page.NativePage, rectangle, text);
            }

            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75918414), ex.Message));
            }

            // Open and the converted icon are applied after creation and outside the try block, so
            // failures here reach the caller without the catalog wrapping.
            annotation.SetOpen(open);
            annotation.SetIcon(PdfAlignmentConverter.ToLocalAnnotationIcon(icon));
            // In a tagged document the annotation also gets a label: the tag name comes from
            // TagType when it is set, otherwise from a catalog default. Alternate text falls back
            // to the note text, so with AlternateText "" and text "See totals" the label text is
            // "See totals".
            if (document.Tagged)
            {
                string tagName = TagType.HasValue ? PdfAlignmentConverter.ToTagName(TagType.Value) : MessageCatalog.Decode(-75573006);
                string alternateText = string.IsNullOrEmpty(AlternateText) ? text : AlternateText;
                document.NativeDocument.WriteLabel(page.NativePage, annotation, tagName, alternateText);
            }

            // Reports the page's index and the rectangle exactly as stored; it is not an area
            // measured from the output.
            return new PdfRenderingResult(page.PageIndex, rectangle);
        }
    }
    /// <summary>
    /// Curve given by four points, stored as eight coordinates and passed to the graphics call in
    /// the same x1, y1 to x4, y4 order.
    /// </summary>
    public class PdfBezierCurveElement : PdfElement
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float x1;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float y1;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float x2;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float y2;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float x3;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float y3;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float x4;
        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private float y4;
        
        /// <summary>
        /// Fields are assigned in a different order from the parameters, but each value goes to the
        /// field with the same name. No range or finiteness checks are made.
        /// </summary>
        public PdfBezierCurveElement(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4)
        {
            this.x1 = x1;
            this.x2 = x2;
            this.x3 = x3;
            this.x4 = x4;
            this.y1 = y1;
            this.y2 = y2;
            this.y3 = y3;
            this.y4 = y4;
        }
        /// <summary>
        /// Prepares the canvas graphics, draws with cropping break mode and an empty clip
        /// rectangle, then reads the resulting page index and bounds back from the draw options.
        /// </summary>
        internal override PdfRenderingResult Render(PdfCanvas canvas)
        {
            PdfGraphics graphics = canvas.Graphics;
            TextDrawOptions options = DrawOptions;
            // Runs before the draw call so the graphics state is set up when the curve is drawn.
            PrepareGraphics(graphics);
            // Sets cropping on the options object taken from DrawOptions before that object is
            // passed to the draw call.
            options.SetBreakMode(TextBreakMode.Cropping);
            RectangleF bounds = RectangleF.Empty;
            try
            {
                // Any exception from the native draw is rethrown as a PdfDocumentException whose
                // message includes the inner exception's text.
                graphics.DrawQuadStyledClipped(x1, y1, x2, y2, x3, y3, x4, y4, options, RectangleF.Empty);
            }

            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75918494), ex.Message));
            }

            // Read only after drawing, because the options object reports the last page and
            // rectangle of that draw call; the Empty value set on bounds above is always replaced
            // here.
            int pageIndex = options.GetLastPageIndex();
            bounds = options.GetLastRectangle();
            return new PdfRenderingResult(pageIndex, bounds);
        }
    }
}
