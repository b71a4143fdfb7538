using System.IO;
using UglyToad.PdfPig;
using Xunit;
using HtmlToPdfDorsator;

namespace Security.Tests.HtmlToPdfDorsator
{
    public class MainClassTests
    {
        /// <summary>Two pages (a forced break), an image (a one-pixel PNG, drawn 80 x 40) and a table.</summary>
        internal const string Html = "<html><body><h1>Report</h1>"
            + "<img width='80' height='40' src='data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP8z8DwHwAFBQIAX8jx0gAAAABJRU5ErkJggg=='>"
            + "<table border='1'><tr><th>Asset</th><th>Site</th></tr><tr><td>Router R-17</td><td>Lisbon</td></tr></table>"
            + "<h2 style='page-break-before: always'>Notes</h2></body></html>";

        [Fact]
        public void Run_WritesAnA4PdfBesideTheHtml()
        {
            var html = Path.Combine(TestEnv.NewTempDir(), "report.html");
            File.WriteAllText(html, Html);

            Assert.Equal(1, MainClass.Run(html));

            using (var pdf = PdfDocument.Open(Path.ChangeExtension(html, ".pdf")))
            {
                Assert.Equal(2, pdf.NumberOfPages);
                var page = pdf.GetPage(1);
                Assert.Equal(595, page.Width, 0);
                Assert.Equal(842, page.Height, 0);
                Assert.Contains("Router R-17", string.Join(" ", page.GetWords()));
                Assert.NotEmpty(page.GetImages());
            }
        }

        [Fact]
        public void Run_ReturnsZeroWhenTheHtmlIsMissing()
        {
            Assert.Equal(0, MainClass.Run(Path.Combine(TestEnv.NewTempDir(), "missing.html")));
        }
    }
}
