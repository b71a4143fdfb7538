// Stand-in for GemBox.Pdf.Content: formatted text and images drawn on pages through PDFsharp's
// XGraphics, and the page's text and images read back through PdfPig.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using PdfSharp.Drawing;

namespace GemBox.Pdf.Content
{
    public sealed class PdfContent
    {
        private readonly PdfPage page;

        internal PdfContent(PdfPage page)
        {
            this.page = page;
            Elements = new PdfContentElementCollection(page);
        }

        public PdfContentElementCollection Elements { get; }

        /// <summary>Draws the text with the lower left corner of its block at the point.</summary>
        public void DrawText(PdfFormattedText text, PdfPoint location)
        {
            var matrix = new PdfMatrix();
            matrix.Translate(location.X, location.Y);
            DrawText(text, matrix);
        }

        /// <summary>Draws the text through a transform from the text block (origin at its lower left corner) to the page.</summary>
        public void DrawText(PdfFormattedText text, PdfMatrix transform)
        {
            var lines = text.Layout();
            var height = text.Height;
            using (var graphics = Draw(page, transform.Value, height))
            {
                var top = 0.0;
                foreach (var line in lines)
                {
                    var left = 0.0;
                    foreach (var run in line.Runs)
                    {
                        graphics.DrawString(run.Text, run.Font, new XSolidBrush(run.Color), left, top + line.Height - run.Font.GetHeight(), XStringFormats.TopLeft);
                        left += run.Width;
                    }
                    top += line.Height;
                }
            }
            page.Document.Changed = true;
        }

        /// <summary>
        /// A graphics on the page whose coordinates run downwards from the top left corner of a block of
        /// the given height, placed by a transform given in PDF coordinates (upwards from the lower left).
        /// </summary>
        internal static XGraphics Draw(PdfPage page, XMatrix transform, double height)
        {
            var graphics = XGraphics.FromPdfPage(page.Inner, XGraphicsPdfPageOptions.Append);
            var block = new XMatrix(1, 0, 0, -1, 0, height);
            var toPage = new XMatrix(1, 0, 0, -1, 0, page.Inner.Height.Point);
            graphics.MultiplyTransform(XMatrix.Multiply(XMatrix.Multiply(block, transform), toPage));
            return graphics;
        }

        /// <summary>The page's text, as PdfPig reads it.</summary>
        public override string ToString()
        {
            return page.Document.Reader().GetPage(page.Document.PageList.IndexOf(page) + 1).Text;
        }
    }

    public sealed class PdfContentElementCollection
    {
        private readonly PdfPage page;

        internal PdfContentElementCollection(PdfPage page)
        {
            this.page = page;
        }

        /// <summary>The images drawn on the page, as PdfPig finds them.</summary>
        public IEnumerable<PdfContentElement> All()
        {
            return page.Document.Reader().GetPage(page.Document.PageList.IndexOf(page) + 1).GetImages().Select(image => new PdfImageContent(image)).ToList();
        }

        public IEnumerable<PdfContentElement> All(PdfMatrix transform)
        {
            return All();
        }

        public PdfContentGroup AddGroup()
        {
            return new PdfContentGroup(page);
        }
    }

    /// <summary>Drawn when the document is saved, so that a format set after the drawing still applies.</summary>
    public sealed class PdfContentGroup
    {
        private readonly PdfPage page;

        internal PdfContentGroup(PdfPage page)
        {
            this.page = page;
        }

        public PdfContentFormat Format { get; } = new PdfContentFormat();

        public void DrawImage(PdfImage image, PdfPoint location)
        {
            page.Document.PendingDrawings.Add(() =>
            {
                var transform = new XMatrix(1, 0, 0, 1, location.X, location.Y);
                using (var graphics = PdfContent.Draw(page, transform, image.Size.Height))
                using (var picture = image.WithOpacity(Format.Fill.Opacity))
                    graphics.DrawImage(picture, 0, 0, image.Size.Width, image.Size.Height);
            });
            page.Document.Changed = true;
        }
    }

    public sealed class PdfContentFormat
    {
        public PdfContentFill Fill { get; } = new PdfContentFill();
    }

    public sealed class PdfContentFill
    {
        public double Opacity { get; set; } = 1;
    }

    public enum PdfContentElementType
    {
        Image
    }

    public abstract class PdfContentElement
    {
        public abstract PdfContentElementType ElementType { get; }
    }

    public sealed class PdfImageContent : PdfContentElement
    {
        private readonly UglyToad.PdfPig.Content.IPdfImage image;

        internal PdfImageContent(UglyToad.PdfPig.Content.IPdfImage image)
        {
            this.image = image;
        }

        public override PdfContentElementType ElementType => PdfContentElementType.Image;

        /// <summary>Writes the image's pixels (decoded by PdfPig, or its JPEG data as stored) in the format the options ask for.</summary>
        public void Save(string path, ImageSaveOptions options)
        {
            var data = image.TryGetPng(out var png) ? png : image.RawMemory.ToArray();
            using (var stream = new MemoryStream(data))
            using (var bitmap = new Bitmap(stream))
                options.Write(bitmap, path);
        }
    }

    public sealed class PdfImage
    {
        private readonly Bitmap bitmap;

        private PdfImage(Bitmap bitmap)
        {
            this.bitmap = bitmap;
            Size = new PdfSize(bitmap.Width * 72.0 / Dpi(bitmap.HorizontalResolution), bitmap.Height * 72.0 / Dpi(bitmap.VerticalResolution));
        }

        public PdfSize Size { get; }

        /// <summary>An image that names no resolution is taken at 96 dpi.</summary>
        private static double Dpi(float resolution) => resolution > 1 ? resolution : 96;

        public static PdfImage Load(string path)
        {
            using (var image = Image.FromFile(path)) return new PdfImage(new Bitmap(image));
        }

        /// <summary>The image for PDFsharp, with its pixels made see-through by the opacity.</summary>
        internal XImage WithOpacity(double opacity)
        {
            var faded = new Bitmap(bitmap.Width, bitmap.Height, PixelFormat.Format32bppArgb);
            using (var graphics = Graphics.FromImage(faded))
            using (var attributes = new ImageAttributes())
            {
                attributes.SetColorMatrix(new ColorMatrix { Matrix33 = (float)opacity });
                graphics.DrawImage(bitmap, new Rectangle(0, 0, bitmap.Width, bitmap.Height), 0, 0, bitmap.Width, bitmap.Height, GraphicsUnit.Pixel, attributes);
            }
            var stream = new MemoryStream();
            faded.Save(stream, ImageFormat.Png);
            faded.Dispose();
            stream.Position = 0;
            return XImage.FromStream(stream);
        }
    }

    public struct PdfColor
    {
        internal readonly XColor Value;

        private PdfColor(XColor value)
        {
            Value = value;
        }

        /// <summary>Red, green and blue from 0 to 255.</summary>
        public static PdfColor FromRgb(double red, double green, double blue)
        {
            return new PdfColor(XColor.FromArgb((int)red, (int)green, (int)blue));
        }
    }

    public sealed class PdfFontFamily
    {
        internal readonly string Name;

        public PdfFontFamily(string name)
        {
            Name = name;
        }
    }

    public sealed class PdfFont
    {
        internal readonly string Name;

        public PdfFont(string name, double size)
        {
            Name = name;
            Size = size;
        }

        /// <summary>0 lets the text fit its space.</summary>
        public double Size { get; set; }
    }

    public enum PdfFontWeight
    {
        Normal,
        Bold,
        ExtraBold
    }

    public enum PdfFontStyle
    {
        Normal,
        Italic
    }

    public enum PdfTextAlignment
    {
        Center
    }

    /// <summary>Text in runs that keep the format in force when each was appended; "\n" and AppendLine break lines.</summary>
    public sealed class PdfFormattedText : IDisposable
    {
        private readonly List<(string Text, XFont Font, XColor Color)> runs = new List<(string, XFont, XColor)>();

        public PdfFontFamily FontFamily { get; set; } = new PdfFontFamily("Helvetica");
        public double FontSize { get; set; } = 12;
        public PdfFontWeight FontWeight { get; set; }
        public PdfFontStyle FontStyle { get; set; }
        public PdfColor Color { get; set; } = PdfColor.FromRgb(0, 0, 0);
        public double Opacity { get; set; } = 1;

        public PdfFormattedText Append(string text)
        {
            FontConfigResolver.Install();
            var style = (FontWeight == PdfFontWeight.Normal ? XFontStyleEx.Regular : XFontStyleEx.Bold) | (FontStyle == PdfFontStyle.Italic ? XFontStyleEx.Italic : XFontStyleEx.Regular);
            runs.Add((text ?? "", new XFont(FontFamily.Name, FontSize, style), XColor.FromArgb((int)Math.Round(Opacity * 255), Color.Value)));
            return this;
        }

        public PdfFormattedText AppendLine(string text)
        {
            return Append(text + "\n");
        }

        public PdfFormattedText Clear()
        {
            runs.Clear();
            return this;
        }

        public double Width => Layout().Select(line => line.Runs.Sum(run => run.Width)).DefaultIfEmpty(0).Max();
        public double Height => Layout().Sum(line => line.Height);

        internal sealed class Line
        {
            public readonly List<(string Text, XFont Font, XColor Color, double Width)> Runs = new List<(string, XFont, XColor, double)>();
            public double Height;
        }

        internal List<Line> Layout()
        {
            var lines = new List<Line> { new Line() };
            using (var measure = XGraphics.CreateMeasureContext(new XSize(1000, 1000), XGraphicsUnit.Point, XPageDirection.Downwards))
            {
                foreach (var run in runs)
                {
                    var parts = run.Text.Replace("\r\n", "\n").Split('\n');
                    for (var index = 0; index < parts.Length; index++)
                    {
                        if (index > 0) lines.Add(new Line());
                        var line = lines[lines.Count - 1];
                        line.Height = Math.Max(line.Height, run.Font.GetHeight());
                        if (parts[index].Length > 0) line.Runs.Add((parts[index], run.Font, run.Color, measure.MeasureString(parts[index], run.Font).Width));
                    }
                }
            }
            if (lines.Count > 1 && lines[lines.Count - 1].Runs.Count == 0) lines.RemoveAt(lines.Count - 1);
            return lines;
        }

        public void Dispose()
        {
            runs.Clear();
        }
    }
}
