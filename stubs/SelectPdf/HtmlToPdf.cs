// Stand-in for SelectPdf's HTML-to-PDF converter: the page is laid out and printed by Debian's
// headless Chromium (see Chromium.cs); the footer, the permissions and the compression are then
// applied with PDFsharp.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using PdfSharp.Drawing;
using PdfSharp.Drawing.Layout;

namespace SelectPdf
{
    public class HtmlToPdf
    {
        public HtmlToPdfOptions Options { get; } = new HtmlToPdfOptions();

        public PdfFooter Footer { get; } = new PdfFooter();

        public HtmlToPdfResult ConversionResult { get; private set; }

        public PdfDocument ConvertUrl(string url) => Convert(url);

        /// <summary>
        /// The HTML is loaded from a temporary file (UTF-8 with a byte-order mark, which the browser
        /// follows), so relative links resolve against nothing.
        /// </summary>
        public PdfDocument ConvertHtmlString(string htmlString)
        {
            var folder = Path.Combine(Path.GetTempPath(), "selectpdf-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                var file = Path.Combine(folder, "page.html");
                File.WriteAllText(file, htmlString, new UTF8Encoding(true));
                return Convert(new Uri(file).AbsoluteUri);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        PdfDocument Convert(string url)
        {
            var size = Options.PageSize();
            var landscape = Options.PdfPageOrientation == PdfPageOrientation.Landscape;
            var width = landscape ? size.Height : size.Width;
            var height = landscape ? size.Width : size.Height;
            var footer = Options.DisplayFooter ? Footer.Height : 0;

            // The web page is laid out WebPageWidth pixels wide and scaled onto the page's content width.
            var scale = (width - Options.MarginLeft - Options.MarginRight) * 96f / 72f / Options.WebPageWidth;
            if (Options.AutoFitWidth == HtmlToPdfPageFitMode.NoAdjustment || Options.AutoFitWidth == HtmlToPdfPageFitMode.ShrinkOnly && scale > 1)
                scale = 1;

            var bytes = Chromium.PrintToPdf(url, Options.CssMediaType == HtmlToPdfCssMediaType.Print ? "print" : "screen",
                Options.WebPageWidth, Options.WebPageHeight, Math.Max(0.1f, Math.Min(2f, scale)),
                width, height, Options.MarginLeft, Options.MarginRight, Options.MarginTop, Options.MarginBottom + footer, out var consoleLog);
            ConversionResult = new HtmlToPdfResult(consoleLog);

            var document = new PdfDocument(bytes, null) { Security = Options.SecurityOptions };
            var count = document.Pdf.PageCount;
            if (Options.DisplayFooter)
                for (var i = 0; i < count; i++)
                    using (var graphics = XGraphics.FromPdfPage(document.Pdf.Pages[i], XGraphicsPdfPageOptions.Append))
                        foreach (var section in Footer.Sections)
                            section.Draw(graphics, new RectangleF(Options.MarginLeft, height - Options.MarginBottom - footer, width - Options.MarginLeft - Options.MarginRight, footer), i + 1, count);
            Compressor.PdfCompressor.CompressStreams(document.Pdf, Options.PdfCompressionLevel);
            return document;
        }
    }

    public class HtmlToPdfOptions
    {
        public PdfPageSize PdfPageSize { get; set; } = PdfPageSize.A4;
        public PdfPageOrientation PdfPageOrientation { get; set; }
        public HtmlToPdfPageFitMode AutoFitWidth { get; set; } = HtmlToPdfPageFitMode.ShrinkOnly;
        public HtmlToPdfCssMediaType CssMediaType { get; set; }

        /// <summary>Margins in points.</summary>
        public int MarginLeft { get; set; }
        public int MarginRight { get; set; }
        public int MarginTop { get; set; }
        public int MarginBottom { get; set; }

        /// <summary>Width of the browser window in pixels.</summary>
        public int WebPageWidth { get; set; } = 1024;

        /// <summary>Height of the browser window in pixels; 0 leaves the browser's own.</summary>
        public int WebPageHeight { get; set; }

        /// <summary>Chromium keeps each image in its own encoding, so images are never recompressed as JPEG.</summary>
        public bool JpegCompressionEnabled { get; set; } = true;

        public PdfCompressionLevel PdfCompressionLevel { get; set; } = PdfCompressionLevel.Normal;

        public bool DisplayFooter { get; set; }

        public PdfSecurityOptions SecurityOptions { get; } = new PdfSecurityOptions();

        /// <summary>The page size in points, portrait.</summary>
        internal SizeF PageSize()
        {
            switch (PdfPageSize)
            {
                case PdfPageSize.A0: return new SizeF(2384, 3370);
                case PdfPageSize.A1: return new SizeF(1684, 2384);
                case PdfPageSize.A2: return new SizeF(1191, 1684);
                case PdfPageSize.A3: return new SizeF(842, 1191);
                case PdfPageSize.A5: return new SizeF(420, 595);
                case PdfPageSize.Letter: return new SizeF(612, 792);
                case PdfPageSize.Legal: return new SizeF(612, 1008);
                case PdfPageSize.Ledger: return new SizeF(1224, 792);
                case PdfPageSize.Executive: return new SizeF(522, 756);
                default: return new SizeF(595, 842);
            }
        }
    }

    /// <summary>Permissions of the converted document; a restriction without passwords gets a random owner password.</summary>
    public class PdfSecurityOptions
    {
        public bool CanAssembleDocument { get; set; } = true;
        public bool CanCopyContent { get; set; } = true;
        public bool CanEditAnnotations { get; set; } = true;
        public bool CanEditContent { get; set; } = true;
        public bool CanFillFormFields { get; set; } = true;
        public bool CanPrint { get; set; } = true;
    }

    public class HtmlToPdfResult
    {
        internal HtmlToPdfResult(string consoleLog) => ConsoleLog = consoleLog;

        /// <summary>The messages the page wrote to the browser console, one a line.</summary>
        public string ConsoleLog { get; }
    }

    /// <summary>A band of Height points at the bottom of every page, above the bottom margin.</summary>
    public class PdfFooter
    {
        internal readonly List<PdfTextSection> Sections = new List<PdfTextSection>();

        public float Height { get; set; } = 35;

        public void Add(PdfTextSection element) => Sections.Add(element);
    }

    /// <summary>A line of footer text; {page_number} and {total_pages} are filled in per page.</summary>
    public class PdfTextSection
    {
        readonly float x, y;
        readonly string text;
        readonly Font font;

        public PdfTextSection(float x, float y, string text, Font font)
        {
            this.x = x;
            this.y = y;
            this.text = text;
            this.font = font;
        }

        public PdfTextHorizontalAlign HorizontalAlign { get; set; }

        internal void Draw(XGraphics graphics, RectangleF band, int pageNumber, int totalPages)
        {
            FontConfigResolver.Install();
            var xfont = new XFont(font.Name, font.SizeInPoints, (font.Bold ? XFontStyleEx.Bold : 0) | (font.Italic ? XFontStyleEx.Italic : 0));
            var value = text.Replace("{page_number}", pageNumber.ToString()).Replace("{total_pages}", totalPages.ToString());
            var area = new XRect(band.X + x, band.Y + y, band.Width - x, band.Height - y);
            var formatter = new XTextFormatter(graphics) { Alignment = HorizontalAlign == PdfTextHorizontalAlign.Center ? XParagraphAlignment.Center : XParagraphAlignment.Left };
            formatter.DrawString(value, xfont, XBrushes.Black, area);
        }
    }
}
