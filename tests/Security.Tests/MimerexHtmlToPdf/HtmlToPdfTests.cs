using System;
using System.IO;
using System.Linq;
using System.Text;
using UglyToad.PdfPig;
using Xunit;
using Security.Tests.HtmlToPdfDorsator;

namespace Security.Tests.MimerexHtmlToPdf
{
    public class HtmlToPdfTests
    {
        [Fact]
        public void HtmlToPdf_WritesALandscapePdfWithPageNumbersToTheTempFolder()
        {
            var folder = TestEnv.NewTempDir();
            var name = "report-" + Guid.NewGuid().ToString("N");
            // The program reads its input as UTF-16.
            File.WriteAllText(Path.Combine(folder, name + ".html"), MainClassTests.Html, Encoding.Unicode);

            var (exitCode, output) = TestEnv.Run("HtmlToPdf.exe", "/input " + name + ".html /PageSettings \"PageOrientation=Landscape;Margins=20,20,15,25;PageNumbering=1;\"", workDir: folder);

            Assert.True(exitCode == 0, output);
            var file = Path.Combine(Path.GetTempPath(), name + ".pdf");
            using (var pdf = PdfDocument.Open(file))
            {
                Assert.Equal(2, pdf.NumberOfPages);
                var page = pdf.GetPage(2);
                Assert.Equal(842, page.Width, 0);
                Assert.Equal(595, page.Height, 0);
                Assert.Contains("2/2", page.Text.Replace(" ", ""));
                // A left margin of 20 mm is 56.7 points.
                Assert.True(pdf.GetPage(1).GetWords().Min(word => word.BoundingBox.Left) > 56);
            }
            File.Delete(file);
        }

        [Fact]
        public void HtmlToPdf_MissingInputEndsWithTheConversionErrorCode()
        {
            var (exitCode, output) = TestEnv.Run("HtmlToPdf.exe", "/input missing.html", workDir: TestEnv.NewTempDir());

            Assert.Equal(2, exitCode);
            Assert.Contains("missing.html", output);
        }
    }
}
