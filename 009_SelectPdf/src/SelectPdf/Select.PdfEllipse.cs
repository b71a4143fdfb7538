/*
 * Draws a full ellipse given by a position and two radii. Render applies the inherited style, sets
 * cropping break mode, and converts the radii before calling DrawEllipseStyledClipped. It then
 * returns the integer and rectangle read back from the state.
 */
using System;
using System.Diagnostics;
using System.Linq;
using dmn = System.Drawing.RectangleF;

namespace SelectPdf
{
    /// <summary>
    /// Ellipse PDF page element/shape.
    /// </summary>
    public class PdfEllipseElement : PdfElement
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float x;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float y;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float xRadius;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float yRadius;

        /// <summary>
        /// Initializes a new PDF ellipse.
        /// </summary>
        /// <param name="x">X coordinate of the position.</param>
        /// <param name="y">Y coordinate of the position.</param>
        /// <param name="xRadius">X-axis radius of ellipse.</param>
        /// <param name="yRadius">Y-axis radius of ellipse.</param>
        public PdfEllipseElement(float x, float y, float xRadius,
            float yRadius)
        {
            this.x = x;
            this.y = y;
            this.xRadius = xRadius;
            this.yRadius = yRadius;
        }

        internal override PdfRenderingResult
Render(PdfCanvas ped)
        {
            PdfGraphics cqtClass = ped.auay; TextDrawOptions pData;
            pData = drawOptions;
            this.ApplyStyle(cqtClass);
            pData.__n8d1df3847bd84dd5784ded8e(TextBreakMode.Cropping);

            // The smaller radius is passed as the base radius, and each axis gets only its excess
            // over it, so at least one excess is always zero. For example, xRadius 50 and yRadius
            // 30 give min 30, x_rad 20 and Y_rad 0. Equal radii give zero for both.
            float min = System.Math.Min(this.xRadius, this.yRadius);
            float x_rad = this.xRadius - min; float Y_rad = this.yRadius - min;
            dmn rect1 = dmn.Empty;
            // An empty rectangle is passed as the final argument. A drawing error is rethrown as a
            // PdfDocumentException that carries only the inner message text.
            try { cqtClass.DrawEllipseStyledClipped
(this.x, this.y, min, x_rad, Y_rad, pData, dmn.Empty); }
            catch (System.Exception ex) { throw new PdfDocumentException
(string.Format(MessageCatalog.Decode(-75907347), ex.Message)); }
            int npages = pData.__nbcd8f4b83ab3c92358e58a0d();
            rect1 = pData.__n5468f3cc1d5f9e40e9eab106(); return new 
PdfRenderingResult(npages, rect1);
        }
    }
}
