/*
 * Read-only pair of a page index and a rectangle; the -1 and Empty defaults are always replaced by
 * the constructor.
 */
using System.Diagnostics;
using System.Drawing;

namespace SelectPdf
{
	public class WebElementPdfRectangle
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int pageIndex = -1;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private RectangleF rect = RectangleF.Empty;

		internal WebElementPdfRectangle(int pageIndex, RectangleF rect)
		{
			this.pageIndex = pageIndex;
			this.rect = rect;
		}

		public int PageIndex
		{
			get { return pageIndex; }
		}

		public RectangleF Rectangle
		{
			get { return rect; }
		}
	}
}
