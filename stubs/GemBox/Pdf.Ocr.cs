// Stand-in for GemBox.Pdf.Ocr: tesseract reads the pages (rendered by pdftoppm when the input is a
// PDF) and writes a searchable PDF, which is loaded as the result.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace GemBox.Pdf.Ocr
{
    public sealed class OcrReadOptions
    {
        public IList<string> Languages { get; } = new List<string>();

        /// <summary>The folder of *.traineddata files; a relative path is taken from the program's folder.</summary>
        public string TesseractDataPath { get; set; }
    }

    public static class OcrReader
    {
        public static PdfDocument Read(string fileName, OcrReadOptions options)
        {
            var folder = Tools.NewTempFolder();
            try
            {
                var input = fileName;
                if (string.Equals(Path.GetExtension(fileName), ".pdf", StringComparison.OrdinalIgnoreCase))
                {
                    if (Tools.Run("pdftoppm", "-r 300 -png " + Tools.Quote(fileName) + " " + Tools.Quote(Path.Combine(folder, "page")), out var log) != 0)
                        throw new InvalidOperationException("pdftoppm: " + log);
                    input = Path.Combine(folder, "pages.txt");
                    File.WriteAllLines(input, Directory.GetFiles(folder, "page*.png").OrderBy(page => page, StringComparer.Ordinal));
                }
                var data = options.TesseractDataPath;
                if (!string.IsNullOrEmpty(data) && !Path.IsPathRooted(data)) data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, data);
                // A path written with backslashes (bin\ocr_data) names the folder with slashes for tesseract here.
                if (Path.DirectorySeparatorChar == '/') data = data?.Replace('\\', '/');
                var arguments = Tools.Quote(input) + " " + Tools.Quote(Path.Combine(folder, "result"))
                    + (options.Languages.Count > 0 ? " -l " + Tools.Quote(string.Join("+", options.Languages)) : "")
                    + (Directory.Exists(data) ? " --tessdata-dir " + Tools.Quote(data) : "") + " pdf";
                if (Tools.Run("tesseract", arguments, out var output) != 0) throw new InvalidOperationException("tesseract: " + output);
                return PdfDocument.Load(Path.Combine(folder, "result.pdf"));
            }
            finally { Tools.DeleteFolder(folder); }
        }
    }
}
