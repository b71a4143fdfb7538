/*
 * Moves drawing forward one page at a time through a document, adding a new page when the current
 * one is the last. The Canvas setter records the page, its drawing size, its native page and the
 * native document, and Apply moves the canvas to the next page. Apply requires the canvas to be a
 * page.
 */
using SelectPdf;

internal sealed class PageEnumerator : ObjectBase {
	/// <summary>
	/// The canvas currently drawn on.
	/// </summary>
	private PdfCanvas _pdfCanvas;

	private PdfPage _pdfPage;

	public PageEnumerator(PdfCanvas pdfCanvas) {
		Canvas = pdfCanvas;

		// _pdfPage is set by the Canvas setter just above. For a canvas that is not a page it
		// stays null, and no page index is recorded.
		if (_pdfPage != null) {
			_pdfDrawingContextPage = _pdfPage.Document.Pages.IndexOf(_pdfPage);
		}
	}

	/// <summary>
	/// The page used to draw the template inside.
	/// </summary>
	public PdfCanvas Canvas {
		get {
			return _pdfCanvas;
		}
		private set {
			_pdfCanvas = value;

			PdfPage page = value as PdfPage;

			_pdfPage = page;
			// The value is dereferenced here, so a null canvas is not accepted.
			_pdfDrawingContextSize = value.DrawingSize;
			_pdfDrawingContextNativePage = _pdfPage == null ? null : _pdfPage.NativePage;
			Target = _pdfPage != null ? _pdfPage.Document.NativeDocument : null;
		}
	}

	/// <summary>
	/// Moves to the next page, adding one when the current page is the last.
	/// </summary>
	public override void Apply() {
		PdfPageCollection pages = _pdfPage.Document.Pages;
		int pdfPageIndex = pages.IndexOf(_pdfPage);

		// When the page is the last one, a new page is appended. In either case the stored index
		// becomes the old index plus one.
		if (pdfPageIndex == pages.Count - 1) {
			Canvas = _pdfPage.Document.AddPage();
		} else {
			Canvas = pages[pdfPageIndex + 1];
		}

		_pdfDrawingContextPage = pdfPageIndex + 1;
	}
}
