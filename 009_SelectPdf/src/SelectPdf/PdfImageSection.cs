/*
 * Draws a picture inside a repeated page section through BindElement, which receives the section's
 * graphics as a plain object and does nothing unless it is a PdfGraphics. The constructors load or
 * clone the picture and build an ImageSource as PdfImageElement does, but wrap every failure in
 * HtmlToPdfException. Sizing follows the same automatic rules, with the visible bounds of the
 * graphics taking the place of the canvas, and only one frame is ever drawn. A picture with an
 * alpha channel always goes through a grayscale alpha mask, as there is no switch to turn that
 * off.
 */
namespace SelectPdf
{
    using System;
    using System.Diagnostics;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.Runtime.InteropServices;
    using System.Security;

    public class PdfImageSection : PdfSectionElement
    {
        #region Fields

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        float imageWidth = -1, imageHeight = -1;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        float positionX, positionY;

        /// <summary>
        /// Set3 is always given false here; there is no setter.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        bool allowPageBreak = false;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        Image image;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        ImageSource imageData;

        /// <summary>
        /// Defaults to 100; any int is accepted as given.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        int transparency = 100;

        #endregion


        #region Constructor

        /// <summary>
        /// Loads fileName, keeps a clone and disposes the loaded picture in finally even when
        /// cloning fails; each failure becomes HtmlToPdfException with the inner message.
        /// </summary>
        public PdfImageSection(float x, float y, float width, float height,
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
                throw new HtmlToPdfException(String.Format(MessageCatalog.Decode(
                    -75909679), e.Message));
            }

            try
            {
                image = (Image)img.Clone();
            }
            catch (System.Exception e)
            {
                throw new HtmlToPdfException(String.Format(MessageCatalog.Decode(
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
                throw new HtmlToPdfException(String.Format(MessageCatalog.Decode(
                    -75909768), e.Message));
            }
        }

        /// <summary>
        /// The caller keeps its own picture; a null imageObj makes Clone throw, which is rethrown
        /// as HtmlToPdfException.
        /// </summary>
        public PdfImageSection(float x, float y, float width, float height,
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
                throw new HtmlToPdfException(String.Format(MessageCatalog.Decode(
                    -75907968), e.Message));
            }

            try
            {
                imageData = ImageLoader.CreateFromImage(image);
            }
            catch (System.Exception e)
            {
                throw new HtmlToPdfException(String.Format(MessageCatalog.Decode(
                    -75909768), e.Message));
            }
        }

        internal ImageSource GetImageData()
        {
            return imageData;
        }

        #endregion


        #region Protected Methods

        /// <summary>
        /// Returns quietly for graphics that are not PdfGraphics, but throws when no picture is
        /// held.
        /// </summary>
        internal override void BindElement(object graphics, object graphicsExtendedGState)
        {
            PdfGraphics pdfGraphics;

            pdfGraphics = graphics as PdfGraphics;
            if (pdfGraphics == null)
                return;

            if (image == null)
                throw new HtmlToPdfException(MessageCatalog.Decode(-75909885));

            // Draw options come from the graphics' GetTransform, not from the element, and are
            // adjusted on that object before drawing.
            TextDrawOptions pdfPoints = pdfGraphics.GetTransform();
            pdfPoints.Set0(true);
            pdfPoints.Set1(true);
            pdfPoints.Set3(allowPageBreak);
            pdfPoints.Set2(true);
            pdfPoints.Set2(TextBreakMode.Cropping);

            float width = imageWidth;
            float height = imageHeight;

            PointF pdfLocation = new PointF(positionX, positionY);

            #region Single Frame Rendering

            // Automatic width is the visible width after positionX, capped at the natural width in
            // points: 300 pixels at 72 DPI give 300 points, so on 400-point bounds with X = 50
            // (350 left) the width is 300.
            if (imageWidth <= 0)
            {
                width = pdfGraphics.GetVisibleBounds().Width - positionX;
                float w1 = (float)((float)imageData.GetWidth() /
                    (float)imageData.DpiX() * 72.0);
                if (w1 < width)
                    width = w1;
            }

            // Height follows the aspect ratio of the pixel size scaled by the DPI values, whether
            // the width was given or computed.
            if (imageHeight <= 0)
            {
                float wcm = (float)imageData.GetWidth() / (float)imageData.DpiX();
                float hcm = (float)imageData.GetHeight() / (float)imageData.DpiY();

                height = width * hcm / wcm;
            }

            SizeF pdfSize = new SizeF(width, height);

            bool hasAlpha = image != null && Image.IsAlphaPixelFormat(image.PixelFormat);

            try
            {
                // With alpha, the picture and its mask are drawn as a pair; otherwise the
                // ImageSource is drawn directly, and any failure there, including while building
                // the mask, becomes one HtmlToPdfException.
                if (hasAlpha)
                {
                    Image cnv = CreateAlphaMask(image);
                    pdfGraphics.DrawImagePairSizedStyled(pdfLocation,
                        new SizeF(pdfSize.Width, pdfSize.Height), image, cnv, pdfPoints);
                }
                else
                {
                    pdfGraphics.DrawBitmapScaledClipped(pdfLocation, imageData, pdfSize, -1.0f, -1.0f,
                        pdfPoints, RectangleF.Empty);
                }
            }
            catch (System.Exception e)
            {
                throw new HtmlToPdfException(String.Format(MessageCatalog.Decode(
                    -75909834), e.Message));
            }

            pdfPoints.Set5();
            pdfPoints.Get2();
            #endregion
        }

        /// <summary>
        /// Builds the same mask as PdfImageElement: an 8bpp grayscale bitmap of source's size whose
        /// index per pixel is that pixel's alpha, read through GetPixel.
        /// </summary>
        [SecuritySafeCritical]
        Image CreateAlphaMask(Image source)
        {
            Bitmap sourceBitmap = source as Bitmap;

            Bitmap target = new Bitmap(source.Width, source.Height,
                PixelFormat.Format8bppIndexed);

            // Gray ramp where entry i is gray i; the palette is a copy, so it takes effect only
            // once assigned back through target.Palette.
            ColorPalette cp = MakeGrayscalePalette(256);
            for (uint i = 0; i < 256; i++)
            {
                uint v = ((i * 255) / 255);
                cp.Entries[i] = Color.FromArgb(255, (int)v, (int)v, (int)v);
            }

            target.Palette = cp;
            int width = source.Width;
            int height = source.Height;

            BitmapData bdTarget = target.LockBits(new Rectangle(0, 0,
                width, height), ImageLockMode.ReadWrite, target.PixelFormat);

            IntPtr p = bdTarget.Scan0;
            int k = 0;

            // Each row is padded to Stride bytes, so skipping stride minus width after a row puts
            // k at the next row's start: width 5 gives stride 8 and a 3-byte skip.
            int stride = bdTarget.Stride;
            int offset = stride - target.Width;
            for (int y = 0; y < height; y++)
            {
                for (int x = 0; x < width; x++)
                {
                    byte a = sourceBitmap.GetPixel(x, y).A;

                    if (a != 0)
                        Marshal.WriteByte(p, k, a);

                    k++;
                }

                if (stride != width)
                    k += offset;
            }

            target.UnlockBits(bdTarget);

            return target;
        }

        /// <summary>
        /// ColorPalette cannot be created directly, so this takes one from a temporary 1x1 indexed
        /// bitmap; 256 selects 8bpp and so 256 entries.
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


        #region Public Properties

        /// <summary>
        /// Read by BindElement on every bind; zero or below for Width or Height means automatic
        /// sizing.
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

        public Image Image
        {
            get
            {
                return image;
            }
        }

        public int Transparency
        {
            get { return transparency; }
            set { transparency = value; }
        }

        #endregion
    }
}
