/*
 * Keeps an image mainly as encoded bytes in a memory stream and decodes them into a Bitmap only
 * when Image is first read, caching that bitmap until new content arrives. Loading from a file, a
 * byte array, Base64 or an Image replaces the stream and drops the cached bitmap. Each of these
 * except SetImageNoCompress then runs CheckImageCompression, which may swap the bytes for a
 * smaller PNG. A separate scale rectangle, reset to the pixel size by ResetSize, holds the
 * placement that Left, Right, Top, Bottom, Width and Height read and write.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace SYTAREX.UI.Misc
{
    public class CompressedImage
    {
        #region Internal

        /// <summary>
        /// Decodes the stream through Image and compares it with the raw pixel size. For example,
        /// 100x100 at 32bpp is 40000 raw bytes, so a stream over 16000 bytes is re-encoded as PNG.
        /// The cached bitmap is kept, and nothing happens when nothing decodes (raw size 0).
        /// </summary>
        void CheckImageCompression()
        {
            int rawSize = RAWImageSize();
            if (rawSize > 0 && _stream.Length > (rawSize * 0.4f))
            {
                Image temp = Image;
                MemoryStream pngStream = new MemoryStream();
                temp.Save(pngStream, ImageFormat.Png);

                // The PNG replaces the stream only if it is at least 20% smaller: a 20000-byte
                // stream needs a PNG under 16000 bytes.
                if ((_stream.Length * 0.8f) > pngStream.Length)
                {
                    _stream = pngStream;
                }
            }
        }

        /// <summary>
        /// Decoded cache of _stream; it is filled lazily by the Image getter and must be nulled
        /// whenever _stream gets new content.
        /// </summary>
        private Image _decompressed;
        /// <summary>
        /// Placement rectangle, independent of the pixel size once it has been reset.
        /// </summary>
        private Rectangle _rect;
        /// <summary>
        /// Encoded bytes that Blob and Base64 return.
        /// </summary>
        private MemoryStream _stream;

        /// <summary>
        /// Encoding used by the Image setter and RotateFlip; Clone copies it.
        /// </summary>
        private ImageFormat format = ImageFormat.Png;

        /// <summary>
        /// Maps the extension case-insensitively, so "photo.JPG" gives Jpeg. Bmp is returned when
        /// there is no dot, when the only dot is the first character, and for any unknown
        /// extension.
        /// </summary>
        private static ImageFormat GetImageFormat(string FileName)
        {
            if (FileName.LastIndexOf(".") <= 0)
                return ImageFormat.Bmp;
            string suffix = FileName.Substring(FileName.LastIndexOf(".")).ToLower();
            switch (suffix)
            {
                case ".bmp": return ImageFormat.Bmp;
                case ".emf": return ImageFormat.Emf;
                case ".exif": return ImageFormat.Exif;
                case ".gif": return ImageFormat.Gif;
                case ".ico": return ImageFormat.Icon;
                case ".jpeg": return ImageFormat.Jpeg;
                case ".jpg": return ImageFormat.Jpeg;
                case ".png": return ImageFormat.Png;
                case ".tif": return ImageFormat.Tiff;
                case ".wmf": return ImageFormat.Wmf;
            }

            return ImageFormat.Bmp;
        }

        /// <summary>
        /// Bytes per pixel times pixel count. Formats not listed, such as indexed ones, count as 1
        /// byte per pixel: 200x100 at 24bpp gives 60000.
        /// </summary>
        private int RAWImageSize()
        {
            int res = 1;
            Image im = Image;

            if (im == null)
                return 0;

            if (
                im.PixelFormat == PixelFormat.Format16bppArgb1555
                || im.PixelFormat == PixelFormat.Format16bppGrayScale
                || im.PixelFormat == PixelFormat.Format16bppRgb555
                || im.PixelFormat == PixelFormat.Format16bppRgb565
            )
                res = 2;

            if (im.PixelFormat == PixelFormat.Format24bppRgb)
                res = 3;

            if (
                im.PixelFormat == PixelFormat.Format32bppArgb
                || im.PixelFormat == PixelFormat.Format32bppPArgb
                || im.PixelFormat == PixelFormat.Format32bppRgb
            )
                res = 4;

            if (im.PixelFormat == PixelFormat.Format48bppRgb)
                res = 6;

            if (im.PixelFormat == PixelFormat.Format64bppArgb || im.PixelFormat == PixelFormat.Format64bppPArgb)
                res = 8;

            return im.Width * im.Height * res;
        }

        #endregion

        /// <summary>
        /// State is copied only if the bitmap is already decoded; otherwise the clone is empty. The
        /// clone's scale rectangle is reset to the full pixel size.
        /// </summary>
        public CompressedImage Clone()
        {
            CompressedImage res = new CompressedImage();
            if (_decompressed != null)
            {
                res._decompressed = (Image)_decompressed.Clone();
                res._stream = new MemoryStream(_stream.ToArray());
                res._rect = new Rectangle(0, 0, _decompressed.Width, _decompressed.Height);
                res.format = format;
            }
            return res;
        }

        /// <summary>
        /// Copies the whole file into the stream's buffer, which SetLength has sized first. It does
        /// not call ResetSize, so the scale rectangle keeps its previous value.
        /// </summary>
        public void FileLoad(string FileName)
        {
            _decompressed = null;
            FileStream reader = File.OpenRead(FileName);
            _stream = new MemoryStream();
            _stream.SetLength(reader.Length);
            reader.Read(_stream.GetBuffer(), 0, (int)reader.Length);
            _stream.Flush();
            reader.Close();
            CheckImageCompression();
        }

        public void FileSave(string FileName)
        {
            // Decodes if needed and encodes in the format chosen from the extension.
            Image.Save(FileName, GetImageFormat(FileName));
        }

        public void ResetSize()
        {
            // Calling Image decodes and caches the bitmap, so _decompressed is set when the next
            // line reads it.
            if (Image != null)
                _rect = new Rectangle(0, 0, _decompressed.Width, _decompressed.Height);
        }

        /// <summary>
        /// Uses the cached bitmap directly, so it must already have been decoded. The result is
        /// re-encoded with format, and the scale rectangle is not changed.
        /// </summary>
        public void RotateFlip(RotateFlipType y)
        {
            _decompressed.RotateFlip(y);
            _stream = new MemoryStream();
            _decompressed.Save(_stream, format);
        }

        /// <summary>
        /// Pixel bounds at the origin, or an empty rectangle when nothing decodes.
        /// </summary>
        public Rectangle ImageRectangle
        {
            get
            {
                if (Image == null)
                    return new Rectangle();

                return new Rectangle(0, 0, _decompressed.Width, _decompressed.Height);
            }
        }

        public Rectangle ScaleRectangle
        {
            get
            {
                return _rect;
            }
        }

        /// <summary>
        /// Always stores PNG and skips the compression check. A null image leaves an empty stream,
        /// so Image returns null afterwards.
        /// </summary>
        public void SetImageNoCompress(Image image)
        {
            _decompressed = null;

            _stream = new MemoryStream();
            image?.Save(_stream, ImageFormat.Png);
            ResetSize();
        }

        // ---- Properties
        public Image Image
        {
            get
            {
                // Returns null for a missing or empty stream, and also when decoding throws.
                if (_stream == null)
                    return null;

                if (_stream.Length == 0)
                    return null;

                try
                {
                    if (_decompressed == null)
                    {
                        // The stream may be positioned at its end after writing, so it is rewound
                        // before decoding.
                        _stream.Seek(0, SeekOrigin.Begin);
                        _decompressed = new Bitmap(_stream);
                    }

                    return _decompressed;
                }
                catch
                {
                    return null;
                }
            }

            set
            {
                _decompressed = null;

                _stream = new MemoryStream();
                // A null value leaves an empty stream, which reads back as no image.
                if (value != null)
                {
                    value.Save(_stream, format);
                    CheckImageCompression();
                }
                ResetSize();
            }
        }

        public byte[] Blob
        {
            get
            {
                if (_stream == null)
                    return new byte[0];

                return _stream.ToArray();
            }

            set
            {
                _decompressed = null;

                // A null value keeps the old stream but clears the cache, so the old bytes are
                // decoded again on the next read.
                if (value != null)
                {
                    _stream = new MemoryStream(value);
                    CheckImageCompression();
                }
                ResetSize();
            }
        }

        public string Base64
        {
            get
            {
                if (_stream == null)
                    return null;

                return Convert.ToBase64String(_stream.ToArray());
            }

            set
            {
                // A null value clears both the bytes and the bitmap; invalid Base64 throws a
                // FormatException.
                if (value == null)
                {
                    _decompressed = null;
                    _stream = null;
                    return;
                }

                _decompressed = null;
                _stream = new MemoryStream(Convert.FromBase64String(value));
                CheckImageCompression();
                ResetSize();
            }
        }

        public int Left
        {
            get
            {
                return _rect.X;
            }

            set
            {
                _rect.X = value;
            }
        }

        public int Right
        {
            get
            {
                return _rect.Right;
            }

            // Keeps the width and moves the origin: with width 50, setting Right to 200 gives X =
            // 150.
            set
            {
                _rect.X = value - _rect.Width;
            }
        }

        public int Top
        {
            get
            {
                return _rect.Y;
            }

            set
            {
                _rect.Y = value;
            }
        }

        public int Bottom
        {
            get
            {
                return _rect.Bottom;
            }

            // Same as Right, but vertical: with height 40, setting Bottom to 100 gives Y = 60.
            set
            {
                _rect.Y = value - _rect.Height;
            }
        }

        public int Width
        {
            get
            {
                return _rect.Width;
            }

            // Changes only the scale rectangle, not the bitmap's pixels.
            set
            {
                _rect.Width = value;
            }
        }

        public int Height
        {
            get
            {
                return _rect.Height;
            }

            set
            {
                _rect.Height = value;
            }
        }
    }
}
