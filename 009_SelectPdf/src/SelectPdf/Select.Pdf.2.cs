/*
 * Turns a PDF held by the base tool into one GDI+ image per page, then hands those images back,
 * writes them as numbered files, or packs them into one LZW-compressed multi-page TIFF in memory
 * or on disk. Every output path starts with ConvertToImages, which reads the resolution and
 * colour-space settings, so those settings must be set before any Convert or Save call. The two
 * TIFF methods share one encoder sequence: save the first frame with the multi-frame flag, add the
 * rest as pages, then flush. A rectangle element fills a box through the PDF graphics layer and
 * reports the last page and area it reached as a PdfRenderingResult.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace SelectPdf
{
    #region PdfRasterizer

    /// <summary>
	/// PdfRasterizer converts a PDF to an array of images.
	/// </summary>
    public class PdfRasterizer : PdfTool
    {
        /// <summary>
        /// PdfRasterizer constructor.
        /// </summary>
        public PdfRasterizer()
            : base()
        {
        }

        #region Public members

        /// <summary>
        /// Holds the enum's zero value until set; it is cast to int when passed to the extraction
        /// options.
        /// </summary>
        private PdfRasterizerColorSpace colorSpace;

        /// <summary>
        /// Gets/sets a value that indicates the color space used when saving the images.
        /// The default value is PdfRasterizerColorSpace.ARGB.
        /// </summary>
        public PdfRasterizerColorSpace ColorSpace
        {
            get { return colorSpace; }
            set { colorSpace = value; }
        }

        /// <summary>
        /// Passed to the extraction options unchanged and never range-checked.
        /// </summary>
        private int resolution = 120;

        /// <summary>
        /// Gets/sets an integer value that indicates image resolution in pixels per inch (ppi).
        /// The default value is 120 ppi.
        /// </summary>
        public int Resolution
        {
            get { return resolution; }
            set { resolution = value; }
        }

        /// <summary>
        /// Starts as the application domain's base directory; Save and SaveTiff check that it
        /// exists before any conversion runs.
        /// </summary>
        private string imagesPath = AppDomain.CurrentDomain.BaseDirectory;

        /// <summary>
        /// Gets/sets the folder used for saving the images.
        /// The default values is the current folder.
        /// </summary>
        public string ImagesPath
        {
            get { return imagesPath; }
            set { imagesPath = value; }
        }

        /// <summary>
        /// Used as "{prefix}_{n}.{ext}" for single images and "{prefix}.tiff" for the combined
        /// TIFF.
        /// </summary>
        private string imagesPrefix = "image";

        /// <summary>
        /// Gets/sets the image filename prefix.
        /// The default value is "image".
        /// </summary>
        public string ImagesPrefix
        {
            get { return imagesPrefix; }
            set { imagesPrefix = value; }
        }

        /// <summary>
        /// Used both as the encoder format and, lower-cased through ToString, as the file
        /// extension, so Png gives ".png".
        /// </summary>
        private ImageFormat imagesFormat = ImageFormat.Png;

        /// <summary>
        /// Gets/sets the file format used for the images.
        /// The default value is PNG.
        /// </summary>
        public ImageFormat ImagesFormat
        {
            get { return imagesFormat; }
            set { imagesFormat = value; }
        }

        /// <summary>
        /// Convert the PDF to an array of images.
        /// </summary>
        /// <returns>Array of images</returns>
        public Image[] ConvertToImages()
        {            
            // Stops here before any work when no PDF bytes are loaded.
            if (pdfBytes == null)
                throw new PdfRasterizerException("A PDF is required for conversion!.");

            try
            {
                // A data URI prefix with no payload; the PDF content itself is passed as the last
                // argument, pdfBytes.
                string url = "data:application/pdf;base64,";                
                bool textOnTop = HasValidLicense();

                // Timeout is multiplied by 1000 and cast to uint, so a Timeout of 30 is passed as
                // 30000.
                PdfTextExtractor util = new PdfTextExtractor(new ExtractionOptions(url, string.Empty, this.UserPassword, string.Empty, ExtractionMode.LogPath, this.StartPageNumber, this.EndPageNumber, 
                    this.resolution, (int)this.colorSpace, false, true, true, true, false, false, 0, 0, 0, 0, (uint)(this.Timeout * 1000), this.GlobalProperties.PdfToolsFullPath, pdfBytes));
                // Refresh performs the extraction; the fault check and the block lists are read
                // only after it.
                util.Refresh();
                if (util.IsFaulted())
                    throw new PdfRasterizerException("PDF to image conversion error: " + util.GetErrorText());

                // docInfo is replaced only when secondary blocks exist; otherwise it keeps its
                // earlier value.
                if (util.GetSecondaryBlocks().Count > 0)
                    docInfo = this.ParseDocInfo(util.GetSecondaryBlocks());

                // One image per primary block, kept in block order, so images[0] is the first
                // block returned.
                Image[] images = new Image[util.GetPrimaryBlocks().Count];
                for (int i=0; i<images.Length; i++)
                {
                    Image img = ((PageTextResult)util.GetPrimaryBlocks()[i]).ToImage();
                    if (textOnTop)
                        this.ImageDebug(img, "TEXT ON TOP");
                    images[i]=img;
                }

                return images;
            }
            catch (Exception ex)
            {
                // Every failure, including the PdfRasterizerException thrown above, is rethrown as
                // a new PdfRasterizerException that keeps only the message and drops the inner
                // type and stack trace.
                throw new PdfRasterizerException(ex.Message);
            }
        }

        /// <summary>
        /// Scans the installed GDI+ encoders for an exact MIME-type match and returns null when
        /// none matches.
        /// </summary>
        ImageCodecInfo GetEncoderInfo(string mimeType)
        {
            int j;
            ImageCodecInfo[] encoders;
            encoders = ImageCodecInfo.GetImageEncoders();
            for (j = 0; j < encoders.Length; ++j)
            {
                if (encoders[j].MimeType == mimeType)
                    return encoders[j];
            }
            return null;
        }

        /// <summary>
        /// Convert the PDF to a TIFF image.
        /// </summary>
        /// <returns>TIFF image</returns>
        public byte[] ConvertToTiff()
        {
            try
            {
                // Conversion errors arrive already wrapped and are wrapped again below, giving for
                // example "Error while saving the images: PDF to image conversion error: ...".
                Image[] images = this.ConvertToImages();
                if (images.Length == 0)
                    throw new PdfRasterizerException("No images to save!");
                MemoryStream ms = new MemoryStream();
                // The first page is re-encoded as TIFF and reloaded so that the image object
                // driving the multi-frame save is a TIFF frame.
                images[0].Save(ms, ImageFormat.Tiff);
                Image image = Image.FromStream(ms);
                ImageCodecInfo info = GetEncoderInfo("image/tiff");
                EncoderParameter parameter;
                Encoder encoder = System.Drawing.Imaging.Encoder.SaveFlag;
                EncoderParameters parameters = new EncoderParameters(2);
                MemoryStream result = new MemoryStream();
                // The MultiFrame save flag on the first Save opens a multi-frame stream that later
                // SaveAdd calls extend; LZW compression is applied.
                parameters.Param[0] = new EncoderParameter(encoder, (long)EncoderValue.MultiFrame);
                parameters.Param[1] = new EncoderParameter(System.Drawing.Imaging.Encoder.Compression, (long)EncoderValue.CompressionLZW);
                image.Save(result, info, parameters);                
                // From here on each SaveAdd appends one page frame, so pages 2 to N follow the
                // first in order.
                parameters.Param[0] = new EncoderParameter(encoder, (long)EncoderValue.FrameDimensionPage);
                for (int i = 1; i < images.Length; ++i)
                    image.SaveAdd(images[i], parameters);
                // The Flush call closes the multi-frame stream; until it runs the TIFF is
                // incomplete.
                parameter = new EncoderParameter(encoder, (long)EncoderValue.Flush);
                parameters.Param[0] = parameter;
                parameters.Param[1] = new EncoderParameter(System.Drawing.Imaging.Encoder.Compression, (long)EncoderValue.LastFrame);
                image.SaveAdd(parameters);
                // Returns a copy of the written bytes made with ToArray.
                return result.ToArray();
            }
            catch (Exception ex)
            {
                throw new PdfRasterizerException(string.Format(
                    "Error while saving the images: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Save the images in the specified folder.
        /// </summary>
        public void Save()
        {
            // The folder is checked first, so a missing folder fails without rendering anything.
            if (!Directory.Exists(this.imagesPath))
                throw new PdfRasterizerException(
                    string.Format("The folder {0} does not exist.", this.imagesPath));

            Image[] images = this.ConvertToImages();

            for (int i = 0; i < images.Length; i++)
            {
                // Numbers start at 1: with prefix "image" and PNG, the third page is written to
                // "image_3.png".
                string file = System.IO.Path.Combine(this.imagesPath, 
                    string.Format("{0}_{1}.{2}", this.imagesPrefix, 
                    i + 1, this.imagesFormat.ToString().ToLower()));

                try
                {
                    // A failed save ends the loop; files written for earlier pages stay on disk.
                    images[i].Save(file, this.imagesFormat);
                }
                catch (Exception ex)
                {
                    throw new PdfRasterizerException(string.Format(
                        "Could not save the image {0}: {1}.", file, ex.Message));
                }
            }
        }

        /// <summary>
        /// Save a multiple images TIFF image in the specified folder.
        /// </summary>
        public void SaveTiff()
        {
            // As in Save, a missing folder is reported before any rendering.
            if (!Directory.Exists(this.imagesPath))
                throw new PdfRasterizerException(
                    string.Format("The folder {0} does not exist.", this.imagesPath));

            try
            {
                // Same encoder sequence as ConvertToTiff, but the multi-frame stream is the file
                // "{prefix}.tiff" in ImagesPath.
                Image[] images = this.ConvertToImages();
                string file = System.IO.Path.Combine(this.imagesPath,
                        string.Format("{0}.tiff", this.imagesPrefix));
                if (images.Length == 0)
                    throw new PdfRasterizerException("No images to save!");
                MemoryStream ms = new MemoryStream();
                images[0].Save(ms, ImageFormat.Tiff);
                Image image = Image.FromStream(ms);
                ImageCodecInfo info = GetEncoderInfo("image/tiff");
                EncoderParameter parameter;
                Encoder encoder = System.Drawing.Imaging.Encoder.SaveFlag;
                EncoderParameters parameters = new EncoderParameters(2);
                parameters.Param[0] = new EncoderParameter(encoder, (long)EncoderValue.MultiFrame);
                parameters.Param[1] = new EncoderParameter(System.Drawing.Imaging.Encoder.Compression, (long)EncoderValue.CompressionLZW);
                // The first frame opens the file with the MultiFrame flag; SaveAdd adds the
                // remaining pages and the final Flush closes it.
                image.Save(file, info, parameters);
                parameters.Param[0] = new EncoderParameter(encoder, (long)EncoderValue.FrameDimensionPage);
                for (int i = 1; i < images.Length; ++i)
                    image.SaveAdd(images[i], parameters);
                parameter = new EncoderParameter(encoder, (long)EncoderValue.Flush);
                parameters.Param[0] = parameter;
                parameters.Param[1] = new EncoderParameter(System.Drawing.Imaging.Encoder.Compression, (long)EncoderValue.LastFrame);
                image.SaveAdd(parameters);                
            }
            catch (Exception ex)
            {
                throw new PdfRasterizerException(string.Format(
                    "Error while saving the images: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Draws the text in red 25pt Times New Roman at the top-left corner, and again at the
        /// bottom-left when the image is taller than 100 pixels; any drawing error is ignored and
        /// the image is left as it is.
        /// </summary>
        void ImageDebug(Image img, string text)
        {
            try
            {
                Graphics g = Graphics.FromImage(img);                
                Brush brush = new SolidBrush(Color.Red);
                Font font = new Font("Times New Roman", 25.0F);
                g.DrawString(text, font, brush, new PointF(0, 0));
                if (img.Height > 100)
                {
                    SizeF stringSize = g.MeasureString(text, font);
                    // The text height is taken from MeasureString, so the bottom copy ends exactly
                    // at the last pixel row.
                    g.DrawString(text, font, brush, new PointF(0, img.Height - stringSize.Height));
                }
                font.Dispose();
                brush.Dispose();
                g.Dispose();
            }
            catch
            {
            }
        }

        #endregion
    }

    #endregion

    #region PdfRectangleElement

    /// <summary>
    /// A PDF element that fills one rectangle through the page graphics and reports, as a
    /// PdfRenderingResult, the last page index and area the layout reached.
    /// </summary>
    public class PdfRectangleElement : PdfElement
    {
        #region Constructors

        /// <summary>
        /// Creates a new PdfRectangleElement instance.
        /// </summary>
        /// <param name="x">X coordinate of upper-left corner of rectangle</param>
        /// <param name="y">Y coordinate of upper-left corner of rectangle</param>
        /// <param name="width">rectangle width</param>
        /// <param name="height">rectangle height</param>
        public PdfRectangleElement(float x, float y, float width, float height)
        {
            this.x = x;
            this.y = y;
            this.width = width;
            this.height = height;
        }

        /// <summary>
        /// Creates a new PdfRectangleElement instance.
        /// </summary>
        /// <param name="rectangle">a rectangle that defines location and size of this element</param>
        public PdfRectangleElement(RectangleF rectangle)
        {
            this.x = rectangle.X;
            this.y = rectangle.Y;
            this.width = rectangle.Width;
            this.height = rectangle.Height;
        }
        #endregion

        /// <summary>
        /// Stored exactly as given by either constructor; negative or zero sizes are not rejected
        /// here.
        /// </summary>
        float x, y, width, height;

        /// <summary>
        /// Prepares the graphics, sets the layout options to cropping break mode, fills the
        /// rectangle with no extra clip rectangle, then reads the last page index and rectangle
        /// from those same options to build the result.
        /// </summary>
        internal override PdfRenderingResult Render(PdfCanvas canvas)
        {
            PdfGraphics gpu = canvas.Graphics;
            TextDrawOptions pc = PdfPageLayoutResult;
            PrepareGraphics(gpu);
            // Cropping break mode is set before the fill so the layout uses it when the rectangle
            // is drawn.
            pc.SetBreakMode(TextBreakMode.Cropping);
            RectangleF pageLastRectangle = RectangleF.Empty;
            try
            {
                gpu.FillRectangleXYWHStyledClipped(x, y, width, height, pc, RectangleF.Empty);
            }
            catch (Exception ex)
            {
                // Only the fill is wrapped; the message of the underlying error is kept and its
                // type is replaced by PdfDocumentException.
                throw new PdfDocumentException(string.Format("Could not add rectangle: {0}", ex.Message));
            }

            // Read after the fill, so these values reflect where this rectangle's drawing ended.
            int lastPageIndex = pc.GetLastPageIndex();
            pageLastRectangle = pc.GetLastPageRectangle();
            return new PdfRenderingResult(lastPageIndex, pageLastRectangle);
        }
    }

    #endregion

    #region PdfRenderingResult

    /// <summary>
	/// The result of a rendering process. Holds information about the rendering.
	/// </summary>
    public class PdfRenderingResult
    {
        #region Constructors

        /// <summary>
        /// Leaves the defaults: page index 0 and an empty rectangle.
        /// </summary>
        internal PdfRenderingResult()
        { }

        /// <summary>
        /// Used by Render to carry the page index and rectangle read from the layout options after
        /// drawing.
        /// </summary>
        internal PdfRenderingResult(int pdfPageLastIndex, RectangleF pdfPageLastRectangle)
        {
            this.pdfPageLastIndex = pdfPageLastIndex;
            this.pdfPageLastRectangle = pdfPageLastRectangle;
        }
        #endregion

        #region Public members

        /// <summary>
        /// Zero until set by the constructor or the setter.
        /// </summary>
        int pdfPageLastIndex = 0;

        /// <summary>
        /// Gets/sets an integer value that represents the index of the last PDF page where the HTML content was rendered.
        /// </summary>
        public int PdfPageLastIndex
        {
            get { return pdfPageLastIndex; }
            set { pdfPageLastIndex = value; }
        }

        /// <summary>
        /// RectangleF.Empty until set.
        /// </summary>
        RectangleF pdfPageLastRectangle = RectangleF.Empty;

        /// <summary>
        /// Gets/sets a RectangleF value that represents the rectangle in the page contentAreaPosition where the HTML content was rendered.
        /// </summary>
        public RectangleF PdfPageLastRectangle
        {
            get { return pdfPageLastRectangle; }
            set { pdfPageLastRectangle = value; }
        }
        #endregion
    }

    #endregion
}
