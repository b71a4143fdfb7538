/*
 * Places a picture on a PDF canvas at a given position and size, keeping its own clone of the
 * picture plus an ImageSource built from that clone. Render first works out the drawing size: a
 * missing width comes from the free space and the picture's resolution, and a missing height comes
 * from the aspect ratio. It then takes one of three routes: one frame per page for multi-frame
 * pictures drawn on a page, a picture-plus-mask draw for pictures with an alpha channel, or a
 * plain bitmap draw. Both constructors fill image and imageData, which Render relies on, and X, Y,
 * Width and Height can still change before rendering.
 */
namespace SelectPdf
{
    using System;
    using System.Diagnostics;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.Runtime.InteropServices;
    using System.Security;

    public class PdfImageElement : PdfElement
    {
        #region Fields

        /// <summary>
        /// Values of zero or below tell Render to work the size out itself; the default of -1 makes
        /// both dimensions automatic unless given.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        float imageWidth = -1, imageHeight = -1;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        float positionX, positionY;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        bool allowPageBreak = true, transparentRendering = true, multiFrameRendering = true;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        Image image;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        ImageSource imageData;

        #endregion


        #region Constructor

        /// <summary>
        /// Reads the picture from fileName and keeps a clone; a failure while loading, cloning or
        /// building the ImageSource is rethrown as PdfDocumentException carrying the inner message.
        /// </summary>
        public PdfImageElement(float x, float y, float width, float height,
            string fileName)
        {
            positionX = x;
            positionY = y;
            imageWidth = width;
            imageHeight = height;

            Image img = null;

            try
            {
                img = Image.FromFile(fileName);
            }
            catch (System.Exception e)
            {
                throw new PdfDocumentException(String.Format(MessageCatalog.Decode(
                    -75909679), e.Message));
            }

            try
            {
                // Only the clone is kept; the loaded picture is disposed in finally even when
                // cloning fails, which also releases the file that Image.FromFile holds open.
                image = (Image)img.Clone();
            }
            catch (System.Exception e)
            {
                throw new PdfDocumentException(String.Format(MessageCatalog.Decode(
                    -75907968), e.Message));
            }
            finally
            {
                img.Dispose();
            }

            try
            {
                imageData = ImageLoader.CreateFromImage(image);
            }
            catch (System.Exception e)
            {
                throw new PdfDocumentException(String.Format(MessageCatalog.Decode(
                    -75909746), e.Message));
            }
        }

        /// <summary>
        /// Clones imageObj, so the caller keeps its own picture; a null imageObj makes Clone throw,
        /// and that surfaces as PdfDocumentException.
        /// </summary>
        public PdfImageElement(float x, float y, float width, float height,
            Image imageObj)
        {
            positionX = x;
            positionY = y;
            imageWidth = width;
            imageHeight = height;

            try
            {
                image = (Image)imageObj.Clone();
            }
            catch (System.Exception e)
            {
                throw new PdfDocumentException(String.Format(MessageCatalog.Decode(
                    -75907968), e.Message));
            }

            try
            {
                imageData = ImageLoader.CreateFromImage(image);
            }
            catch (System.Exception e)
            {
                throw new PdfDocumentException(String.Format(MessageCatalog.Decode(
                    -75909746), e.Message));
            }
        }

        #endregion


        #region Internal Methods

        internal ImageSource GetImageData()
        {
            return imageData;
        }

        #endregion


        #region Protected Methods

        /// <summary>
        /// Throws when no picture is held; pageIndex starts at -1 and stays so on the transparent
        /// route when the canvas is not a PdfPage.
        /// </summary>
        internal override PdfRenderingResult Render(PdfCanvas canvas)
        {
            PdfPage page = null;

            if (image == null)
                throw new HtmlToPdfException(MessageCatalog.Decode(-75909703));

            PdfGraphics g = canvas.Graphics;
            TextDrawOptions pdfPoints = DrawOptions;
            OpenType(g);
            pdfPoints.Set0(true);
            pdfPoints.Set1(true);
            pdfPoints.Set3(allowPageBreak);
            pdfPoints.Set2(true);
            pdfPoints.Set2(TextBreakMode.Cropping);
            // For a rotated, translated or scaled element, Set3 is called again with false,
            // replacing the allowPageBreak value passed just above, and Set4 is turned on.
            if (Rotated || Translated || Scaled)
            {
                pdfPoints.Set3(false);
                pdfPoints.Set4(true);
            }

            float width = imageWidth;
            float height = imageHeight;

            PointF pdfLocation = new PointF(positionX, positionY);
            int pageIndex = -1;

            RectangleF r = RectangleF.Empty;

            if (imageData.GetFrameCount() > 1)
            {
                #region Multiframe rendering

                // Only a page canvas can move on to further pages; for any other canvas, or with
                // MultiFrameRendering off, control falls through to the single-frame route below.
                if (multiFrameRendering && canvas is PdfPage)
                {
                    page = canvas as PdfPage;
                    int pages = imageData.GetFrameCount();

                    for (int i = 0; i < pages; i++)
                    {
                        imageData.SelectFrame(i);

                        // Runs after SelectFrame, so each frame's own size and DPI are used: the
                        // client width left after positionX, capped at the frame's natural width
                        // in points. Example: 600 pixels at 96 DPI give 600/96*72 = 450; on a
                        // 500-point canvas with X = 20 the space is 480, so the width is 450.
                        if (imageWidth <= 0)
                        {
                            RectangleF cs = canvas.ClientRectangle;
                            width = cs.Width - positionX;
                            float w1 = (float)((float)imageData.GetWidth() /
                                (float)imageData.DpiX() * 72.0);
                            if (w1 < width)
                                width = w1;
                        }

                        // Height keeps the picture's proportions even when the width was given:
                        // for 600 by 300 pixels at 96 DPI and width 450, wcm = 6.25, hcm = 3.125,
                        // height = 450 * 3.125 / 6.25 = 225.
                        if (imageHeight <= 0)
                        {
                            float wcm = (float)imageData.GetWidth() / (float)imageData.DpiX();
                            float hcm = (float)imageData.GetHeight() / (float)imageData.DpiY();

                            height = width * hcm / wcm;
                        }

                        SizeF pdfSize = new SizeF(width, height);
                        
                        try
                        {
                            g.DrawBitmapScaledClipped(pdfLocation, imageData, pdfSize, -1.0f, -1.0f,
                                pdfPoints, RectangleF.Empty);
                        }
                        catch (System.Exception e)
                        {
                            throw new PdfDocumentException(
                                String.Format(MessageCatalog.Decode(-75909818),
                                e.Message));
                        }

                        // Page index and rectangle are read back after every frame, so the result
                        // returned holds only the last frame's pair.
                        pageIndex = pdfPoints.Set5();
                        r = pdfPoints.Get2();

                        // Every frame after the first starts at the top of its page.
                        pdfLocation.Y = 0;

                        // The next frame goes on the page after the one this draw ended on,
                        // reusing an existing page or adding one with the current page's margins;
                        // nothing is added after the last frame.
                        int pageNo = pageIndex + 1;
                        if (i < pages - 1)
                        {
                            if (pageNo < page.Document.Pages.Count)
                                page = page.Document.Pages[pageNo];
                            else
                                page = page.Document.AddPage(page.Margins);

                            g = page.Graphics;
                        }
                    }

                    return new PdfRenderingResult(pageIndex, r);
                }

                #endregion
            }

            // Set6 is turned on only for the single-frame routes below.
            pdfPoints.Set6(true);

            if (imageWidth <= 0)
            {
                RectangleF cs = canvas.ClientRectangle;
                width = cs.Width - positionX;
                float w1 = (float)((float)imageData.GetWidth() /
                    (float)imageData.DpiX() * 72.0);
                if (w1 < width)
                    width = w1;
            }

            if (imageHeight <= 0)
            {
                float wcm = (float)imageData.GetWidth() / (float)imageData.DpiX();
                float hcm = (float)imageData.GetHeight() / (float)imageData.DpiY();
               
                height = width * hcm / wcm;
            }

            SizeF pdfSize1 = new SizeF(width, height);

            // The mask route is taken only when TransparentRendering is on and the pixel format
            // carries alpha; all other pictures get the plain bitmap draw.
            bool hasAlpha = image != null && Image.IsAlphaPixelFormat(image.PixelFormat);

            if (transparentRendering && hasAlpha)
            {
                #region Transparent Rendering

                try
                {
                    Image cnv = CreateAlphaMask(image);
                    g.DrawImagePairSizedStyled(pdfLocation,
                        new SizeF(pdfSize1.Width, pdfSize1.Height), image, cnv, pdfPoints);
                }
                catch (System.Exception e)
                {
                    throw new PdfDocumentException(String.Format(MessageCatalog.Decode(
                        -75909818), e.Message));
                }

                // This route does not read the rectangle back from the options: it reports the
                // requested location and size, and takes the page index from the canvas when it is
                // a PdfPage, keeping -1 otherwise or if reading PageIndex throws.
                r = new RectangleF(pdfLocation, pdfSize1);

                try
                {
                    PdfPage currentPage = canvas as PdfPage;
                    if (currentPage != null)
                        pageIndex = currentPage.PageIndex;
                }
                catch
                {

                }
            }

            #endregion
            else
            {
                try
                {
                    g.DrawBitmapScaledClipped(pdfLocation, imageData, pdfSize1, -1.0f, -1.0f,
                        pdfPoints, RectangleF.Empty);
                }
                catch (System.Exception e)
                {
                    throw new PdfDocumentException(String.Format(MessageCatalog.Decode(
                        -75909818), e.Message));
                }

                pageIndex = pdfPoints.Set5();
                r = pdfPoints.Get2();
            }

            return new PdfRenderingResult(pageIndex, r);
        }

        /// <summary>
        /// Builds an 8-bit grayscale mask of the same size as source, where each pixel's palette
        /// index is that pixel's alpha, so an opaque pixel gets white entry 255; pixels are read
        /// through GetPixel on source as a Bitmap.
        /// </summary>
        [SecuritySafeCritical]
        Image CreateAlphaMask(Image source)
        {
            Bitmap sourceBitmap = source as Bitmap;

            Bitmap target = new Bitmap(source.Width, source.Height,
                PixelFormat.Format8bppIndexed);

            ColorPalette cp = MakeGrayscalePalette(256);
            // Entry i is gray level i, since i * 255 / 255 equals i for 0 to 255, so an alpha
            // value written as an index reads back as the same gray.
            for (uint i = 0; i < 256; i++)
            {
                uint v = ((i * 255) / 255);
                cp.Entries[i] = Color.FromArgb(255, (int)v, (int)v, (int)v);
            }

            // The Palette getter hands out a copy, so the edited palette must be assigned back for
            // its entries to apply.
            target.Palette = cp;

            BitmapData bdTarget = target.LockBits(new Rectangle(0, 0,
                source.Width, source.Height), ImageLockMode.ReadWrite, target.PixelFormat);

            IntPtr p = bdTarget.Scan0;
            int k = 0;

            // Rows in the locked buffer are padded to Stride bytes, a multiple of four, so after
            // each row k skips the padding: a 10-pixel-wide mask has stride 12 and skips 2 bytes.
            int stride = bdTarget.Stride;
            int offset = stride - target.Width;
            for (int y = 0; y < source.Height; y++)
            {
                for (int x = 0; x < source.Width; x++)
                {
                    byte a = sourceBitmap.GetPixel(x, y).A;

                    if (a != 0)
                        Marshal.WriteByte(p, k, a);

                    k++;
                }

                if (stride != source.Width)
                    k += offset;
            }

            // Unlocking commits the written bytes to target and must happen before the mask is
            // drawn.
            target.UnlockBits(bdTarget);

            return target;
        }

        /// <summary>
        /// ColorPalette has no public constructor, so one is taken from a throwaway 1x1 indexed
        /// bitmap; bitDepth acts as a colour count: above 16 picks 8bpp (256 entries), 3 to 16
        /// picks 4bpp, 2 or fewer picks 1bpp.
        /// </summary>
        ColorPalette MakeGrayscalePalette(uint bitDepth)
        {
            PixelFormat iBitType;
            iBitType = PixelFormat.Format1bppIndexed;
            if (bitDepth > 2) iBitType = PixelFormat.Format4bppIndexed;
            if (bitDepth > 16) iBitType = PixelFormat.Format8bppIndexed;

            Bitmap tmp = new Bitmap(1, 1, iBitType);
            ColorPalette pal = tmp.Palette;
            tmp.Dispose();
            return pal;
        }

        #endregion


        #region Properties

        /// <summary>
        /// Position and size are only read in Render, so changes after construction apply at the
        /// next render; zero or below for Width or Height switches back to automatic sizing.
        /// </summary>
        public float X
        {
            get { return positionX; }
            set { positionX = value; }
        }

        public float Y
        {
            get { return positionY; }
            set { positionY = value; }
        }

        public float Width
        {
            get { return imageWidth; }
            set { imageWidth = value; }
        }

        public float Height
        {
            get { return imageHeight; }
            set { imageHeight = value; }
        }

        public bool MultiFrameRendering
        {
            get { return multiFrameRendering; }
            set { multiFrameRendering = value; }
        }

        public bool TransparentRendering
        {
            get { return transparentRendering; }
            set { transparentRendering = value; }
        }

        /// <summary>
        /// Returns the element's own clone, not the picture passed in; there is no setter, so the
        /// picture is fixed at construction.
        /// </summary>
        public Image Image
        {
            get
            {
                return image;
            }
        }

        #endregion
    }
}
