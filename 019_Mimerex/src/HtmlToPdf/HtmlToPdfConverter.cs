using System.Drawing;
using System.IO;
using System.Text;
using SelectPdf;

namespace Mimerex.HtmlToPdf
{
    /// <summary>
    /// Converts HTML file to PDF.
    /// </summary>
    public class HtmlToPdfConverter
    {
        // We need 'using' version of HtmlToPdf but SelectPdf 'Remove independency on WinForms' version does not have one.
        SelectPdf.HtmlToPdf converter;

        bool ShowPageNumbers;
        readonly string licenceKey = "YOUR_SELECTPDF_LICENSE_KEY";
        public HtmlToPdfConverter(PageSettings pageSettings)
        {
            GlobalProperties.LicenseKey = licenceKey;
            converter = new SelectPdf.HtmlToPdf();

            SetUpConverter(pageSettings);
        }

        public void Convert(string file)
        {
            // Create page numbering if needed.
            if (ShowPageNumbers)
            {
                var pageNumberText = new PdfTextSection(0, 10, "{page_number} / {total_pages}", new Font("Arial", 8));
                pageNumberText.HorizontalAlign = PdfTextHorizontalAlign.Center;
                converter.Footer.Add(pageNumberText);
                converter.Options.DisplayFooter = true;
                converter.Options.MarginBottom -= MilimetersToPoints(10); // If page numbering is there we need to move content a bit down so it will have a space where to put page numbering.
            }

            var mergedDoc = new PdfDocument();

            // read html from file
            var html = ReadHtmlFile(file);

            // convert html to pdf.
            var doc = converter.ConvertHtmlString(html);
            mergedDoc.Append(doc);

            // save generated pdf to memory. 
            byte[] pdf = mergedDoc.Save();
            mergedDoc.Close();
            doc.Close();

            // Save pdf memory to file.
            var pdfFile = Path.GetTempPath() + "/" + Path.GetFileNameWithoutExtension(file) + ".pdf";

            SavePdfFile(pdfFile, pdf);
        }

        /// <summary>
        /// Setup converter setting.
        /// </summary>
        void SetUpConverter(PageSettings pageSettings)
        {
            // set converter options.
            converter.Options.PdfPageSize = PdfPageSize.A4;
            converter.Options.PdfPageOrientation = pageSettings.PageOrientation == PageSettings.Orientation.Portrait
                ? PdfPageOrientation.Portrait
                : PdfPageOrientation.Landscape;

            converter.Options.MarginLeft = MilimetersToPoints(pageSettings.MarginLeft);
            converter.Options.MarginRight = MilimetersToPoints(pageSettings.MarginRight); ;
            converter.Options.MarginTop = MilimetersToPoints(pageSettings.MarginTop);
            converter.Options.MarginBottom = MilimetersToPoints(pageSettings.MarginBottom);

            // Do NOT scale content. We use scaling to add or remove columns in order to fit them to page. We use 730 is because
            // in some cases 710 rendered good output and in some cases it did not. For some reason it was randomly changing when we ran
            // same version of the app multiple times. Looking at 'prints\cinnost_pels' case it seems that 710, 720 and 730 all three
            // fail for that case BUT 740, 750 and higher values work. So it seems 730 is on boarder. The funny thing is that java
            // which it uses below 730 works mostly but 'column merging' and similar cases fail.
            converter.Options.WebPageWidth = 730;

            ShowPageNumbers = pageSettings.ShowPageNumbers;
        }

        /// <summary>
        /// Converts milimeters to Pdf points.
        /// </summary>
        int MilimetersToPoints(int mm)
        {
            const double millimetersInInch = 25.4;
            const double pointsInInch = 72;

            return (int)(mm * pointsInInch / millimetersInInch);
        }

        /// <summary>
        /// Reads html from file.
        /// </summary>
        string ReadHtmlFile(string file)
        {
            return File.ReadAllText(file, Encoding.Unicode); 
        }

        /// <summary>
        /// Saves pdf file.
        /// </summary>
        void SavePdfFile(string fileName, byte[] content)
        {
            File.WriteAllBytes(fileName, content);

        }
    }
}
