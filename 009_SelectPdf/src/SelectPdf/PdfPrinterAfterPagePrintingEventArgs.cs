/*
 * Carries data for the event raised just after a page image is drawn. It holds the one-based page
 * number, the Graphics and bounds of the printed page, and the image size in hundredths of an
 * inch. PdfPrinter fills the internal fields, and Cancel is the only value a handler can change;
 * setting it stops printing.
 */
using System.Drawing;
using System.Drawing.Printing;

namespace SelectPdf
{
  public class PdfPrinterAfterPagePrintingEventArgs
  {
    internal bool cancelRequested;
    internal int pageNumberValue;
    internal Graphics graphicsContext;
    internal PageSettings pageSettingsValue;
    internal Rectangle marginRect = Rectangle.Empty;
    internal Rectangle pageRect = Rectangle.Empty;
    internal Size pageSizeValue = Size.Empty;

    public PdfPrinterAfterPagePrintingEventArgs() 

    {
    }

    public bool Cancel
    {
      get
      {
        return this.cancelRequested;
      }
      set
      {
        this.cancelRequested = value;
      }
    }

    public int PageNumber
    {
      get
      {
        return this.pageNumberValue;
      }
    }

    /// <summary>
    /// This is the Graphics the page image was drawn on, so handlers can draw extra content over
    /// it.
    /// </summary>
    public Graphics Graphics
    {
      get
      {
        return this.graphicsContext;
      }
    }

    public Rectangle MarginBounds
    {
      get
      {
        return this.marginRect;
      }
    }

    public Rectangle PageBounds
    {
      get
      {
        return this.pageRect;
      }
    }

    public PageSettings PageSettings
    {
      get
      {
        return this.pageSettingsValue;
      }
    }

    public Size PageSize
    {
      get
      {
        return this.pageSizeValue;
      }
    }
  }
}
