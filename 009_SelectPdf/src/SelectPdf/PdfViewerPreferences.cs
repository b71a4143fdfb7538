/*
 * Exposes the display preferences of a PdfDocument for PDF viewers. It stores no values itself:
 * every get and set goes through document.pdfDocument.GetViewerPreferences() at the time of the
 * call, so changes are seen at once by both sides. Boolean flags pass straight through, while enum
 * properties are mapped both ways by PdfAlignmentConverter.
 */
using System.Diagnostics;

namespace SelectPdf
{
	public class PdfViewerPreferences
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PdfDocument document;

		/// <summary>
		/// Internal, so instances are created only for an existing document, and null is rejected
		/// here.
		/// </summary>
		internal PdfViewerPreferences(PdfDocument document)
		{
			bool flag = document == null;
			if (flag)
			{
				throw new PdfDocumentException("document parameter can not be null");
			}
			this.document = document;
		}

		public bool HideToolbar
		{
			get
			{
				return this.document.pdfDocument.GetViewerPreferences().HideToolBar();
			}
			set
			{
				this.document.pdfDocument.GetViewerPreferences().HideToolBar(value);
			}
		}

		public bool HideMenuBar
		{
			get
			{
				return this.document.pdfDocument.GetViewerPreferences().HideMenuBar();
			}
			set
			{
				this.document.pdfDocument.GetViewerPreferences().HideMenuBar(value);
			}
		}

		public bool HideWindowUI
		{
			get
			{
				return this.document.pdfDocument.GetViewerPreferences().HideWindowUI();
			}
			set
			{
				this.document.pdfDocument.GetViewerPreferences().HideWindowUI(value);
			}
		}

		public bool FitWindow
		{
			get
			{
				return this.document.pdfDocument.GetViewerPreferences().FitWindow();
			}
			set
			{
				this.document.pdfDocument.GetViewerPreferences().FitWindow(value);
			}
		}

		public bool CenterWindow
		{
			get
			{
				return this.document.pdfDocument.GetViewerPreferences().CenterWindow();
			}
			set
			{
				this.document.pdfDocument.GetViewerPreferences().CenterWindow(value);
			}
		}

		public bool DisplayDocTitle
		{
			get
			{
				return this.document.pdfDocument.GetViewerPreferences().DisplayDocTitle();
			}
			set
			{
				this.document.pdfDocument.GetViewerPreferences().DisplayDocTitle(value);
			}
		}

		public PdfViewerFullScreenExitMode NonFullScreenPageMode
		{
			get
			{
				// The converter maps the underlying exit-mode value to the public enum, and the
				// setter maps it back.
				return PdfAlignmentConverter.ToPdfFullScreenExitMode(this.document.pdfDocument.GetViewerPreferences().NonFullScreenPageMode());
			}
			set
			{
				this.document.pdfDocument.GetViewerPreferences().NonFullScreenPageMode(PdfAlignmentConverter.ToLocalFullScreenExitMode(value));
			}
		}

		public PdfViewerPageMode PageMode
		{
			get
			{
				return PdfAlignmentConverter.ToPdfViewerPageMode(this.document.pdfDocument.GetViewerPreferences().GetPageMode());
			}
			set
			{
				this.document.pdfDocument.GetViewerPreferences().SetPageMode(PdfAlignmentConverter.ToLocalViewerPageMode(value));
			}
		}

		public PdfViewerPageLayout PageLayout
		{
			get
			{
				return PdfAlignmentConverter.ToPdfViewerPageLayout(this.document.pdfDocument.GetViewerPreferences().GetPageLayout());
			}
			set
			{
				this.document.pdfDocument.GetViewerPreferences().SetPageLayout(PdfAlignmentConverter.ToLocalViewerPageLayout(value));
			}
		}
	}
}
