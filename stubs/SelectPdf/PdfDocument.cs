// Stand-in for SelectPdf's PDF document model (documents, pages, page sizes and margins,
// document information, viewer preferences, bookmarks), kept in a PDFsharp document.
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using PdfSharp.Drawing;
using PdfSharp.Pdf.IO;
using Sharp = PdfSharp.Pdf;

namespace SelectPdf
{
    public class PdfDocument
    {
        internal Sharp.PdfDocument Pdf;
        internal PdfSecurityOptions Security;
        internal string OwnerPassword;
        readonly List<PdfTemplate> templates = new List<PdfTemplate>();
        readonly Dictionary<int, PdfPage> pages = new Dictionary<int, PdfPage>();
        readonly List<(Sharp.PdfOutline Outline, PdfDestination Destination)> pendingBookmarks = new List<(Sharp.PdfOutline, PdfDestination)>();

        public PdfDocument() => Pdf = new Sharp.PdfDocument();

        public PdfDocument(string fileName) : this(fileName, null)
        {
        }

        public PdfDocument(string fileName, string password) : this(File.ReadAllBytes(fileName), password)
        {
        }

        internal PdfDocument(byte[] bytes, string password)
        {
            try
            {
                Pdf = string.IsNullOrEmpty(password) ? PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Modify) : PdfReader.Open(new MemoryStream(bytes), password, PdfDocumentOpenMode.Modify);
            }
            catch (PdfReaderException) when (!string.IsNullOrEmpty(password))
            {
                // A user (open) password allows reading only: the pages are taken into a new document.
                var source = PdfReader.Open(new MemoryStream(bytes), password, PdfDocumentOpenMode.Import);
                Pdf = new Sharp.PdfDocument();
                foreach (var page in source.Pages)
                    Pdf.AddPage(page);
            }
        }

        public PdfPageCollection Pages => new PdfPageCollection(this);

        public PdfBookmarksCollection Bookmarks => new PdfBookmarksCollection(Pdf.Outlines);

        public PdfDocumentInformation DocumentInformation => new PdfDocumentInformation(Pdf.Info);

        public PdfViewerPreferences ViewerPreferences => new PdfViewerPreferences(Pdf);

        internal PdfPage Page(int index)
        {
            if (!pages.TryGetValue(index, out var wrapper))
                pages[index] = wrapper = new PdfPage(this, index, new PdfMargins(0));
            return wrapper;
        }

        public PdfPage AddPage() => AddPage(PdfCustomPageSize.A4, new PdfMargins(0), PdfPageOrientation.Portrait);

        public PdfPage AddPage(PdfCustomPageSize pageSize, PdfMargins pageMargins, PdfPageOrientation pageOrientation)
        {
            var page = Pdf.AddPage();
            var landscape = pageOrientation == PdfPageOrientation.Landscape;
            page.Width = XUnit.FromPoint(landscape ? pageSize.Height : pageSize.Width);
            page.Height = XUnit.FromPoint(landscape ? pageSize.Width : pageSize.Height);
            return pages[Pdf.PageCount - 1] = new PdfPage(this, Pdf.PageCount - 1, pageMargins);
        }

        /// <summary>Adds a copy of a page of another document.</summary>
        public void AddPage(PdfPage pdfPage) => Pdf.AddPage(pdfPage.Document.OpenForImport().Pages[pdfPage.Index]);

        public PdfFont AddFont(PdfStandardFont stdFont) => PdfFont.FromStandard(stdFont);

        /// <summary>A template whose bounds are taken from the top-left corner of each page's client area.</summary>
        public PdfTemplate AddTemplate(RectangleF bounds)
        {
            var template = new PdfTemplate(bounds);
            templates.Add(template);
            return template;
        }

        public PdfTemplate AddTemplate(float width, float height) => AddTemplate(new RectangleF(0, 0, width, height));

        public PdfBookmark AddBookmark(string text, PdfDestination destination) => AddBookmark(text, destination, null);

        /// <summary>
        /// A destination on a page of another document is kept until that document is appended,
        /// then points at the appended copy of the page.
        /// </summary>
        public PdfBookmark AddBookmark(string text, PdfDestination destination, PdfBookmark parent)
        {
            var outline = new Sharp.PdfOutline { Title = text };
            (parent?.Outline.Outlines ?? Pdf.Outlines).Add(outline);
            if (destination.Page.Document == this)
                outline.DestinationPage = destination.Page.Page;
            else
                pendingBookmarks.Add((outline, destination));
            return new PdfBookmark(outline);
        }

        /// <summary>Adds copies of all pages of doc after the pages of this document.</summary>
        public void Append(PdfDocument doc)
        {
            var first = Pdf.PageCount;
            foreach (var page in doc.OpenForImport().Pages)
                Pdf.AddPage(page);
            foreach (var (outline, destination) in pendingBookmarks.ToArray())
                if (destination.Page.Document == doc)
                {
                    outline.DestinationPage = Pdf.Pages[first + destination.Page.Index];
                    pendingBookmarks.Remove((outline, destination));
                }
        }

        /// <summary>The document as it stands (templates drawn), reopened so that its pages can be copied.</summary>
        internal Sharp.PdfDocument OpenForImport() => PdfReader.Open(new MemoryStream(Write(false)), PdfDocumentOpenMode.Import);

        /// <summary>The document as it stands, with templates drawn and, when asked, its permissions applied.</summary>
        internal byte[] Write(bool protect)
        {
            DrawTemplates();
            if (protect && Security != null)
                OwnerPassword = PdfSecurityManager.Protect(Pdf, null, null, Security.CanAssembleDocument, Security.CanCopyContent, Security.CanEditAnnotations, Security.CanEditContent, Security.CanFillFormFields, Security.CanPrint, Security.CanPrint);
            var stream = new MemoryStream();
            Pdf.Save(stream, false);
            var bytes = stream.ToArray();
            // PDFsharp saves a document only once: the saved bytes are opened again, so the document stays in use.
            Pdf = OwnerPassword == null ? PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Modify) : PdfReader.Open(new MemoryStream(bytes), OwnerPassword, PdfDocumentOpenMode.Modify);
            OwnerPassword = null;
            return bytes;
        }

        void DrawTemplates()
        {
            var count = Pdf.PageCount;
            foreach (var template in templates)
                for (var i = 0; i < count; i++)
                {
                    var page = Page(i);
                    var area = new RectangleF(page.Margins.Left + template.Bounds.X, page.Margins.Top + template.Bounds.Y, template.Bounds.Width, template.Bounds.Height);
                    using (var graphics = XGraphics.FromPdfPage(page.Page, template.Background ? XGraphicsPdfPageOptions.Prepend : XGraphicsPdfPageOptions.Append))
                        foreach (var element in template.Elements)
                            element.Draw(graphics, area, i + 1, count);
                }
            // Drawn into the pages now, so a later save does not draw them again.
            templates.Clear();
        }

        public void Save(string fileName) => File.WriteAllBytes(fileName, Save());

        public byte[] Save() => Write(true);

        public void Close() => Pdf.Dispose();
    }

    public class PdfPageCollection
    {
        readonly PdfDocument document;

        internal PdfPageCollection(PdfDocument document) => this.document = document;

        public int Count => document.Pdf.PageCount;

        public PdfPage this[int index] => document.Page(index);
    }

    public class PdfPage
    {
        internal readonly PdfDocument Document;
        internal readonly int Index;
        internal readonly PdfMargins Margins;

        internal PdfPage(PdfDocument document, int index, PdfMargins margins)
        {
            Document = document;
            Index = index;
            Margins = margins;
        }

        internal Sharp.PdfPage Page => Document.Pdf.Pages[Index];

        /// <summary>The page inside its margins, at (0, 0).</summary>
        public RectangleF ClientRectangle => new RectangleF(0, 0, (float)Page.Width.Point - Margins.Left - Margins.Right, (float)Page.Height.Point - Margins.Top - Margins.Bottom);

        public void Add(PdfPageElement element)
        {
            using (var graphics = XGraphics.FromPdfPage(Page, XGraphicsPdfPageOptions.Append))
                element.Draw(graphics, new RectangleF(Margins.Left, Margins.Top, ClientRectangle.Width, ClientRectangle.Height), Index + 1, Document.Pdf.PageCount);
        }
    }

    /// <summary>A page size in points (1/72 inch), portrait.</summary>
    public class PdfCustomPageSize
    {
        public static readonly PdfCustomPageSize A3 = new PdfCustomPageSize(842, 1190);
        public static readonly PdfCustomPageSize A4 = new PdfCustomPageSize(595, 842);
        public static readonly PdfCustomPageSize A5 = new PdfCustomPageSize(421, 595);
        public static readonly PdfCustomPageSize B4 = new PdfCustomPageSize(709, 1002);
        public static readonly PdfCustomPageSize B5 = new PdfCustomPageSize(501, 709);
        public static readonly PdfCustomPageSize Letter = new PdfCustomPageSize(612, 792);
        public static readonly PdfCustomPageSize Letter11x17 = new PdfCustomPageSize(792, 1224);
        public static readonly PdfCustomPageSize Ledger = new PdfCustomPageSize(1224, 792);
        public static readonly PdfCustomPageSize Legal = new PdfCustomPageSize(612, 1008);
        public static readonly PdfCustomPageSize Note = new PdfCustomPageSize(540, 720);

        internal PdfCustomPageSize(float width, float height)
        {
            Width = width;
            Height = height;
        }

        public float Width { get; }
        public float Height { get; }
    }

    /// <summary>Page margins in points.</summary>
    public class PdfMargins
    {
        internal readonly float Left, Right, Top, Bottom;

        public PdfMargins(float allMargins) => Left = Right = Top = Bottom = allMargins;
    }

    public class PdfDocumentInformation
    {
        readonly Sharp.PdfDocumentInformation info;

        internal PdfDocumentInformation(Sharp.PdfDocumentInformation info) => this.info = info;

        public string Title { get => info.Title; set => info.Title = value; }
        public string Author { get => info.Author; set => info.Author = value; }
        public string Subject { get => info.Subject; set => info.Subject = value; }
        public string Keywords { get => info.Keywords; set => info.Keywords = value; }
        public System.DateTime CreationDate { get => info.CreationDate; set => info.CreationDate = value; }
    }

    public class PdfViewerPreferences
    {
        readonly Sharp.PdfDocument pdf;

        internal PdfViewerPreferences(Sharp.PdfDocument pdf) => this.pdf = pdf;

        public PdfViewerPageMode PageMode
        {
            get => pdf.PageMode == Sharp.PdfPageMode.UseOutlines ? PdfViewerPageMode.UseOutlines : PdfViewerPageMode.UseNone;
            set => pdf.PageMode = value == PdfViewerPageMode.UseOutlines ? Sharp.PdfPageMode.UseOutlines : Sharp.PdfPageMode.UseNone;
        }
    }

    public class PdfDestination
    {
        internal readonly PdfPage Page;

        /// <summary>The location is not kept: the bookmark opens the top of the page, which is where the callers point.</summary>
        public PdfDestination(PdfPage page, PointF location) => Page = page;
    }

    public class PdfBookmark
    {
        internal readonly Sharp.PdfOutline Outline;

        internal PdfBookmark(Sharp.PdfOutline outline) => Outline = outline;
    }

    public class PdfBookmarksCollection
    {
        readonly Sharp.PdfOutlineCollection outlines;

        internal PdfBookmarksCollection(Sharp.PdfOutlineCollection outlines) => this.outlines = outlines;

        public int Count => outlines.Count;

        public void RemoveAt(int index) => outlines.RemoveAt(index);
    }
}
