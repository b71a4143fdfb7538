// Stand-in for ImageProcessor's ImageFactory and JpegFormat (package not served): load an image,
// resize it, set its format and save it, through System.Drawing.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using ImageProcessor.Imaging.Formats;

namespace ImageProcessor
{
    public class ImageFactory : IDisposable
    {
        private ImageFormat format;

        public ImageFactory(bool preserveExifData = false)
        {
        }

        public Image Image { get; private set; }

        public ImageFactory Load(Stream stream)
        {
            Image = Image.FromStream(stream);
            format = Image.RawFormat;
            return this;
        }

        public ImageFactory Format(ISupportedImageFormat imageFormat)
        {
            format = imageFormat.ImageFormat;
            return this;
        }

        public ImageFactory Resize(Size size)
        {
            var resized = new Bitmap(Image, size);
            Image.Dispose();
            Image = resized;
            return this;
        }

        public ImageFactory Save(Stream stream)
        {
            Image.Save(stream, format);
            return this;
        }

        public void Dispose()
        {
            Image?.Dispose();
        }
    }
}

namespace ImageProcessor.Imaging.Formats
{
    public interface ISupportedImageFormat
    {
        ImageFormat ImageFormat { get; }
    }

    public class JpegFormat : ISupportedImageFormat
    {
        public ImageFormat ImageFormat => ImageFormat.Jpeg;
    }
}
