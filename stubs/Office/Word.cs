// Stand-in for Word automation (ProgId "Word.Application", namespace
// Microsoft.Office.Interop.Word). A document is opened as an OpenDocument copy made by headless
// LibreOffice; PageSetup and InlineShapes read and change that copy, and ExportAsFixedFormat/SaveAs
// write it in the asked format. A new document holds what PasteSpecial takes from the clipboard.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using OfficeStandIn;

namespace Microsoft.Office.Interop.Word
{
    [ProgId("Word.Application")]
    public class Application
    {
        public Application() { Documents = new Documents(this); }

        public bool Visible { get; set; }
        public string Version => "16.0";
        public int DisplayAlerts { get; set; }
        public bool ScreenUpdating { get; set; } = true;
        public Documents Documents { get; }

        public void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            foreach (Document document in Documents.List.ToList()) document.Close(SaveChanges);
        }
    }

    public class Documents : IEnumerable
    {
        internal readonly List<Document> List = new List<Document>();
        internal readonly Application Application;
        private int created;

        internal Documents(Application application) { Application = application; }

        public int Count => List.Count;

        public Document Open(object FileName, object ConfirmConversions = null, object ReadOnly = null, object AddToRecentFiles = null,
            object PasswordDocument = null, object PasswordTemplate = null, object Revert = null, object WritePasswordDocument = null,
            object WritePasswordTemplate = null, object Format = null, object Encoding = null, object Visible = null)
        {
            if (!File.Exists((string)FileName)) throw new COMException("This file could not be found: " + FileName);
            var document = new Document(Application, (string)FileName);
            List.Add(document);
            return document;
        }

        public Document Add(ref object Template, ref object NewTemplate, ref object DocumentType, ref object Visible)
        {
            var document = new Document(Application, null) { Name = "Document" + ++created };
            List.Add(document);
            return document;
        }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class Document
    {
        private readonly Application application;
        private string source;
        private string work;
        private OpenDocumentText text;

        internal Document(Application application, string source)
        {
            this.application = application;
            this.source = source;
            Name = source == null ? null : Path.GetFileName(source.Replace('\\', '/'));
        }

        public string Name { get; internal set; }
        public bool Saved { get; set; } = true;
        public Sections Sections => new Sections(this);
        public Range Content => new Range(this);

        /// <summary>The OpenDocument copy, made when PageSetup, pictures or an export first need it.</summary>
        internal OpenDocumentText Text
        {
            get
            {
                if (text == null)
                {
                    if (source == null) throw new COMException("The document is empty.");
                    work = work ?? LibreOffice.NewFolder();
                    // Two folders down, as in LibreOffice's own output folder, so that the relative
                    // links it writes to pictures resolve the same way.
                    string copy = Path.Combine(Directory.CreateDirectory(Path.Combine(work, "copy")).FullName, "document.odt");
                    LibreOffice.Convert(source, copy, "odt");
                    text = new OpenDocumentText(copy);
                }
                return text;
            }
        }

        /// <summary>17 is PDF; XPS (18) has no writer here.</summary>
        public void ExportAsFixedFormat(string OutputFileName, int ExportFormat, bool OpenAfterExport = false, int OptimizeFor = 0,
            int Range = 0, int From = 1, int To = 1, int Item = 0, bool IncludeDocProps = true, bool KeepIRM = true,
            int CreateBookmarks = 0, bool DocStructureTags = true, bool BitmapMissingFonts = true, bool UseISO19005_1 = false)
        {
            if (ExportFormat != 17) throw new COMException("Export format " + ExportFormat + " is not available.");
            Export(OutputFileName, LibreOffice.PdfFormat("writer_pdf_Export", UseISO19005_1));
        }

        /// <summary>Writes the document in a WdSaveFormat: 0 doc, 2-5 and 7 text, 6 RTF, 8 and 10 HTML,
        /// 9 MHT, 12 and 16 docx, 17 PDF, 23 odt.</summary>
        public void SaveAs(object FileName, object FileFormat = null, object LockComments = null, object Password = null,
            object AddToRecentFiles = null, object WritePassword = null, object ReadOnlyRecommended = null,
            object EmbedTrueTypeFonts = null, object SaveNativePictureFormat = null, object SaveFormsData = null,
            object SaveAsAOCELetter = null, object Encoding = null)
        {
            string path = (string)FileName;
            int format = FileFormat == null ? 16 : Convert.ToInt32(FileFormat);
            switch (format)
            {
                case 0: Export(path, "doc:MS Word 97"); break;
                case 2: case 3: case 4: case 5: case 7: Export(path, "txt:Text (encoded):UTF8"); break;
                case 6: Export(path, "rtf:Rich Text Format"); break;
                case 8: case 10: Export(path, "html:HTML (StarWriter)"); break;
                case 9: ExportWebArchive(path); break;
                case 12: case 16: Export(path, "docx:MS Word 2007 XML"); break;
                case 17: Export(path, "pdf:writer_pdf_Export"); break;
                case 23: Export(path, "odt:writer8"); break;
                default: throw new COMException("Save format " + format + " is not available.");
            }
            Saved = true;
        }

        public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            application.Documents.List.Remove(this);
            text = null;
            if (work != null) try { Directory.Delete(work, true); } catch (IOException) { }
        }

        private void Export(string path, string format)
        {
            Text.Save();
            LibreOffice.Convert(Text.Path, path, format);
        }

        /// <summary>MHT: the HTML export and its pictures as one multipart/related message.</summary>
        private void ExportWebArchive(string path)
        {
            string folder = Directory.CreateDirectory(Path.Combine(work, "mht")).FullName;
            string page = Path.Combine(folder, "document.html");
            Export(page, "html:HTML (StarWriter)");
            var related = new MimeKit.MultipartRelated();
            related.Add(new MimeKit.TextPart("html") { Text = File.ReadAllText(page), ContentLocation = new Uri("file:///document.html") });
            foreach (string picture in Directory.GetFiles(folder).Where(file => file != page))
                related.Add(new MimeKit.MimePart(MimeKit.MimeTypes.GetMimeType(picture))
                {
                    Content = new MimeKit.MimeContent(new MemoryStream(File.ReadAllBytes(picture))),
                    ContentLocation = new Uri(Path.GetFileName(picture), UriKind.Relative),
                    ContentTransferEncoding = MimeKit.ContentEncoding.Base64
                });
            var archive = new MimeKit.MimeMessage { Body = related };
            using (var stream = File.Create(path)) archive.WriteTo(stream);
        }

        /// <summary>A new document takes the pasted HTML; a visible Word shows it as a .docx in the
        /// Documents folder of the stand-in.</summary>
        internal void Paste(string html)
        {
            work = work ?? LibreOffice.NewFolder();
            source = Path.Combine(work, Name + ".html");
            File.WriteAllText(source, html);
            text = null;
            Saved = false;
            if (application.Visible)
                Export(Path.Combine(Settings.DocumentsFolder, Name + ".docx"), "docx:MS Word 2007 XML");
        }
    }

    public class Sections : IEnumerable
    {
        private readonly Document document;
        internal Sections(Document document) { this.document = document; }

        // The page layouts of the OpenDocument copy are changed together, as one section.
        public int Count => 1;
        public Section this[int Index] => new Section(document);
        public IEnumerator GetEnumerator() { yield return new Section(document); }
    }

    public class Section
    {
        private readonly Document document;
        internal Section(Document document) { this.document = document; }

        public PageSetup PageSetup => new PageSetup(document.Text);
        public Range Range => new Range(document);
    }

    /// <summary>Sizes in points, written to every page layout of the document.</summary>
    public class PageSetup
    {
        private static readonly Dictionary<int, float[]> PaperSizes = new Dictionary<int, float[]>
        {
            { 1, new[] { 792f, 1224f } }, { 2, new[] { 612f, 792f } }, { 4, new[] { 612f, 1008f } },
            { 6, new[] { 842f, 1191f } }, { 7, new[] { 595f, 842f } }, { 9, new[] { 420f, 595f } },
            { 10, new[] { 729f, 1032f } }, { 11, new[] { 516f, 729f } }, { 19, new[] { 1224f, 792f } },
            { 20, new[] { 612f, 792f } }
        };

        private readonly OpenDocumentText text;
        internal PageSetup(OpenDocumentText text) { this.text = text; }

        public float PageWidth { get => Get("page-width"); set => Set("page-width", value); }
        public float PageHeight { get => Get("page-height"); set => Set("page-height", value); }
        public float LeftMargin { get => Get("margin-left"); set => Set("margin-left", value); }
        public float RightMargin { get => Get("margin-right"); set => Set("margin-right", value); }
        public float TopMargin { get => Get("margin-top"); set => Set("margin-top", value); }
        public float BottomMargin { get => Get("margin-bottom"); set => Set("margin-bottom", value); }
        public float Gutter { get; set; }

        /// <summary>WdPaperSize: 41 (custom) keeps the size, a known code sets it in the current orientation.</summary>
        public int PaperSize
        {
            get
            {
                float small = Math.Min(PageWidth, PageHeight), large = Math.Max(PageWidth, PageHeight);
                var match = PaperSizes.FirstOrDefault(size => Math.Abs(Math.Min(size.Value[0], size.Value[1]) - small) < 2 && Math.Abs(Math.Max(size.Value[0], size.Value[1]) - large) < 2);
                return match.Value == null ? 41 : match.Key;
            }
            set
            {
                if (!PaperSizes.TryGetValue(value, out float[] size)) return;
                bool landscape = Orientation == 1;
                PageWidth = landscape ? size[1] : size[0];
                PageHeight = landscape ? size[0] : size[1];
            }
        }

        /// <summary>0 portrait, 1 landscape; a change swaps width and height.</summary>
        public int Orientation
        {
            get => PageWidth > PageHeight ? 1 : 0;
            set
            {
                if (value == Orientation) return;
                float width = PageWidth;
                PageWidth = PageHeight;
                PageHeight = width;
                foreach (XElement layout in text.PageLayouts)
                    layout.SetAttributeValue(OpenDocumentText.Style + "print-orientation", value == 1 ? "landscape" : "portrait");
            }
        }

        private float Get(string name) =>
            OpenDocumentText.ToPoints((string)text.PageLayouts.First().Attribute(OpenDocumentText.Fo + name));

        private void Set(string name, float points)
        {
            foreach (XElement layout in text.PageLayouts) layout.SetAttributeValue(OpenDocumentText.Fo + name, OpenDocumentText.FromPoints(points));
            text.Changed = true;
        }
    }

    public class Range
    {
        private readonly Document document;
        private readonly XElement frame;
        private readonly OpenDocumentText text;

        internal Range(Document document, XElement frame = null, OpenDocumentText text = null)
        {
            this.document = document;
            this.frame = frame;
            this.text = text;
        }

        public InlineShapes InlineShapes => new InlineShapes(text ?? document.Text);
        public ParagraphFormat ParagraphFormat => new ParagraphFormat(text ?? document.Text, frame);

        /// <summary>Puts the clipboard's HTML (or its text) into the document.</summary>
        public void PasteSpecial(object IconIndex = null, object Link = null, object Placement = null, object DisplayAsIcon = null,
            object DataType = null, object IconFileName = null, object IconLabel = null)
        {
            document.Paste(Settings.ClipboardHtml());
        }
    }

    public class InlineShapes : IEnumerable
    {
        private readonly OpenDocumentText text;
        internal InlineShapes(OpenDocumentText text) { this.text = text; }

        public int Count => text.PictureFrames.Count();
        public IEnumerator GetEnumerator() => text.PictureFrames.Select(frame => new InlineShape(text, frame)).ToList().GetEnumerator();
    }

    /// <summary>A picture of the document; Width and Height in points.</summary>
    public class InlineShape
    {
        private readonly OpenDocumentText text;
        private readonly XElement frame;

        internal InlineShape(OpenDocumentText text, XElement frame)
        {
            this.text = text;
            this.frame = frame;
        }

        public bool LockAspectRatio { get; set; }

        public float Width { get => Get("width"); set => Resize("width", "height", value); }
        public float Height { get => Get("height"); set => Resize("height", "width", value); }

        public Range Range => new Range(null, frame, text);

        private float Get(string name) => OpenDocumentText.ToPoints((string)frame.Attribute(OpenDocumentText.Svg + name));

        /// <summary>With the aspect ratio locked, the other side follows in proportion.</summary>
        private void Resize(string name, string other, float value)
        {
            float before = Get(name), follow = Get(other) * (before == 0 ? 1 : value / before);
            Set(name, value);
            if (LockAspectRatio) Set(other, follow);
        }

        private void Set(string name, float points)
        {
            frame.SetAttributeValue(OpenDocumentText.Svg + name, OpenDocumentText.FromPoints(points));
            text.Changed = true;
        }
    }

    /// <summary>The paragraph around a picture; a change gives it a paragraph style of its own.
    /// Alignment: 0 left, 1 center, 2 right, 3 justify; indents in points.</summary>
    public class ParagraphFormat
    {
        private readonly OpenDocumentText text;
        private readonly XElement paragraph;

        internal ParagraphFormat(OpenDocumentText text, XElement frame)
        {
            this.text = text;
            paragraph = frame?.Ancestors(OpenDocumentText.Text + "p").FirstOrDefault();
        }

        public int Alignment
        {
            get => Array.IndexOf(new[] { "start", "center", "end", "justify" }, (string)Properties().Attribute(OpenDocumentText.Fo + "text-align"));
            set => Properties().SetAttributeValue(OpenDocumentText.Fo + "text-align", new[] { "start", "center", "end", "justify" }[value]);
        }

        public float LeftIndent
        {
            get => OpenDocumentText.ToPoints((string)Properties().Attribute(OpenDocumentText.Fo + "margin-left"));
            set => Properties().SetAttributeValue(OpenDocumentText.Fo + "margin-left", OpenDocumentText.FromPoints(value));
        }

        public float RightIndent
        {
            get => OpenDocumentText.ToPoints((string)Properties().Attribute(OpenDocumentText.Fo + "margin-right"));
            set => Properties().SetAttributeValue(OpenDocumentText.Fo + "margin-right", OpenDocumentText.FromPoints(value));
        }

        private XElement Properties()
        {
            if (paragraph == null) throw new COMException("The range holds no paragraph.");
            XNamespace style = OpenDocumentText.Style;
            XElement automatic = text.Content.Root.Element(OpenDocumentText.Office + "automatic-styles");
            string name = (string)paragraph.Attribute(OpenDocumentText.Text + "style-name");
            if (name == null || !name.StartsWith("StandIn"))
            {
                XElement current = automatic.Elements(style + "style").FirstOrDefault(element => (string)element.Attribute(style + "name") == name);
                var own = current != null ? new XElement(current) : new XElement(style + "style", new XAttribute(style + "family", "paragraph"),
                    name == null ? null : new XAttribute(style + "parent-style-name", name));
                name = "StandIn" + Guid.NewGuid().ToString("N");
                own.SetAttributeValue(style + "name", name);
                automatic.Add(own);
                paragraph.SetAttributeValue(OpenDocumentText.Text + "style-name", name);
            }
            XElement owned = automatic.Elements(style + "style").First(element => (string)element.Attribute(style + "name") == name);
            XElement properties = owned.Element(style + "paragraph-properties");
            if (properties == null) owned.AddFirst(properties = new XElement(style + "paragraph-properties"));
            text.Changed = true;
            return properties;
        }
    }
}
