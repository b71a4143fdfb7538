/*
 * Base for drawing surfaces that measure their client area and text through an engine canvas
 * object, rethrowing engine errors as PdfDocumentException. Derived classes define how elements
 * are added and must set nativeCanvas before these members are used.
 */
using System;
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// The PdfCanvas class provides common objects and functionality for drawing surfaces.
    /// </summary>
    public abstract class PdfCanvas
    {
        #region Fields

        /// <summary>
        /// Handle to the engine canvas; it is dereferenced inside each try, so an unset handle
        /// surfaces as PdfDocumentException rather than NullReferenceException.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal NativeResources nativeCanvas;

        #endregion

        #region Common objects and functionality

        /// <summary>
        /// Adds an element to the canvas.
        /// </summary>
        /// <param name="element">The element that should be added.</param>
        /// <returns>A SelectPdf.PdfRenderingResult object.</returns>
        public abstract PdfRenderingResult Add(PdfPageElement element);

        /// <summary>
        /// Gets the size of the client area.
        /// </summary>
        public System.Drawing.RectangleF ClientRectangle
        {
            get 
            {
                System.Drawing.RectangleF rectangle = new System.Drawing.RectangleF();
                try
                {
                    // Replaces the default empty rectangle; a failure throws, so callers never
                    // receive that default.
                    rectangle = nativeCanvas.GetClientRectangle();
                }
                catch (Exception ex)
                {
                    throw new PdfDocumentException(string.Format(PdfDocumentException.PdfDocumentExceptionMessage, ex.Message));
                }
                return rectangle;
            }
        }

        /// <summary>
        /// Measures the specified string when drawn with the specified PdfFont object.
        /// </summary>
        /// <param name="text">String to measure.</param>
        /// <param name="font">PdfFont that defines the text format of the string.</param>
        /// <returns>This method returns a SizeF structure that represents the size, in the specified units, of the string specified in the text parameter as drawn with the font parameter.</returns>
        public System.Drawing.SizeF MeasureString(string text, PdfFont font)
        {
            System.Drawing.SizeF size = new System.Drawing.SizeF();
            try
            {
                // The font's native handle is read inside the try, so a null font is also reported
                // as PdfDocumentException.
                size = nativeCanvas.MeasureString(text, font.nativeFont);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(PdfDocumentException.PdfDocumentExceptionMessage, ex.Message));
            }
            return size;
        }

        #endregion
    }
}
