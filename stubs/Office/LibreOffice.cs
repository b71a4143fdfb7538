// Stand-in for the conversion engine behind Word, Excel and PowerPoint automation, and behind the
// GemBox stand-in's Office conversions (this file is built into both): headless LibreOffice
// (Debian's libreoffice-writer-nogui, -calc-nogui, -impress-nogui), run with a fresh profile for
// each call.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace OfficeStandIn
{
    internal static class LibreOffice
    {
        /// <summary>
        /// Converts the file at input into outputPath. format is soffice's --convert-to argument:
        /// an extension, optionally followed by ":filter" and ":filter options"; inputFilter names the
        /// import filter where the file's type alone does not choose it.
        /// </summary>
        public static void Convert(string input, string outputPath, string format, string inputFilter = null)
        {
            string work = NewFolder();
            string inFolder = Path.Combine(work, "in");
            string outFolder = Path.Combine(work, "out");
            Directory.CreateDirectory(inFolder);
            try
            {
                // The file is converted where it lies, so that pictures it links are found. A path
                // that only the managed file API resolves (MONO_IOMAP: another case) is copied.
                string source = Path.GetFullPath(input.Replace('\\', '/'));
                if (!File.Exists(source))
                {
                    source = Path.Combine(inFolder, Path.GetFileName(source));
                    File.Copy(input, source);
                }
                var start = new ProcessStartInfo("soffice")
                {
                    UseShellExecute = false,
                    RedirectStandardOutput = true,
                    RedirectStandardError = true,
                    Arguments = "--headless --norestore --nologo --nolockcheck " +
                                Quote("-env:UserInstallation=file://" + Path.Combine(work, "profile")) +
                                (inputFilter == null ? "" : " " + Quote("--infilter=" + inputFilter)) +
                                " --convert-to " + Quote(format) + " --outdir " + Quote(outFolder) + " " + Quote(source)
                };
                using (var process = Process.Start(start))
                {
                    string messages = process.StandardOutput.ReadToEnd() + process.StandardError.ReadToEnd();
                    process.WaitForExit();
                    string extension = "." + format.Split(':')[0];
                    string[] files = Directory.Exists(outFolder) ? Directory.GetFiles(outFolder) : new string[0];
                    string produced = files.FirstOrDefault(file => file.EndsWith(extension, StringComparison.OrdinalIgnoreCase));
                    if (produced == null)
                        throw new COMException("LibreOffice could not convert " + input + " to " + format + ": " + messages.Trim());
                    File.Copy(produced, outputPath, true);
                    // Pictures that an HTML export writes as files of their own go beside the page.
                    string folder = Path.GetDirectoryName(Path.GetFullPath(outputPath.Replace('\\', '/')));
                    foreach (string companion in files.Where(file => file != produced))
                        File.Copy(companion, Path.Combine(folder, Path.GetFileName(companion)), true);
                }
            }
            finally
            {
                try { Directory.Delete(work, true); } catch (IOException) { }
            }
        }

        /// <summary>A new folder for temporary files.</summary>
        public static string NewFolder() =>
            Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "OfficeStandIn-" + Guid.NewGuid().ToString("N"))).FullName;

        /// <summary>PDF export with the PDF/A-1 option when asked for.</summary>
        public static string PdfFormat(string filter, bool pdfA) =>
            pdfA ? "pdf:" + filter + ":{\"SelectPdfVersion\":{\"type\":\"long\",\"value\":\"1\"}}" : "pdf";

        private static string Quote(string value) => "\"" + value.Replace("\"", "\\\"") + "\"";
    }
}
