/*
 * Draws a polygon through a page canvas's graphics context and reports the result. Render first
 * applies this element's settings to the graphics, switches its render context to cropping mode
 * and draws. It then builds the result from an int and a rectangle read back from the render
 * context.
 */
using System;
using System.Drawing;
using System.Diagnostics;
namespace SelectPdf
{
    public class PdfPolygonElement : PdfElement
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PointF[] points;
        public PdfPolygonElement(PointF[] points)
        {
            // Keeps the caller's array reference, so changes made to that array before rendering
            // are drawn.
            this.points = points;
        }
        internal override PdfRenderingResult Render(PdfCanvas container)
        {
            IGraphicsContext graphics = container.auay;
            RenderContext2 context = this.aucv;
            // aucw runs before the mode is set and before drawing, so its effect on the graphics
            // is in place when the polygon is drawn.
            aucw(graphics);
            context.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
            RectangleF rectangle = RectangleF.Empty;
            try
            {
                graphics.DrawPolygonStyled(points, context);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75912496), ex.Message));
            }
            // Both result values are read after drawing, so they reflect this draw.
            int num = context.__nbcd8f4b83ab3c92358e58a0d();
            rectangle = context.__n5468f3cc1d5f9e40e9eab106();
            return new PdfRenderingResult(num, rectangle);
        }
    }
}
