/*
 * Carries the outcome of one conversion: the PDF page count, the web and PDF page sizes, the scale
 * factor, the per-page rectangles, page information and the captured console log. All of these are
 * passed in through the internal constructor, so outside code only reads them, except the
 * last-page index and rectangle, which keep public setters.
 */
using System.Runtime.CompilerServices;
using System.Drawing;
using System.Data.OleDb;
using System.Data.Odbc;
using System.Data.Sql;
using Microsoft.Win32.SafeHandles;
using Newtonsoft.Json;


namespace SelectPdf
{
	public class HtmlToPdfResult
	{
		private SizeF webPageContentSize = SizeF.Empty;

		private WebPageInformation webPageInformation;

		private string consoleLog = string.Empty;

		public int PdfPageCount {get;} = -1;

		public SizeF WebPageSize {get;} = SizeF.Empty;

		public SizeF PdfPageSize {get;} = SizeF.Empty;

		public float PdfPageScaleFactor {get;} = 1f;

		public int PdfPageLastIndex {get; set;} = -1;

		public RectangleF PdfPageLastRectangle {get; set;} = RectangleF.Empty;

		public RectangleF[] PdfPagesRectangles {get;}

		/// <summary>
		/// Never returns null: if the constructor received null, an empty WebPageInformation is
		/// created on the first read and kept, so later reads return that same instance.
		/// </summary>
		public WebPageInformation WebPageInformation
		{
			get
			{
				if (webPageInformation == null)
				{
					webPageInformation = new WebPageInformation();
				}
				return webPageInformation;
			}
		}

		public string ConsoleLog => consoleLog;

		/// <summary>
		/// Stores every argument exactly as given, with no validation; for example, a null
		/// pdfPagesRectangles stays null in PdfPagesRectangles.
		/// </summary>
		internal HtmlToPdfResult(int pdfPageCount, SizeF webPageSize, SizeF contentSize, SizeF pdfPageSize, float pdfPageScaleFactor, int pageLastIndex, RectangleF pageLastRectangle, RectangleF[] pdfPagesRectangles, WebPageInformation webPageInformation, string consoleLog)
		{
			PdfPageCount = pdfPageCount;
			WebPageSize = webPageSize;
			webPageContentSize = contentSize;
			PdfPageSize = pdfPageSize;
			PdfPageScaleFactor = pdfPageScaleFactor;
			PdfPageLastIndex = pageLastIndex;
			PdfPageLastRectangle = pageLastRectangle;
			PdfPagesRectangles = pdfPagesRectangles;
			this.webPageInformation = webPageInformation;
			this.consoleLog = consoleLog;
		}
	}
}
