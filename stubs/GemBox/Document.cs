// Stand-in for GemBox.Document: headless LibreOffice turns the file into DOCX (PDF files page by page through
// its PDF import), the Open XML SDK sets page size, orientation, margins, headers, footers and picture sizes
// on it, and LibreOffice writes the PDF (conformance level and image resolution as asked).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;
using DW = DocumentFormat.OpenXml.Drawing.Wordprocessing;

namespace GemBox.Document
{
    public static class ComponentInfo
    {
        public static void SetLicense(string serialKey) => Tools.LicenseKeys["GemBox.Document"] = serialKey;
    }

    public class LoadOptions
    {
        internal LoadOptions()
        {
        }

        public static LoadOptions DocDefault => new LoadOptions();
        public static LoadOptions DocxDefault => new LoadOptions();
        public static LoadOptions TxtDefault => new LoadOptions();
        public static LoadOptions RtfDefault => new LoadOptions();
        public static LoadOptions HtmlDefault => new LoadOptions();
        public static LoadOptions OdtDefault => new LoadOptions();
        public static LoadOptions XmlDefault => new LoadOptions();

        public bool PreserveUnsupportedFeatures { get; set; }
    }

    public enum PdfLoadType
    {
        Vector
    }

    public sealed class PdfLoadOptions : LoadOptions
    {
        public PdfLoadOptions()
        {
        }

        public PdfLoadType LoadType { get; set; }
        public string Password { get; set; }
    }

    public enum PdfConformanceLevel
    {
        None,
        PdfA1a,
        PdfA1b,
        PdfA2a,
        PdfA2b,
        PdfA2u,
        PdfA3a,
        PdfA3b,
        PdfA3u
    }

    public enum PdfBookmarksCreateOptions
    {
        UseHeadingsOutlineLevels
    }

    [Flags]
    public enum PdfPermissions
    {
        Print = 1,
        Modify = 2,
        Copy = 4,
        Annotate = 8,
        Accessibility = 16,
        EnableAssemblyUse = 32,
        PrintHighQuality = 64
    }

    public sealed class PdfSaveOptions
    {
        public PdfConformanceLevel ConformanceLevel { get; set; }
        public int ImageDpi { get; set; }
        public PdfBookmarksCreateOptions BookmarksCreateOptions { get; set; }

        /// <summary>The LibreOffice PDF export filter with the PDF/A part (1, 2 or 3) and the image resolution.</summary>
        internal static string Filter(string filterName, PdfConformanceLevel level, int imageDpi)
        {
            return Tools.PdfExportFilter(filterName, level == PdfConformanceLevel.None ? 0 : (int)level / 3 + 1, imageDpi);
        }
    }

    /// <summary>Paper sizes, numbered as the callers cast them.</summary>
    public enum PaperType
    {
        A3 = 1,
        A4 = 5,
        B4 = 8,
        B5 = 9,
        Executive = 11,
        Letter = 12,
        Tabloid = 34,
        A5 = 66,
        Legal = 70
    }

    public enum Orientation
    {
        Portrait,
        Landscape
    }

    public enum HeaderFooterType
    {
        HeaderDefault,
        FooterDefault
    }

    public enum HorizontalAlignment
    {
        Left,
        Center,
        Right
    }

    public enum FieldType
    {
        Page,
        NumPages
    }

    public enum ElementType
    {
        Picture
    }

    public struct Size
    {
        public Size(double width, double height)
        {
            Width = width;
            Height = height;
        }

        public double Width { get; }
        public double Height { get; }
    }

    public sealed class DocumentModel
    {
        private readonly MemoryStream stream = new MemoryStream();
        internal readonly WordprocessingDocument Package;

        private DocumentModel(byte[] docx)
        {
            stream.Write(docx, 0, docx.Length);
            Package = WordprocessingDocument.Open(stream, true);
        }

        internal MainDocumentPart Main => Package.MainDocumentPart;

        public static DocumentModel Load(string path)
        {
            return Load(path, null);
        }

        public static DocumentModel Load(string path, LoadOptions options)
        {
            if (options is PdfLoadOptions pdf)
            {
                var bytes = File.ReadAllBytes(path);
                if (!string.IsNullOrEmpty(pdf.Password)) bytes = Tools.QpdfDecrypt(bytes, pdf.Password) ?? throw new InvalidDataException("The password does not open " + Path.GetFileName(path));
                // LibreOffice's PDF import anchors each page's frames to its page, which DOCX cannot hold (all
                // would stand on the first page): each page is imported alone and joined as a section of its own.
                DocumentModel document = null;
                Tools.WithTempFile(bytes, ".pdf", file =>
                {
                    if (Tools.Run("qpdf", "--split-pages " + Tools.Quote(file) + " " + Tools.Quote(file + "-page.pdf"), out var log) == 2) throw new InvalidDataException("qpdf: " + log);
                    foreach (var page in Directory.GetFiles(Path.GetDirectoryName(file), Path.GetFileName(file) + "-page-*.pdf").OrderBy(name => name, StringComparer.Ordinal))
                    {
                        var docx = Tools.LibreOfficeConvert(page, "docx", null, "writer_pdf_import");
                        if (document == null) document = new DocumentModel(docx);
                        else document.AppendSection(docx);
                    }
                    return null;
                });
                // Its DOCX export keeps the frames' places on the page but measures them from the margins.
                foreach (var position in document.Main.Document.Body.Descendants<DW.HorizontalPosition>()) position.RelativeFrom = DW.HorizontalRelativePositionValues.Page;
                foreach (var position in document.Main.Document.Body.Descendants<DW.VerticalPosition>()) position.RelativeFrom = DW.VerticalRelativePositionValues.Page;
                return document;
            }
            if (string.Equals(Path.GetExtension(path), ".docx", StringComparison.OrdinalIgnoreCase)) return new DocumentModel(File.ReadAllBytes(path));
            return new DocumentModel(Tools.LibreOfficeConvert(path, "docx", "MS Word 2007 XML"));
        }

        /// <summary>Ends the last section at its last paragraph and adds the body of docx, pictures too, after it (drawings numbered anew: their ids must differ).</summary>
        private void AppendSection(byte[] docx)
        {
            using (var stream = new MemoryStream(docx))
            using (var added = WordprocessingDocument.Open(stream, false))
            {
                var ids = new Dictionary<string, string>();
                foreach (var image in added.MainDocumentPart.Parts.Where(pair => pair.OpenXmlPart is ImagePart).GroupBy(pair => pair.OpenXmlPart))
                {
                    var id = Main.GetIdOfPart(Main.AddPart(image.Key));
                    foreach (var pair in image) ids[pair.RelationshipId] = id;
                }
                var body = Main.Document.Body;
                var properties = body.GetFirstChild<W.SectionProperties>();
                properties.Remove();
                var last = body.Elements<W.Paragraph>().Last();
                (last.ParagraphProperties ?? last.PrependChild(new W.ParagraphProperties())).SectionProperties = properties;
                foreach (var element in added.MainDocumentPart.Document.Body.ChildElements)
                {
                    var copy = element.CloneNode(true);
                    foreach (var node in copy.Descendants().Prepend(copy))
                        foreach (var reference in node.GetAttributes().Where(attribute => attribute.NamespaceUri == RelationshipsNamespace && ids.ContainsKey(attribute.Value)))
                            node.SetAttribute(new OpenXmlAttribute(reference.Prefix, reference.LocalName, reference.NamespaceUri, ids[reference.Value]));
                    body.Append(copy);
                }
                var number = 0U;
                foreach (var drawing in body.Descendants<DW.DocProperties>()) drawing.Id = ++number;
            }
        }

        private const string RelationshipsNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";

        /// <summary>Sections end at each paragraph that holds section properties; the body's own properties close the last one.</summary>
        public SectionCollection Sections
        {
            get
            {
                var body = Main.Document.Body;
                if (body.GetFirstChild<W.SectionProperties>() == null) body.Append(new W.SectionProperties());
                var sections = new List<Section>();
                var elements = new List<OpenXmlElement>();
                foreach (var element in body.ChildElements)
                {
                    var properties = element as W.SectionProperties ?? (element as W.Paragraph)?.ParagraphProperties?.GetFirstChild<W.SectionProperties>();
                    if (!(element is W.SectionProperties)) elements.Add(element);
                    if (properties == null) continue;
                    sections.Add(new Section(this, properties, elements));
                    elements = new List<OpenXmlElement>();
                }
                return new SectionCollection(sections);
            }
        }

        public void Save(string path)
        {
            Save(path, null);
        }

        public void Save(string path, PdfSaveOptions options)
        {
            Package.Save();
            var docx = stream.ToArray();
            var extension = Path.GetExtension(path).TrimStart('.').ToLowerInvariant();
            if (options != null) extension = "pdf";
            if (extension == "docx")
            {
                File.WriteAllBytes(path, docx);
                return;
            }
            var filter = extension == "pdf" ? PdfSaveOptions.Filter("writer_pdf_Export", options?.ConformanceLevel ?? PdfConformanceLevel.None, options?.ImageDpi ?? 0) : null;
            File.WriteAllBytes(path, Tools.WithTempFile(docx, ".docx", file => Tools.LibreOfficeConvert(file, extension, filter)));
        }
    }

    public sealed class SectionCollection : IEnumerable<Section>
    {
        private readonly List<Section> sections;

        internal SectionCollection(List<Section> sections)
        {
            this.sections = sections;
        }

        public IEnumerator<Section> GetEnumerator() => sections.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public sealed class Section
    {
        private readonly List<OpenXmlElement> elements;

        internal Section(DocumentModel document, W.SectionProperties properties, List<OpenXmlElement> elements)
        {
            this.elements = elements;
            PageSetup = new PageSetup(properties);
            HeadersFooters = new HeaderFooterCollection(document, properties);
        }

        public PageSetup PageSetup { get; }
        public HeaderFooterCollection HeadersFooters { get; }

        public IEnumerable<Element> GetChildElements(bool recursive, params ElementType[] elementTypes)
        {
            var drawings = recursive ? elements.SelectMany(element => element.Descendants<W.Drawing>()) : elements.OfType<W.Drawing>();
            return drawings.Select(drawing => new Picture(drawing)).ToList();
        }
    }

    /// <summary>Section properties in the order the schema gives them.</summary>
    internal static class SectionElements
    {
        private static readonly Type[] Order = { typeof(W.HeaderReference), typeof(W.FooterReference), typeof(W.FootnoteProperties), typeof(W.EndnoteProperties), typeof(W.SectionType), typeof(W.PageSize), typeof(W.PageMargin) };

        public static T Get<T>(W.SectionProperties properties) where T : OpenXmlElement, new()
        {
            var element = properties.GetFirstChild<T>();
            if (element != null) return element;
            element = new T();
            var before = properties.ChildElements.LastOrDefault(child => Array.IndexOf(Order, child.GetType()) is int index && index >= 0 && index <= Array.IndexOf(Order, typeof(T)));
            if (before == null) properties.PrependChild(element);
            else before.InsertAfterSelf(element);
            return element;
        }
    }

    public sealed class PageSetup
    {
        private readonly W.SectionProperties properties;

        internal PageSetup(W.SectionProperties properties)
        {
            this.properties = properties;
            PageMargins = new PageMargins(properties);
        }

        private W.PageSize Size => SectionElements.Get<W.PageSize>(properties);

        /// <summary>Sizes in points; a value outside the list keeps the document's own size.</summary>
        public PaperType PaperType
        {
            set
            {
                if (!Sizes.TryGetValue(value, out var size)) return;
                var landscape = Orientation == Orientation.Landscape;
                SetSize(landscape ? size.Height : size.Width, landscape ? size.Width : size.Height);
            }
        }

        private static readonly Dictionary<PaperType, Size> Sizes = new Dictionary<PaperType, Size>
        {
            [PaperType.A3] = new Size(842, 1191),
            [PaperType.A4] = new Size(595, 842),
            [PaperType.A5] = new Size(420, 595),
            [PaperType.B4] = new Size(709, 1001),
            [PaperType.B5] = new Size(499, 709),
            [PaperType.Executive] = new Size(522, 756),
            [PaperType.Legal] = new Size(612, 1008),
            [PaperType.Letter] = new Size(612, 792),
            [PaperType.Tabloid] = new Size(792, 1224)
        };

        public Orientation Orientation
        {
            get => Size.Orient?.Value == W.PageOrientationValues.Landscape || PageWidth > PageHeight ? Orientation.Landscape : Orientation.Portrait;
            set
            {
                var shortSide = Math.Min(PageWidth, PageHeight);
                var longSide = Math.Max(PageWidth, PageHeight);
                SetSize(value == Orientation.Landscape ? longSide : shortSide, value == Orientation.Landscape ? shortSide : longSide);
            }
        }

        private void SetSize(double width, double height)
        {
            Size.Width = (uint)Math.Round(width * 20);
            Size.Height = (uint)Math.Round(height * 20);
            Size.Orient = width > height ? W.PageOrientationValues.Landscape : W.PageOrientationValues.Portrait;
        }

        public double PageWidth => (Size.Width?.Value ?? 12240) / 20.0;
        public double PageHeight => (Size.Height?.Value ?? 15840) / 20.0;
        public PageMargins PageMargins { get; }
    }

    public sealed class PageMargins
    {
        private readonly W.SectionProperties properties;

        internal PageMargins(W.SectionProperties properties)
        {
            this.properties = properties;
        }

        private W.PageMargin Margin
        {
            get
            {
                var margin = SectionElements.Get<W.PageMargin>(properties);
                if (margin.Top == null) margin.Top = 1440;
                if (margin.Bottom == null) margin.Bottom = 1440;
                if (margin.Left == null) margin.Left = 1440U;
                if (margin.Right == null) margin.Right = 1440U;
                if (margin.Header == null) margin.Header = 720U;
                if (margin.Footer == null) margin.Footer = 720U;
                if (margin.Gutter == null) margin.Gutter = 0U;
                return margin;
            }
        }

        public double Top { get => Margin.Top.Value / 20.0; set => Margin.Top = (int)Math.Round(value * 20); }
        public double Bottom { get => Margin.Bottom.Value / 20.0; set => Margin.Bottom = (int)Math.Round(value * 20); }
        public double Left { get => Margin.Left.Value / 20.0; set => Margin.Left = (uint)Math.Round(value * 20); }
        public double Right { get => Margin.Right.Value / 20.0; set => Margin.Right = (uint)Math.Round(value * 20); }
    }

    public sealed class HeaderFooterCollection
    {
        private readonly DocumentModel document;
        private readonly W.SectionProperties properties;

        internal HeaderFooterCollection(DocumentModel document, W.SectionProperties properties)
        {
            this.document = document;
            this.properties = properties;
        }

        /// <summary>The section's own default header or footer, or null.</summary>
        public HeaderFooter this[HeaderFooterType type]
        {
            get
            {
                var reference = References(type).FirstOrDefault();
                if (reference == null) return null;
                var part = document.Main.GetPartById((reference as W.HeaderReference)?.Id ?? ((W.FooterReference)reference).Id);
                return new HeaderFooter(type, (part as HeaderPart)?.Header ?? (OpenXmlCompositeElement)((FooterPart)part).Footer);
            }
        }

        private IEnumerable<OpenXmlElement> References(HeaderFooterType type)
        {
            return type == HeaderFooterType.HeaderDefault
                ? properties.Elements<W.HeaderReference>().Where(reference => reference.Type == null || reference.Type.Value == W.HeaderFooterValues.Default).Cast<OpenXmlElement>()
                : properties.Elements<W.FooterReference>().Where(reference => reference.Type == null || reference.Type.Value == W.HeaderFooterValues.Default);
        }

        public void Add(HeaderFooter headerFooter)
        {
            foreach (var old in References(headerFooter.Type).ToList()) old.Remove();
            string id;
            if (headerFooter.Type == HeaderFooterType.HeaderDefault)
            {
                var part = document.Main.AddNewPart<HeaderPart>();
                part.Header = new W.Header(headerFooter.Blocks.Xml());
                id = document.Main.GetIdOfPart(part);
                properties.PrependChild(new W.HeaderReference { Type = W.HeaderFooterValues.Default, Id = id });
            }
            else
            {
                var part = document.Main.AddNewPart<FooterPart>();
                part.Footer = new W.Footer(headerFooter.Blocks.Xml());
                id = document.Main.GetIdOfPart(part);
                var after = properties.Elements<W.HeaderReference>().LastOrDefault();
                var reference = new W.FooterReference { Type = W.HeaderFooterValues.Default, Id = id };
                if (after == null) properties.PrependChild(reference);
                else after.InsertAfterSelf(reference);
            }
        }
    }

    public sealed class HeaderFooter
    {
        internal readonly HeaderFooterType Type;

        public HeaderFooter(DocumentModel document, HeaderFooterType headerFooterType, params Block[] blocks)
        {
            Type = headerFooterType;
            Blocks = new BlockCollection(null);
            foreach (var block in blocks) Blocks.Add(block);
        }

        internal HeaderFooter(HeaderFooterType type, OpenXmlCompositeElement root)
        {
            Type = type;
            Blocks = new BlockCollection(root);
        }

        public BlockCollection Blocks { get; }
    }

    /// <summary>Blocks of a header or footer, written into its part as they are added.</summary>
    public sealed class BlockCollection
    {
        private readonly OpenXmlCompositeElement root;
        private readonly List<Block> blocks = new List<Block>();

        internal BlockCollection(OpenXmlCompositeElement root)
        {
            this.root = root;
        }

        public void Add(Block block)
        {
            blocks.Add(block);
            root?.Append(block.ToXml());
        }

        internal IEnumerable<OpenXmlElement> Xml() => blocks.Select(block => block.ToXml());
    }

    public abstract class Element
    {
    }

    public abstract class Block : Element
    {
        internal abstract OpenXmlElement ToXml();
    }

    public abstract class Inline : Element
    {
        internal abstract OpenXmlElement ToXml();
    }

    public sealed class ParagraphFormat
    {
        public HorizontalAlignment Alignment { get; set; }
    }

    public sealed class Paragraph : Block
    {
        private readonly Inline[] inlines;

        public Paragraph(DocumentModel document, string text) : this(document, new Run(document, text))
        {
        }

        public Paragraph(DocumentModel document, params Inline[] inlines)
        {
            this.inlines = inlines;
        }

        public ParagraphFormat ParagraphFormat { get; set; } = new ParagraphFormat();

        internal override OpenXmlElement ToXml()
        {
            var justification = new[] { W.JustificationValues.Left, W.JustificationValues.Center, W.JustificationValues.Right }[(int)ParagraphFormat.Alignment];
            var paragraph = new W.Paragraph(new W.ParagraphProperties(new W.Justification { Val = justification }));
            foreach (var inline in inlines) paragraph.Append(inline.ToXml());
            return paragraph;
        }
    }

    public sealed class Run : Inline
    {
        private readonly string text;

        public Run(DocumentModel document, string text)
        {
            this.text = text;
        }

        internal override OpenXmlElement ToXml() => new W.Run(new W.Text(text ?? "") { Space = SpaceProcessingModeValues.Preserve });
    }

    public sealed class Field : Inline
    {
        private readonly FieldType fieldType;

        public Field(DocumentModel document, FieldType fieldType)
        {
            this.fieldType = fieldType;
        }

        internal override OpenXmlElement ToXml() => new W.SimpleField(new W.Run(new W.Text("1"))) { Instruction = fieldType == FieldType.Page ? " PAGE " : " NUMPAGES " };
    }

    public sealed class Picture : Inline
    {
        internal Picture(W.Drawing drawing)
        {
            Layout = new PictureLayout(drawing);
        }

        public PictureLayout Layout { get; }

        internal override OpenXmlElement ToXml() => throw new NotSupportedException();
    }

    /// <summary>The size of a drawing, in points (12,700 EMU each), in its extent and its shape's transform.</summary>
    public sealed class PictureLayout
    {
        private readonly W.Drawing drawing;

        internal PictureLayout(W.Drawing drawing)
        {
            this.drawing = drawing;
        }

        public Size Size
        {
            get
            {
                var extent = drawing.Descendants<DocumentFormat.OpenXml.Drawing.Wordprocessing.Extent>().First();
                return new Size(extent.Cx.Value / 12700.0, extent.Cy.Value / 12700.0);
            }
            set
            {
                long width = (long)Math.Round(value.Width * 12700), height = (long)Math.Round(value.Height * 12700);
                foreach (var extent in drawing.Descendants<DocumentFormat.OpenXml.Drawing.Wordprocessing.Extent>())
                {
                    extent.Cx = width;
                    extent.Cy = height;
                }
                foreach (var extents in drawing.Descendants<DocumentFormat.OpenXml.Drawing.Extents>())
                {
                    extents.Cx = width;
                    extents.Cy = height;
                }
            }
        }
    }
}
