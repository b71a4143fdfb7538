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
    /// 013 dispatches (024's enActionType).
    /// </summary>
    public class ContextMenuTests
    {
        /// <summary>Each command of the menu in turn: menu text → the started command line.</summary>
        static Dictionary<string, string> InvokeAll(string handler, params string[] files)
        {
            string output = TestEnv.Run("ShellDriver.exe", handler + string.Concat(files.Select(f => " \"" + f + "\"")) + " --invoke all --wait 0").Output;
            var texts = Regex.Matches(output, @"^  +(\d+)  (.+)$", RegexOptions.Multiline).Cast<Match>().ToDictionary(m => m.Groups[1].Value, m => m.Groups[2].Value);
            Assert.NotEmpty(texts);
            return Regex.Matches(output, @"^invoke (\d+): (started: .+|nothing started)$", RegexOptions.Multiline).Cast<Match>()
                .ToDictionary(m => texts[m.Groups[1].Value], m => m.Groups[2].Value);
        }

        static string File(string dir, string name)
        {
            string path = Path.Combine(dir, name);
            System.IO.File.WriteAllText(path, "x");
            return path;
        }

        [Fact]
        public void EditorMenuOfAPdfStartsEachAction()
        {
            string pdf = File(TestEnv.NewTempDir(), "a b.pdf");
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
        }

        [Fact]
        public void ConverterMenuOfTwoFilesAndOfAPdfStartsEachAction()
        {
            string dir = TestEnv.NewTempDir();
            string txt = File(dir, "note.txt"), pdf = File(dir, "a b.pdf");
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
        }
    }
}
