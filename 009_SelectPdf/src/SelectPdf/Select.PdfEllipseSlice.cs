/*
 * Draws a filled pie slice of an ellipse. It mirrors the arc element: the constructor stores the
 * bounding box and angles, and Render applies the style and sets cropping break mode. It then
 * calls FillHexagonLikeStyled where the arc element calls DrawHexagonLikeStyled.
 */
using System;
using System.Diagnostics;
using dmn = System.Drawing.RectangleF;

namespace SelectPdf
{
    /// <summary>
    /// Ellipse slice PDF page element/shape.
    /// </summary>
    public class PdfEllipseSliceElement : PdfElement
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float x;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float y;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float width;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float height;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float startAngle;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float sweepAngle;

        /// <summary>
        /// Initializes a new PDF ellipse slice.
        /// </summary>
        /// <param name="x">X coordinate of the position.</param>
        /// <param name="y">Y coordinate of the position.</param>
        /// <param name="width">Ellipse width.</param>
        /// <param name="height">Ellipse height.</param>
        /// <param name="startAngle">Start angle.</param>
        /// <param name="sweepAngle">Sweep angle.</param>
        public PdfEllipseSliceElement(float x, float y, float width, 
            float height, float startAngle, float sweepAngle)
        {
            // Stored as given, with no checks on size or angle range. A zero sweep or a negative
            // size reaches the fill call unchanged.
            this.x = x;
            this.y = y;
            this.width = width;
            this.height = height;
            this.startAngle = startAngle;
            this.sweepAngle = sweepAngle;
        }

        internal override PdfRenderingResult
Render(PdfCanvas ped)
        {
            PdfGraphics graphics = ped.auay;
            TextDrawOptions state = drawOptions;
            ApplyStyle(graphics);
            state.__n8d1df3847bd84dd5784ded8e(TextBreakMode.Cropping);
            dmn rect1 = dmn.Empty;
            try
            {
                // Any exception from the fill is rethrown as a PdfDocumentException, with the
                // inner message formatted into a catalog text. The original exception object is
                // not kept.
                graphics.FillHexagonLikeStyled(x,
                    y, width,
                    height, startAngle, sweepAngle, state);
            }
            catch (System.Exception ex)
            {
                throw new PdfDocumentException(
string.Format(MessageCatalog.Decode(-75907451), ex.Message));
            }
            // The integer and rectangle read back from the state after the fill become the
            // PdfRenderingResult returned to the caller.
            int npages = state.__nbcd8f4b83ab3c92358e58a0d();
            rect1 = state.__n5468f3cc1d5f9e40e9eab106();
            return new PdfRenderingResult(npages, rect1);
        }
    }
}
