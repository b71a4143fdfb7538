/*
 * Records where an element's rendering ended: the index of the last page reached and the rectangle
 * used there. Both values are set by the internal constructors and remain writable by callers
 * afterwards.
 */
using System.Drawing;

namespace SelectPdf
{
    /// <summary>
    /// Represents the rendering results from rendering an element.
    /// </summary>
    public class PdfRenderingResult
    {
        private int lastPageIndex;
        private RectangleF lastPageRectangle;

        internal PdfRenderingResult()
        {
            // The defaults are page index 0 and RectangleF.Empty, whose position and size are all
            // zero.
            lastPageIndex = 0;
            lastPageRectangle = RectangleF.Empty;
        }

        internal PdfRenderingResult(int pdfPageLastIndex, RectangleF pdfPageLastRectangle)
        {
            // Both values are stored exactly as passed, with no range check on the index.
            lastPageIndex = pdfPageLastIndex;
            lastPageRectangle = pdfPageLastRectangle;
        }

        /// <summary>
        /// Gets or sets the index of the last rendered page.
        /// </summary>
        public int PdfPageLastIndex
        {
            get
            {
                return lastPageIndex;
            }
            set
            {
                lastPageIndex = value;
            }
        }

        /// <summary>
        /// Gets or sets the rectangle of the last rendered element part.
        /// </summary>
        public System.Drawing.RectangleF PdfPageLastRectangle
        {
            get
            {
                return lastPageRectangle;
            }
            set
            {
                lastPageRectangle = value;
            }
        }
    }
}
