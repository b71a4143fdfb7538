// Stand-in for FreeImageAPI (the .NET wrapper of FreeImage): images loaded and saved through
// System.Drawing, so the formats are those that System.Drawing reads and writes.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace FreeImageAPI
{
    public enum FREE_IMAGE_FORMAT
    {
        FIF_UNKNOWN = -1,
        FIF_BMP,
        FIF_ICO,
        FIF_JPEG,
        FIF_JNG,
        FIF_KOALA,
        FIF_LBM,
        FIF_MNG,
        FIF_PBM,
        FIF_PCD,
        FIF_PCX,
        FIF_PPM,
        FIF_PNG,
        FIF_RAS,
        FIF_TARGA,
        FIF_TIFF,
        FIF_WBMP,
        FIF_PSD,
        FIF_CUT,
        FIF_XBM,
        FIF_XPM,
        FIF_DDS,
        FIF_GIF,
        FIF_HDR,
        FIF_SGI,
        FIF_J2K,
        FIF_JP2,
        FIF_PFM,
        FIF_PICT,
        FIF_RAW
    }

    public enum FREE_IMAGE_LOAD_FLAGS
    {
        DEFAULT,
        GIF_PLAYBACK,
        JPEG_FAST,
        PCD_BASE,
        PNG_DEFAULT,
        RAW_DISPLAY,
        RAW_PREVIEW,
        TIFF_DEFAULT
    }

    public enum FREE_IMAGE_SAVE_FLAGS
    {
        PNG_Z_DEFAULT_COMPRESSION
    }

    /// <summary>A loaded image.</summary>
    public struct FIBITMAP
    {
        internal Bitmap Bitmap;
    }

    public static class FreeImage
    {
        private static readonly Dictionary<FREE_IMAGE_FORMAT, ImageFormat> Formats = new Dictionary<FREE_IMAGE_FORMAT, ImageFormat>
        {
            [FREE_IMAGE_FORMAT.FIF_BMP] = ImageFormat.Bmp,
            [FREE_IMAGE_FORMAT.FIF_ICO] = ImageFormat.Icon,
            [FREE_IMAGE_FORMAT.FIF_JPEG] = ImageFormat.Jpeg,
            [FREE_IMAGE_FORMAT.FIF_PNG] = ImageFormat.Png,
            [FREE_IMAGE_FORMAT.FIF_TIFF] = ImageFormat.Tiff,
            [FREE_IMAGE_FORMAT.FIF_GIF] = ImageFormat.Gif
        };

        /// <summary>The first frame of the file, read into memory so that the file stays free.</summary>
        public static Bitmap LoadBitmap(string filename, FREE_IMAGE_LOAD_FLAGS flags, FREE_IMAGE_FORMAT format)
        {
            using (var stream = new MemoryStream(File.ReadAllBytes(filename)))
            using (var image = Image.FromStream(stream))
                return new Bitmap(image);
        }

        /// <summary>Saves in the format the file name's extension names.</summary>
        public static bool SaveBitmap(Bitmap bitmap, string filename, FREE_IMAGE_SAVE_FLAGS flags)
        {
            var extension = Path.GetExtension(filename).ToLowerInvariant();
            var format = extension == ".jpg" || extension == ".jpeg" ? ImageFormat.Jpeg
                : extension == ".bmp" ? ImageFormat.Bmp
                : extension == ".gif" ? ImageFormat.Gif
                : extension == ".tif" || extension == ".tiff" ? ImageFormat.Tiff
                : ImageFormat.Png;
            // Through a file stream, so that a path written with backslashes is mapped (MONO_IOMAP).
            using (var file = File.Create(filename)) bitmap.Save(file, format);
            return true;
        }

        public static bool Save(FREE_IMAGE_FORMAT type, FIBITMAP dib, string filename, FREE_IMAGE_SAVE_FLAGS flags)
        {
            if (dib.Bitmap == null || !Formats.TryGetValue(type, out var format)) return false;
            using (var file = File.Create(filename)) dib.Bitmap.Save(file, format);
            return true;
        }
    }
}
