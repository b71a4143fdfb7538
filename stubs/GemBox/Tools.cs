// Stand-in for GemBox (all components): the outside programs the stand-in works through.
// Headless LibreOffice converts Office files (LibreOffice.cs of the Office stand-in), qpdf decrypts
// and re-encrypts loaded PDF files, pdftoppm renders pages, tesseract reads text from scans.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using GemBox.Pdf.Security;

namespace GemBox
{
    internal static class Tools
    {
        /// <summary>The component licence keys the program sets, by component; nothing checks them.</summary>
        public static readonly System.Collections.Generic.Dictionary<string, string> LicenseKeys = new System.Collections.Generic.Dictionary<string, string>();

        public static int Run(string program, string arguments)
        {
            return Run(program, arguments, out _);
        }

        public static int Run(string program, string arguments, out string output)
        {
            var start = new ProcessStartInfo(program, arguments)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
                CreateNoWindow = true
            };
            using (var process = Process.Start(start))
            {
                var error = process.StandardError.ReadToEndAsync();
                output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                if (process.ExitCode != 0) output += error.Result;
                return process.ExitCode;
            }
        }

        public static string Quote(string argument)
        {
            return "\"" + argument.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
        }

        public static string NewTempFolder()
        {
            var folder = Path.Combine(Path.GetTempPath(), "gembox-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        public static void DeleteFolder(string folder)
        {
            try { Directory.Delete(folder, true); } catch (IOException) { } catch (UnauthorizedAccessException) { }
        }

        /// <summary>Converts a file with headless LibreOffice (as the Office stand-in does) and returns the bytes written.</summary>
        public static byte[] LibreOfficeConvert(string inputFile, string extension, string filter, string inputFilter = null)
        {
            var folder = NewTempFolder();
            try
            {
                var output = Path.Combine(folder, "converted." + extension);
                OfficeStandIn.LibreOffice.Convert(inputFile, output, filter == null ? extension : extension + ":" + filter, inputFilter);
                return File.ReadAllBytes(output);
            }
            finally { DeleteFolder(folder); }
        }

        /// <summary>The PDF export filter options that LibreOffice takes for conformance level and image resolution.</summary>
        public static string PdfExportFilter(string filterName, int pdfAPart, int imageDpi)
        {
            var options = new StringBuilder("{\"ExportBookmarks\":{\"type\":\"boolean\",\"value\":\"true\"}");
            if (pdfAPart > 0) options.Append(",\"SelectPdfVersion\":{\"type\":\"long\",\"value\":\"" + pdfAPart + "\"}");
            if (imageDpi > 0)
                options.Append(",\"ReduceImageResolution\":{\"type\":\"boolean\",\"value\":\"true\"},\"MaxImageResolution\":{\"type\":\"long\",\"value\":\"" + imageDpi + "\"}");
            return filterName + ":" + options.Append("}");
        }

        public static byte[] WithTempFile(byte[] content, string extension, Func<string, byte[]> work)
        {
            var folder = NewTempFolder();
            try
            {
                var file = Path.Combine(folder, "file" + extension);
                File.WriteAllBytes(file, content);
                return work(file);
            }
            finally { DeleteFolder(folder); }
        }

        public static bool QpdfIsEncrypted(byte[] pdf)
        {
            return WithTempFile(pdf, ".pdf", file => Run("qpdf", "--is-encrypted " + Quote(file)) == 0 ? pdf : null) != null;
        }

        /// <summary>The decrypted file, or null when the password opens nothing.</summary>
        public static byte[] QpdfDecrypt(byte[] pdf, string password)
        {
            return WithTempFile(pdf, ".pdf", file =>
            {
                var output = file + ".plain.pdf";
                var code = Run("qpdf", "--password=" + Quote(password) + " --decrypt " + Quote(file) + " " + Quote(output));
                return (code == 0 || code == 3) && File.Exists(output) ? File.ReadAllBytes(output) : null;
            });
        }

        /// <summary>Gives a plain file the encryption of the file it was loaded from.</summary>
        public static byte[] QpdfCopyEncryption(byte[] plain, byte[] encryptedSource, string password)
        {
            return WithTempFile(encryptedSource, ".pdf", source => WithTempFile(plain, ".pdf", file =>
            {
                var output = file + ".enc.pdf";
                var code = Run("qpdf", Quote(file) + " --copy-encryption=" + Quote(source) + " --encryption-file-password=" + Quote(password) + " " + Quote(output), out var log);
                if ((code != 0 && code != 3) || !File.Exists(output)) throw new InvalidOperationException("qpdf: " + log);
                return File.ReadAllBytes(output);
            }));
        }

        /// <summary>The permissions of an encrypted file, from the P value qpdf shows (PDF 32000-1, table 22).</summary>
        public static PdfUserAccessPermissions QpdfPermissions(byte[] encryptedSource, string password)
        {
            var output = "";
            WithTempFile(encryptedSource, ".pdf", file => { Run("qpdf", "--show-encryption --password=" + Quote(password) + " " + Quote(file), out output); return null; });
            var line = output.Split('\n').FirstOrDefault(text => text.StartsWith("P = "));
            var p = line == null ? -1 : int.Parse(line.Substring(4).Trim());
            var bits = new[] { 4, 8, 16, 32, 256, 512, 1024, 2048 };
            var permissions = new[] { PdfUserAccessPermissions.Printing, PdfUserAccessPermissions.ModifyingContents, PdfUserAccessPermissions.ExtractingContent,
                PdfUserAccessPermissions.AnnotatingAndFormFilling, PdfUserAccessPermissions.FillingFormFields, PdfUserAccessPermissions.AccessibilitySupport,
                PdfUserAccessPermissions.AssemblyDocument, PdfUserAccessPermissions.GoodQualityPrinting };
            PdfUserAccessPermissions result = 0;
            for (var index = 0; index < bits.Length; index++)
                if ((p & bits[index]) != 0) result |= permissions[index];
            return result;
        }
    }
}
