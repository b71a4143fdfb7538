/*
 * Converts an HTML file into a PDF beside it with the same name. The file is parsed as UTF-8,
 * written back to a string, rendered by the SelectPdf converter as A4 portrait using print CSS,
 * and saved. Any exception turns into a 0 result instead of propagating.
 */
using System;
using System.IO;
using HtmlAgilityPack;
using SelectPdf;

namespace HtmlToPdfDorsator
{
	public static class MainClass
	{
        /// <summary>
        ///		HTMLファイルを同じ名前のPDFファイルに変換する
        /// </summary>
        /// <returns>成功時は1、失敗時は0</returns>
        /// <param name="ahtml">HTMLファイルのパス</param>
        public static int Run(string ahtml)
        {
            try
            {
                HtmlDocument doc = new HtmlDocument();
                doc.Load(ahtml, System.Text.Encoding.UTF8);

                string reg = default(string);
                string pdf = default(string);
                using (StringWriter w = new StringWriter())
                {
                    // The converter takes markup as a string, so the parsed document is serialized
                    // back to text here.
                    doc.Save(w);
                    reg = w.ToString();
                }

                // Margins are set on three sides only; the bottom margin keeps the converter's
                // default.
                HtmlToPdf to = new HtmlToPdf(){ //Converter
                    Options = //Options
                    {
                        PdfPageSize = PdfPageSize.A4,
                        PdfPageOrientation = PdfPageOrientation.Portrait,
                        AutoFitWidth = HtmlToPdfPageFitMode.AutoFit,
                        CssMediaType = HtmlToPdfCssMediaType.Print,
                        MarginTop = 7,
                        MarginLeft = 7,
                        MarginRight = 7,
                    }
                };

                PdfDocument pdffile = to.ConvertHtmlString(reg);
                // For example, "docs/report.html" becomes "docs/report.pdf".
                pdf = Path.ChangeExtension(ahtml, ".pdf");
                try
                {
                    pdffile.Save(pdf);
                }
                finally
                {
                    // Runs even if Save throws, so the document is closed before the outer catch
                    // returns 0.
                    pdffile.Close();
                }
            }
            catch (Exception)
            {
                // Failures in loading, converting or saving all give the same 0, with no detail
                // kept.
                return 0;
            }
            return 1;
        }
	}
}
