// Stand-in for SelectPdf's fonts, colours, templates and page elements (text and images),
// drawn with PDFsharp, with the fonts that FontConfigResolver finds.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using PdfSharp.Drawing;
using PdfSharp.Drawing.Layout;

namespace SelectPdf
{
    public class PdfFont
    {
        readonly string family;
        readonly XFontStyleEx style;

        internal PdfFont(string family, XFontStyleEx style, float size)
        {
            this.family = family;
            this.style = style;
            Size = size;
        }

        internal static PdfFont FromStandard(PdfStandardFont font)
        {
            var name = font.ToString();
            var family = name.StartsWith("Courier") ? "Courier" : name.StartsWith("Times") ? "Times" : "Helvetica";
            var style = (name.Contains("Bold") ? XFontStyleEx.Bold : 0) | (name.Contains("Oblique") || name.Contains("Italic") ? XFontStyleEx.Italic : 0);
            return new PdfFont(family, style, 10);
        }

        public float Size { get; set; }

        /// <summary>Line height in points.</summary>
        public float Height => (float)XFont.GetHeight();

        public float GetTextWidth(string text)
        {
            using (var measure = XGraphics.CreateMeasureContext(new XSize(1000, 1000), XGraphicsUnit.Point, XPageDirection.Downwards))
                return (float)measure.MeasureString(text, XFont).Width;
        }

        internal XFont XFont
        {
            get
            {
                FontConfigResolver.Install();
                return new XFont(family, Size, style);
            }
        }
    }

    public class PdfColor
    {
        internal readonly Color Color;

        PdfColor(Color color) => Color = color;

        public static implicit operator PdfColor(Color color) => new PdfColor(color);
    }

    /// <summary>
    /// Content repeated on every page of its document: drawn onto each page when the document is
    /// saved, with {page_number} and {total_pages} filled in per page.
    /// </summary>
    public class PdfTemplate
    {
        internal readonly RectangleF Bounds;
        internal readonly List<PdfPageElement> Elements = new List<PdfPageElement>();

        internal PdfTemplate(RectangleF bounds) => Bounds = bounds;

        public float Width => Bounds.Width;

        /// <summary>True draws the template behind the page content, False over it.</summary>
        public bool Background { get; set; }

        public void Add(PdfPageElement element) => Elements.Add(element);
    }

    /// <summary>A text or image element: position and size in points, from the top-left corner of its area.</summary>
    public abstract class PdfPageElement
    {
        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }

        /// <summary>Opacity from 0 (invisible) to 100 (opaque).</summary>
        public int Transparency { get; set; } = 100;

        /// <summary>Draws the element with its X and Y taken from the top-left corner of area.</summary>
        internal abstract void Draw(XGraphics graphics, RectangleF area, int pageNumber, int totalPages);
    }

    public class PdfTextElement : PdfPageElement
    {
        readonly string text;

        public PdfTextElement(float x, float y, string text, PdfFont font)
        {
            X = x;
            Y = y;
            this.text = text;
            Font = font;
        }

        public PdfTextElement(float x, float y, float width, float height, string text, PdfFont font, PdfColor color) : this(x, y, text, font)
        {
            Width = width;
            Height = height;
            ForeColor = color;
        }

        public PdfFont Font { get; set; }
        public PdfColor ForeColor { get; set; }

        /// <summary>Degrees the text is turned about its middle, counter-clockwise on the page.</summary>
        public float Direction { get; set; }

        internal override void Draw(XGraphics graphics, RectangleF area, int pageNumber, int totalPages)
        {
            var color = ForeColor?.Color ?? Color.Black;
            var brush = new XSolidBrush(XColor.FromArgb(Math.Max(0, Math.Min(100, Transparency)) * 255 / 100, color.R, color.G, color.B));
            var width = Width > 0 ? Width : area.Width - X;
            var height = Height > 0 ? Height : area.Height - Y;
            var value = text.Replace("{page_number}", pageNumber.ToString()).Replace("{total_pages}", totalPages.ToString());
            var state = graphics.Save();
            var size = graphics.MeasureString(value, Font.XFont);
            graphics.RotateAtTransform(-Direction, new XPoint(area.X + X + size.Width / 2, area.Y + Y + size.Height / 2));
            new XTextFormatter(graphics).DrawString(value, Font.XFont, brush, new XRect(area.X + X, area.Y + Y, Math.Max(width, 1), Math.Max(height, 1)));
            graphics.Restore(state);
        }
    }

    public class PdfImageElement : PdfPageElement
    {
        readonly Image image;

        public PdfImageElement(float x, float y, float width, float height, Image image)
        {
            X = x;
            Y = y;
            Width = width;
            Height = height;
            this.image = image;
        }

        /// <summary>The image keeps its size at its own resolution (96 dpi when it has none).</summary>
        public PdfImageElement(float x, float y, Image image)
            : this(x, y, image.Width * 72f / Dpi(image.HorizontalResolution), image.Height * 72f / Dpi(image.VerticalResolution), image)
        {
        }

        static float Dpi(float resolution) => resolution > 0 ? resolution : 96;

        internal override void Draw(XGraphics graphics, RectangleF area, int pageNumber, int totalPages)
        {
            var stream = new MemoryStream();
            if (Transparency >= 100)
                image.Save(stream, ImageFormat.Png);
            else
                using (var faded = new Bitmap(image.Width, image.Height, PixelFormat.Format32bppArgb))
                {
                    using (var g = Graphics.FromImage(faded))
                    using (var attributes = new ImageAttributes())
                    {
                        attributes.SetColorMatrix(new ColorMatrix { Matrix33 = Math.Max(0, Transparency) / 100f });
                        g.DrawImage(image, new Rectangle(0, 0, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes);
                    }
                    faded.Save(stream, ImageFormat.Png);
                }
            stream.Position = 0;
            using (var picture = XImage.FromStream(stream))
                graphics.DrawImage(picture, area.X + X, area.Y + Y, Width, Height);
        }
    }
}
