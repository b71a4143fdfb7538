/*
 * Prints a PDF by turning the chosen page range into one image per page and feeding those images
 * to a System.Drawing PrintDocument. Print rasterizes everything first, resets the shared page
 * cursor and hooks two handlers. For each page the print system raises QueryPageSettings, where
 * orientation is chosen and BeforePagePrinting may cancel, and then PrintPage, where the image is
 * scaled, placed and drawn and the cursor moves on. Page sizes come from each image's pixel size
 * and DPI, in hundredths of an inch. Resolution and ColorSpace are read only during rasterization,
 * so they must be set before Print.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;

namespace SelectPdf
{
  public class PdfPrinter : PdfTool
  {
    /// <summary>
    /// Dots per inch handed to the rasterizer; read only inside RasterizePages.
    /// </summary>
    private int resolution = 300;
    private PdfRasterizerColorSpace colorSpace;
    /// <summary>
    /// Filled by Print and shared with both print handlers, which index it through
    /// currentPageIndex.
    /// </summary>
    private Image[] pageImages;
    /// <summary>
    /// QueryPageSettings only reads this cursor, while OnPrintPage reads it and then advances it.
    /// </summary>
    private int currentPageIndex;
    private PrintDocument printDocument;
    private PdfPrinterPageOrientation pageOrientation;
    private PdfPrinterPageSizing pageSizing;
    private bool showPrintProgress;
    private string documentName;
    private float customScalePercentage;

    public event PdfPrinter.PdfPrinterBeforePagePrintingEventHandler BeforePagePrinting;
    public event PdfPrinter.PdfPrinterAfterPagePrintingEventHandler AfterPagePrinting;

    public PdfPrinter() 

    {
      this.printDocument = new PrintDocument();
      // Zero margins make MarginBounds cover the whole page bounds, so sizing and centering use
      // the full sheet.
      Margins margins = new Margins(0, 0, 0, 0);
      this.PageSettings.Margins = margins;
      this.DocumentName = StringResolver.Decode(-75912651);
      // At 100 percent, CustomScale draws pages the same size as ActualSize until the value is
      // changed.
      this.CustomScalePercentage = 100f;
    }

    /// <summary>
    /// Returns the internal PrintDocument's live settings, so changes made through it apply to the
    /// next Print.
    /// </summary>
    public PrinterSettings PrinterSettings
    {
      get
      {
        return this.printDocument.PrinterSettings;
      }
    }

    /// <summary>
    /// PageOrientation also writes Landscape into these settings.
    /// </summary>
    public PageSettings PageSettings
    {
      get
      {
        return this.printDocument.DefaultPageSettings;
      }
    }

    public bool ShowPrintProgress
    {
      get
      {
        return this.showPrintProgress;
      }
      set
      {
        this.showPrintProgress = value;
      }
    }

    public string DocumentName
    {
      get
      {
        return this.documentName;
      }
      set
      {
        this.documentName = value;
      }
    }

    public void Print()
    {
      if (!this.printDocument.PrinterSettings.IsValid)
      {
        PdfPrinterException printerException = new PdfPrinterException(StringResolver.Decode(-75912232));
        throw printerException;
      }
      else
      {
        // Every page is rasterized before the first one is sent, so all images stay in memory for
        // the whole job.
        this.pageImages = this.RasterizePages();
        if (this.pageImages == null || this.pageImages.Length == 0)
        {
          PdfPrinterException printerException = new PdfPrinterException(StringResolver.Decode(-75912303));
          throw printerException;
        }
        else
        {
          // Reset so that a repeated Print starts again at the first image.
          this.currentPageIndex = 0;
          // StandardPrintController prints without a progress dialog, and it stays on the document
          // after this call.
          if (!this.ShowPrintProgress)
            this.printDocument.PrintController = new StandardPrintController();
          this.printDocument.DocumentName = this.DocumentName;
          // Removing the handlers before adding them keeps exactly one subscription of each when
          // Print is called more than once.
          this.printDocument.QueryPageSettings -= new QueryPageSettingsEventHandler(this.OnQueryPageSettings);
          this.printDocument.PrintPage -= new PrintPageEventHandler(this.OnPrintPage);
          this.printDocument.QueryPageSettings += new QueryPageSettingsEventHandler(this.OnQueryPageSettings);
          this.printDocument.PrintPage += new PrintPageEventHandler(this.OnPrintPage);
          try
          {
            this.printDocument.Print();
          }
          finally
          {
            this.DisposePageImages();
          }
        }
      }
    }

    private void DisposePageImages()
    {
      Image[] images = this.pageImages;
      this.pageImages = null;
      if (images == null)
        return;
      foreach (Image image in images)
      {
        if (image != null)
          image.Dispose();
      }
    }

    private void OnQueryPageSettings(object sender, QueryPageSettingsEventArgs e)
    {
      Image image = this.pageImages[this.currentPageIndex];
      // Pixels divided by DPI times 100 gives hundredths of an inch, the print units; for example
      // 2550 px at 300 DPI is 8.5 in, which becomes 850.
      int num1 = (int) (image.Width / image.HorizontalResolution * 100f);
      Size size = new Size(num1, (int) (image.Height / image.VerticalResolution * 100f));
      // In PdfPage mode each sheet follows its own image, and one wider than tall prints
      // landscape; other modes keep the Landscape value set by PageOrientation.
      if (this.PageOrientation == PdfPrinterPageOrientation.PdfPage)
        e.PageSettings.Landscape = num1 > size.Height;
      if (this.BeforePagePrinting != null)
      {
        PdfPrinterBeforePagePrintingEventArgs e1 = new PdfPrinterBeforePagePrintingEventArgs();
        // The cursor is zero-based, so the first page is reported as 1.
        e1.pageIndexValue = this.currentPageIndex + 1;
        e1.sizeValue = size;
        this.BeforePagePrinting(this, e1);
        // A handler's Cancel is copied to the print event, which cancels the print job.
        if (e1.Cancel)
          e.Cancel = true;
      }
    }

    private void OnPrintPage(object sender, PrintPageEventArgs e)
    {
      // Post-increment: after this line the cursor already points at the next page, which the next
      // QueryPageSettings reads.
      Image image = this.pageImages[this.currentPageIndex++];
      int width = (int) (image.Width / image.HorizontalResolution * 100f);
      int height = (int) (image.Height / image.VerticalResolution * 100f);
      Size pageSize = new Size(width, height);
      Rectangle marginBounds = e.MarginBounds;
      int marginBoundsX = marginBounds.Left;
      marginBounds = e.MarginBounds;
      int marginBoundsY = marginBounds.Top;
      int num1 = width;
      int num2 = height;
      // ActualSize skips this block and draws the image at its natural size, even when it exceeds
      // the margin bounds.
      if (this.PageSizing != PdfPrinterPageSizing.ActualSize)
      {
        if (this.PageSizing == PdfPrinterPageSizing.CustomScale)
        {
          num1 = (int) (num1 * this.CustomScalePercentage / 100f);
          num2 = (int) (num2 * this.CustomScalePercentage / 100f);
        }
        else if (this.PageSizing == PdfPrinterPageSizing.FitPageWidth || this.PageSizing == PdfPrinterPageSizing.ShrinkOversizedPages)
        {
          // When the page fits both ways, FitPageWidth enlarges it by the smaller ratio so that
          // neither side overflows, and ShrinkOversizedPages leaves it unchanged.
          if (num1 <= marginBounds.Width && num2 <= marginBounds.Height)
          {
            if (this.PageSizing == PdfPrinterPageSizing.FitPageWidth)
            {
              float num3 = (float) marginBounds.Width / (float) num1;
              float num4 = (float) marginBounds.Height / (float) num2;
              if (num3 <= num4)
              {
                num1 = (int) (num1 * num3);
                num2 = (int) (num2 * num3);
              }
              else
              {
                num1 = (int) (num1 * num4);
                num2 = (int) (num2 * num4);
              }
            }
          }
          else if (num1 > marginBounds.Width && num2 > marginBounds.Height)
          {
            // When the page is too big both ways, it shrinks by the smaller ratio: 1600x2500 into
            // 800x1000 gives 0.5 and 0.4, so 0.4 is used and the result is 640x1000.
            float num3 = (float) marginBounds.Width / (float) num1;
            float num4 = (float) marginBounds.Height / (float) num2;
            if (num3 <= num4)
            {
              num1 = (int) (num1 * num3);
              num2 = (int) (num2 * num3);
            }
            else
            {
              num1 = (int) (num1 * num4);
              num2 = (int) (num2 * num4);
            }
          }
          else if (num1 > marginBounds.Width)
          {
            // Only the width overflows, so both sides scale by the width ratio; the height was
            // already inside the bounds and only shrinks.
            float num3 = (float) marginBounds.Width / (float) num1;
            num1 = (int) (num1 * num3);
            num2 = (int) (num2 * num3);
          }
          else if (num2 > marginBounds.Height)
          {
            // Only the height overflows, so both sides scale by the height ratio, which keeps the
            // aspect ratio.
            float num3 = (float) marginBounds.Height / (float) num2;
            num1 = (int) (num1 * num3);
            num2 = (int) (num2 * num3);
          }
        }
      }
      // Centering happens only in PdfPage mode; Portrait and Landscape draw from the top-left of
      // the margin bounds. An image larger than the bounds gives a negative offset, which splits
      // the overflow between both sides.
      if (this.PageOrientation == PdfPrinterPageOrientation.PdfPage)
      {
        marginBoundsX += (marginBounds.Width - num1) / 2;
        marginBoundsY += (marginBounds.Height - num2) / 2;
      }
      // The image is stretched into num1 by num2 print units.
      e.Graphics.DrawImage(image, marginBoundsX, marginBoundsY, num1, num2);
      if (this.AfterPagePrinting != null)
      {
        PdfPrinterAfterPagePrintingEventArgs e1 = new PdfPrinterAfterPagePrintingEventArgs();
        // The cursor has already advanced, so this is the one-based number of the page just drawn.
        e1.pageNumberValue = this.currentPageIndex;
        e1.graphicsContext = e.Graphics;
        e1.marginRect = e.MarginBounds;
        e1.pageRect = e.PageBounds;
        e1.pageSettingsValue = e.PageSettings;
        e1.pageSizeValue = pageSize;
        this.AfterPagePrinting(this, e1);
        // Cancelling after the page is drawn stops the job, and no further pages are requested.
        if (e1.Cancel)
        {
          e.Cancel = true;
          e.HasMorePages = false;
          return;
        }
      }
      // More pages are requested until the cursor passes the last image.
      e.HasMorePages = this.currentPageIndex < this.pageImages.Length;
    }

    public int Resolution
    {
      get
      {
        return this.resolution;
      }
      set
      {
        this.resolution = value;
      }
    }

    public PdfRasterizerColorSpace ColorSpace
    {
      get
      {
        return this.colorSpace;
      }
      set
      {
        this.colorSpace = value;
      }
    }

    public PdfPrinterPageOrientation PageOrientation
    {
      get
      {
        return this.pageOrientation;
      }
      set
      {
        this.pageOrientation = value;
        // Landscape is set true only for Landscape; PdfPage sets it false and lets
        // OnQueryPageSettings decide for each page.
        this.PageSettings.Landscape = this.pageOrientation == PdfPrinterPageOrientation.Landscape;
      }
    }

    public PdfPrinterPageSizing PageSizing
    {
      get
      {
        return this.pageSizing;
      }
      set
      {
        this.pageSizing = value;
      }
    }

    /// <summary>
    /// Used only when PageSizing is CustomScale; 50 halves both sides, for example.
    /// </summary>
    public float CustomScalePercentage
    {
      get
      {
        return this.customScalePercentage;
      }
      set
      {
        this.customScalePercentage = value;
      }
    }

    private Image[] RasterizePages()
    {
      // Without PDF bytes nothing can be rasterized, so Print fails here before any printer work
      // is done.
      if (this.pdfBytes == null)
      {
        PdfPrinterException printerException = new PdfPrinterException(StringResolver.Decode(-75912381));
        throw printerException;
      }
      else
      {
        string toolName = StringResolver.Decode(-75912445);
        // This flag decides whether DrawWatermark stamps each page image.
        bool flag = this.HasValidLicense();
        // The page range from PdfTool is passed on to the rasterizer unchanged.
        int xpdfFirstPage = this.StartPageNumber;
        int xpdfLastPage = this.EndPageNumber;
        try
        {
          // Timeout is scaled by 1000 before it reaches the rasterizer.
          ProcessInjector rasterizer = new ProcessInjector(new DocumentInfo(toolName, string.Empty, this.UserPassword, string.Empty, DiagnosticLog.LogPath, xpdfFirstPage, xpdfLastPage, this.resolution, (int) this.colorSpace, false, true, true, true, false, false, 0.0, 0.0, 0.0, 0.0, (uint) (this.Timeout * 1000), GlobalProperties.PdfToolsFullPath, this.pdfBytes));
          rasterizer.Refresh();
          if (rasterizer.IsFaulted())
          {
            // The rasterizer's own error text is appended to the message.
            PdfPrinterException printerException = new PdfPrinterException(StringResolver.Decode(-75912432) + rasterizer.GetErrorText());
            throw printerException;
          }
          else
          {
            // Secondary blocks, when present, are parsed into docInfo, and each primary block
            // becomes one page image.
            if (rasterizer.GetSecondaryBlocks().Count > 0)
              this.docInfo = this.ParseDocInfo(rasterizer.GetSecondaryBlocks());
            Image[] image = new Image[rasterizer.GetPrimaryBlocks().Count];
            for (int index = 0; index < image.Length; ++index)
            {
              Image gdiPlusImg = ((MemoryStreamHolder) rasterizer.GetPrimaryBlocks()[index]).ToImage();
              if (flag)
                this.DrawWatermark(gdiPlusImg, StringResolver.Decode(-75753917));
              image[index] = gdiPlusImg;
            }
            return image;
          }
        }
        catch (Exception ex)
        {
          // Every exception, including the PdfPrinterExceptions thrown above, is wrapped again
          // here and keeps only its message.
          PdfPrinterException printerException = new PdfPrinterException(ex.Message);
          throw printerException;
        }
      }
    }

    /// <summary>
    /// Draws the text in red at the top-left and, for taller images, again along the bottom edge;
    /// any failure is swallowed, so the page still prints.
    /// </summary>
    private void DrawWatermark(Image img, string text)
    {
      try
      {
        Graphics graphics = Graphics.FromImage(img);
        SolidBrush solidBrush = new SolidBrush(Color.Red);
        System.Drawing.Font font = new System.Drawing.Font(StringResolver.Decode(-75753657), 25f);
        Graphics g = graphics;
        PointF point = new PointF(0.0f, 0.0f);
        g.DrawString(text, font, solidBrush, point);
        // Images 100 px tall or less get only the top copy.
        if (img.Height > 100)
        {
          // The measured text height places the second copy flush with the bottom edge.
          SizeF sizeF = graphics.MeasureString(text, font);
          graphics.DrawString(text, font, solidBrush, new PointF(0.0f, (float) img.Height - sizeF.Height));
        }
        font.Dispose();
        solidBrush.Dispose();
        graphics.Dispose();
      }
      catch
      {
      }
    }

    /// <summary>
    /// Raised from OnQueryPageSettings before each page is printed.
    /// </summary>
    public delegate void PdfPrinterBeforePagePrintingEventHandler(object sender, PdfPrinterBeforePagePrintingEventArgs args);

    /// <summary>
    /// Raised from OnPrintPage after each page image is drawn.
    /// </summary>
    public delegate void PdfPrinterAfterPagePrintingEventHandler(object sender, PdfPrinterAfterPagePrintingEventArgs args);
  }
}
