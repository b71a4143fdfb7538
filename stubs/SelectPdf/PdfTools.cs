// Stand-in for SelectPdf's PDF tools: page images through poppler's pdftoppm, text through PdfPig.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using UglyToad.PdfPig;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.DocumentLayoutAnalysis;

namespace SelectPdf
{
    public class PdfTool
    {
        internal byte[] Bytes;
        internal string Password;

        /// <summary>First page of the range, from 1.</summary>
        public int StartPageNumber { get; set; } = 1;

        /// <summary>Last page of the range; 0 is the last page of the document.</summary>
        public int EndPageNumber { get; set; }

        public void Load(string fileName) => Load(File.ReadAllBytes(fileName), null);

        public void Load(string fileName, string password) => Load(File.ReadAllBytes(fileName), password);

        public void Load(byte[] fileBytes) => Load(fileBytes, null);

        /// <summary>A missing or wrong password throws here, with "password" in the message.</summary>
        public void Load(byte[] fileBytes, string password)
        {
            Open(fileBytes, password).Dispose();
            Bytes = fileBytes;
            Password = password;
        }

        public int GetPageCount()
        {
            using (var document = Open(Bytes, Password))
                return document.NumberOfPages;
        }

        internal int LastPage => EndPageNumber > 0 ? EndPageNumber : GetPageCount();

        internal static UglyToad.PdfPig.PdfDocument Open(byte[] bytes, string password)
        {
            try
            {
                return UglyToad.PdfPig.PdfDocument.Open(bytes, new ParsingOptions { Password = password ?? "" });
            }
            catch (UglyToad.PdfPig.Exceptions.PdfDocumentEncryptedException e)
            {
                throw new Exception("The PDF document needs a valid password: " + e.Message, e);
            }
        }
    }

    public class PdfRasterizer : PdfTool
    {
        public PdfRasterizerColorSpace ColorSpace { get; set; }

        /// <summary>Dots per inch.</summary>
        public int Resolution { get; set; } = 72;

        /// <summary>JPEG gives JPEG pages; anything else PNG.</summary>
        public ImageFormat ImagesFormat { get; set; } = ImageFormat.Png;

        /// <summary>Plain bitmaps, copied out of the page files: Mono's PictureBox draws nothing for an image still read from its file's stream.</summary>
        public Image[] ConvertToImages() => Rasterize(ImageFormat.Jpeg.Equals(ImagesFormat) ? "-jpeg" : "-png",
            files => files.Select(file =>
            {
                using (var page = Image.FromStream(new MemoryStream(File.ReadAllBytes(file))))
                {
                    var image = new Bitmap(page);
                    image.SetResolution(page.HorizontalResolution, page.VerticalResolution);
                    return (Image)image;
                }
            }).ToArray());

        /// <summary>All pages of the range as one multi-page TIFF file, joined by libtiff's tiffcp.</summary>
        public byte[] ConvertToTiff() => Rasterize("-tiff", files =>
        {
            var output = Path.Combine(Path.GetDirectoryName(files[0]), "pages.tiff");
            Run("tiffcp", string.Concat(files.Select(file => "\"" + file + "\" ")) + "\"" + output + "\"");
            return File.ReadAllBytes(output);
        });

        /// <summary>Runs pdftoppm on the page range and hands on its page files, in page order.</summary>
        T Rasterize<T>(string format, Func<string[], T> read)
        {
            var folder = Path.Combine(Path.GetTempPath(), "selectpdf-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                var input = Path.Combine(folder, "in.pdf");
                File.WriteAllBytes(input, Bytes);
                var arguments = new StringBuilder(format + " -r " + Resolution + " -f " + StartPageNumber + " -l " + LastPage);
                if (ColorSpace == PdfRasterizerColorSpace.GrayScale)
                    arguments.Append(" -gray");
                if (!string.IsNullOrEmpty(Password))
                    arguments.Append(" -opw \"" + Password + "\" -upw \"" + Password + "\"");
                arguments.Append(" \"" + input + "\" \"" + Path.Combine(folder, "page") + "\"");
                Run("pdftoppm", arguments.ToString());
                return read(Directory.GetFiles(folder, "page-*").OrderBy(file => file, StringComparer.Ordinal).ToArray());
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        static void Run(string program, string arguments)
        {
            var psi = new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardError = true };
            using (var process = Process.Start(psi))
            {
                var error = process.StandardError.ReadToEnd();
                process.WaitForExit();
                if (process.ExitCode != 0)
                    throw new Exception(program + ": " + error.Trim());
            }
        }
    }

    public class PdfToText : PdfTool
    {
        /// <summary>Original: words keep their place on the line and lines their order on the page.</summary>
        public TextLayout Layout { get; set; }

        /// <summary>True leaves out text outside the page.</summary>
        public bool ClipText { get; set; }

        public void SaveText(string fileName) => File.WriteAllText(fileName, string.Join("\f", PageTexts()), Encoding.UTF8);

        public void SaveHtml(string fileName) => File.WriteAllText(fileName,
            "<html><head><meta charset=\"utf-8\"></head><body>\n"
            + string.Concat(PageTexts().Select(text => "<pre>" + WebUtility.HtmlEncode(text) + "</pre>\n"))
            + "</body></html>\n", Encoding.UTF8);

        IEnumerable<string> PageTexts()
        {
            using (var document = Open(Bytes, Password))
                for (var number = StartPageNumber; number <= LastPage; number++)
                    yield return PageText(document.GetPage(number));
        }

        /// <summary>Words grouped into lines by baseline, each word at its column (by the page's mean letter width).</summary>
        string PageText(Page page)
        {
            var words = Words(page).Where(word => !ClipText || word.BoundingBox.Left >= 0 && word.BoundingBox.Right <= page.Width && word.BoundingBox.Bottom >= 0 && word.BoundingBox.Top <= page.Height).ToList();
            if (words.Count == 0)
                return "";
            var letterWidth = words.Sum(word => word.BoundingBox.Width) / Math.Max(1, words.Sum(word => word.Text.Length));
            var lines = new List<List<Word>>();
            foreach (var word in words.OrderByDescending(word => word.BoundingBox.Bottom))
            {
                var line = lines.LastOrDefault();
                if (line != null && Math.Abs(line[0].BoundingBox.Bottom - word.BoundingBox.Bottom) < word.BoundingBox.Height / 2)
                    line.Add(word);
                else
                    lines.Add(new List<Word> { word });
            }
            var text = new StringBuilder();
            foreach (var line in lines)
            {
                var row = new StringBuilder();
                foreach (var word in line.OrderBy(word => word.BoundingBox.Left))
                {
                    var column = (int)(word.BoundingBox.Left / letterWidth);
                    row.Append(' ', Math.Max(row.Length == 0 ? 0 : 1, column - row.Length)).Append(word.Text);
                }
                text.AppendLine(row.ToString());
            }
            return text.ToString();
        }

        /// <summary>
        /// The letters in the order the content shows them, cut into words at each space and where the pen jumps
        /// (a fifth of the letter's size or more): an OCR layer's words lie along the scan's slant, so letters
        /// sorted by place (PdfPig's GetWords) mix neighbouring words.
        /// </summary>
        static IEnumerable<Word> Words(Page page)
        {
            var letters = new List<Letter>();
            foreach (var letter in page.Letters)
            {
                if (letters.Count > 0 && (string.IsNullOrWhiteSpace(letter.Value) || Distances.Euclidean(letters.Last().EndBaseLine, letter.StartBaseLine) >= letter.PointSize / 5))
                {
                    yield return new Word(letters);
                    letters = new List<Letter>();
                }
                if (!string.IsNullOrWhiteSpace(letter.Value))
                    letters.Add(letter);
            }
            if (letters.Count > 0)
                yield return new Word(letters);
        }
    }
}
