/*
 * Abstract drawing surface that reports its visible bounds and measures text with a given font
 * through a graphics context; derived canvases decide how Add places a page element. A null font
 * in MeasureString fails on fontHandle and is rethrown as a PdfDocumentException.
 */
using System;
namespace SelectPdf
{
	public abstract class PdfCanvas
	{
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		internal IGraphicsContext graphics;

		public System.Drawing.RectangleF ClientRectangle
		{
			get
			{
				System.Drawing.RectangleF result;
				try
				{
					result = graphics.GetVisibleBounds();
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75920182), ex.Message));
				}
				return result;
			}
		}

		public System.Drawing.SizeF MeasureString(string text, PdfFont font)
		{
			System.Drawing.SizeF sizeF;
			try
			{
				sizeF = graphics.MeasureStringAs(text, font.fontHandle);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75920156), ex.Message));
			}
			return sizeF;
		}

		public abstract PdfRenderingResult Add(PdfPageElement element);
	}
}
