using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;

namespace Security.Tests.ShellExt
{
    /// <summary>
    /// The context menus of 017 (Editor) and 022 (Converter) through the shell driver: every command
    /// starts PeldeNor.PdfProcess.exe (the reader for View) with the selection and the action number
    /// 013 dispatches (024's enActionType), and 013 does the job.
    /// </summary>
    public class ContextMenuTests
    {
        static string Driver(string handler, IEnumerable<string> files, string options = "") =>
            TestEnv.Run("ShellDriver.exe", handler + string.Concat(files.Select(f => " \"" + f + "\"")) + options).Output;

        /// <summary>The menu the driver printed: offset → text.</summary>
        static Dictionary<string, string> Menu(string output) =>
            Regex.Matches(output, @"^ {2,}(\d+)  (.+)$", RegexOptions.Multiline).Cast<Match>().ToDictionary(m => m.Groups[1].Value, m => m.Groups[2].Value);

        /// <summary>Each command of the menu in turn: menu text → the started command line.</summary>
        static Dictionary<string, string> InvokeAll(string handler, params string[] files)
        {
            string output = Driver(handler, files, " --invoke all --wait 0");
            var menu = Menu(output);
            return Regex.Matches(output, @"^invoke (\d+): (started: .+|nothing started)$", RegexOptions.Multiline).Cast<Match>()
                .ToDictionary(m => menu[m.Groups[1].Value], m => m.Groups[2].Value);
        }

        static string Invoke(string handler, string file, string text, int waitSeconds) =>
            Driver(handler, new[] { file }, " --invoke " + Menu(Driver(handler, new[] { file })).Single(i => i.Value == text).Key + " --wait " + waitSeconds);

        static string NewFile(string dir, string name)
        {
            string path = Path.Combine(dir, name);
            File.WriteAllText(path, "Hello shell");
            return path;
        }

        /// <summary>A one-page PDF made by LibreOffice.</summary>
        static string NewPdf(string dir)
        {
            string txt = NewFile(dir, "a b.txt");
            TestEnv.Run("soffice", "--headless --convert-to pdf --outdir \"" + dir + "\" \"" + txt + "\"");
            return Path.Combine(dir, "a b.pdf");
        }

        [Fact]
        public void EditorMenuOfAPdfStartsEachAction()
        {
            string pdf = NewPdf(TestEnv.NewTempDir());
            string process = "started: PeldeNor.PdfProcess.exe \"" + pdf + "\" ";
            var expected = new Dictionary<string, string>
            {
                ["View Pdf"] = "started: PeldeNor.PdfReader.exe \"" + pdf + "\" \"25\"",
                ["Print Pdf"] = process + "\"24\"",
                ["Split into multiple Pdf files"] = process + "\"10\"",
                ["Merge with other Documents"] = process + "\"11\"",
                ["Insert, Rotate, Organize pages in Pdf"] = process + "\"12\"",
                ["Insert, Extract, Remove files from Pdf"] = process + "\"20\"",
                ["Insert Bates to Pdf"] = process + "\"21\"",
                ["Insert Page Number to Pdf"] = process + "\"14\"",
                ["Insert Watermark to Pdf"] = process + "\"15\"",
                ["Insert Digital Signature to Pdf"] = process + "\"22\"",
                ["Encrypt and Lock Pdf"] = process + "\"16\"",
                ["Decrypt and Unlock Pdf"] = process + "\"17\"",
                ["Extract Images from Pdf"] = process + "\"23\"",
                ["Convert to Word 'a b.docx'"] = process + "\"13\"",
                ["Convert Pdf pages to Images"] = process + "\"18\"",
                ["Convert Pdf pages to Text or Html"] = process + "\"19\"",
                ["Pdf Output Settings..."] = process + "\"6\"",
                ["OCR"] = process + "\"26\"",
            };
            Assert.Equal(expected.OrderBy(e => e.Key), InvokeAll("PeldeNor.PdfEditorPlugin.dll", pdf).OrderBy(e => e.Key));

            // 013 saves the Word document beside the PDF, then shows its message (ended after 20 s).
            Invoke("PeldeNor.PdfEditorPlugin.dll", pdf, "Convert to Word 'a b.docx'", 20);
            Assert.True(File.Exists(pdf + ".docx"));
        }

        [Fact]
        public void ConverterMenuOfTwoFilesAndOfAPdfStartsEachAction()
        {
            string dir = TestEnv.NewTempDir();
            string txt = NewFile(dir, "note.txt"), pdf = NewPdf(dir);
            string both = "started: PeldeNor.PdfProcess.exe \"" + txt + "\" \"" + pdf + "\" ";
            var expected = new Dictionary<string, string>
            {
                ["Instant '<FileName>.pdf'"] = both + "\"1\"",
                ["Save to Pdf (Advanced)..."] = both + "\"2\"",
                ["Combine to One Pdf"] = both + "\"3\"",
                ["Append to Pdf"] = both + "\"4\"",
                ["Email as Pdf"] = both + "\"5\"",
                ["Pdf Output Settings..."] = both + "\"6\"",
            };
            Assert.Equal(expected.OrderBy(e => e.Key), InvokeAll("PeldeNor.PdfConverterPlugin.dll", txt, pdf).OrderBy(e => e.Key));
            Assert.Equal("started: PeldeNor.PdfProcess.exe \"" + pdf + "\" \"13\"", InvokeAll("PeldeNor.PdfConverterPlugin.dll", pdf)["Convert to Word 'a b.docx'"]);

            // 013 converts the text file to a PDF beside it and ends.
            Invoke("PeldeNor.PdfConverterPlugin.dll", txt, "Instant 'note.pdf'", 60);
            Assert.True(File.Exists(Path.Combine(dir, "note.pdf")));
        }
    }
}
