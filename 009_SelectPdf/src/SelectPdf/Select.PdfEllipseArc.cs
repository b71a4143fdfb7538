/*
 * Draws the outline of part of an ellipse. The constructor only stores the bounding box and the
 * start and sweep angles. Render applies the inherited style, switches the state to cropping break
 * mode, and passes all six values to DrawHexagonLikeStyled on the page graphics.
 */
using System;
using System.Diagnostics;
using dmn = System.Drawing.RectangleF;

namespace SelectPdf
{
    /// <summary>
    /// Ellipse arc PDF page element/shape.
    /// </summary>
    public class PdfEllipseArcElement : PdfElement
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
        /// Initializes a new PDF ellipse arc.
        /// </summary>
        /// <param name="x">X coordinate of the position.</param>
        /// <param name="y">Y coordinate of the position.</param>
        /// <param name="width">Ellipse width.</param>
        /// <param name="height">Ellipse height.</param>
        /// <param name="startAngle">Start angle.</param>
        /// <param name="sweepAngle">Sweep angle.</param>
        public PdfEllipseArcElement(float x, float y, float width, float height,
            float startAngle, float sweepAngle)
        {
            // Values are stored as given, with no validation. Zero or negative sizes and any sweep
            // reach the graphics call unchanged.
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
            // The style is applied before the break mode is set and before drawing, so the draw
            // call sees the element's current colors and line settings.
            ApplyStyle(graphics);
            state.__n8d1df3847bd84dd5784ded8e(TextBreakMode.Cropping);
            dmn rect1 = dmn.Empty;
            try
            {
                graphics.DrawHexagonLikeStyled(x, y,
                    width, height,
                        startAngle, sweepAngle, state);
            }
            catch (System.Exception ex)
            {
                throw new PdfDocumentException(
string.Format(MessageCatalog.Decode(-75923143), ex.Message));
            }
            // After drawing, an integer and a rectangle are read back from the state and returned
            // as the rendering result. rect1 starts as Empty but is always overwritten here,
            // because a drawing error leaves the method before this point.
            int npages = state.__nbcd8f4b83ab3c92358e58a0d();
            rect1 = state.__n5468f3cc1d5f9e40e9eab106();
            return new PdfRenderingResult(npages, rect1);
        }
    }
}
