/*
 * Stores a start and an end point and, when rendered, draws them with the element's draw options
 * on the target canvas's graphics, reporting the page and bounds where the drawing landed.
 */
namespace SelectPdf
{
    using System;
    using System.Diagnostics;
    using System.Drawing;

    public class PdfLineElement : PdfElement
    {
        #region Fields

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        float x1;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        float y1;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        float x2;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        float y2;

        #endregion


        #region Constructors

        public PdfLineElement(float startX, float startY, float endX, float endY)
        {
            x1 = startX;
            y1 = startY;
            x2 = endX;
            y2 = endY;
        }

        public PdfLineElement(PointF start, PointF end)
        {
            x1 = start.X;
            y1 = start.Y;
            x2 = end.X;
            y2 = end.Y;
        }

        #endregion


        #region Protected Methods

        /// <summary>
        /// Cropping is set as the break mode first; the four coordinates are passed in order as the
        /// numeric arguments of DrawRectangleXYWHStyledClipped, a failure is wrapped as
        /// PdfDocumentException, and the page index and bounds are then read back from the options.
        /// </summary>
        internal override PdfRenderingResult Render(PdfCanvas canvas)
        {
            PdfGraphics g = canvas.Graphics;
            TextDrawOptions pdfPoints = DrawOptions;
            OpenType(g);
            pdfPoints.Set2(TextBreakMode.Cropping);

            RectangleF r = RectangleF.Empty;

            try
            {
                g.DrawRectangleXYWHStyledClipped(x1, y1, x2, y2, pdfPoints, RectangleF.Empty);
            }
            catch (System.Exception e)
            {
                throw new PdfDocumentException(String.Format(
                                    MessageCatalog.Decode(-75910492), e.Message));
            }

            int pageIndex = pdfPoints.Set5();
            r = pdfPoints.Get2();
            return new PdfRenderingResult(pageIndex, r);
        }

        #endregion
    }
}
