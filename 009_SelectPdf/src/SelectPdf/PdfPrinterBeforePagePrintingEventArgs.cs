/*
 * Carries data for the event raised before each page prints: the one-based page number, the image
 * size in hundredths of an inch, and a Cancel flag that PdfPrinter checks to cancel the job.
 */
using System.Drawing;

namespace SelectPdf
{
  public class PdfPrinterBeforePagePrintingEventArgs
  {
    internal bool cancelFlag;
    internal int pageIndexValue;
    internal Size sizeValue = Size.Empty;

    public PdfPrinterBeforePagePrintingEventArgs() 

    {
    }

    public bool Cancel
    {
      get
      {
        return this.cancelFlag;
      }
      set
      {
        this.cancelFlag = value;
      }
    }

    public int PageNumber
    {
      get
      {
        return this.pageIndexValue;
      }
    }

    public Size PageSize
    {
      get
      {
        return this.sizeValue;
      }
    }
  }
}
