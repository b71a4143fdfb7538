/*
 * Wraps a System.Drawing image as a PDF page element that can measure and paint itself. The
 * factory methods load a picture from a file path, from a stream, or from rich text rendered to a
 * bitmap, and then call Create to choose a concrete subclass by image type. Size in points comes
 * from pixel counts and resolution: a DPI set explicitly takes precedence over the image's own
 * value, and a default is used when neither is positive. When UseOriginalData is true,
 * GetImageData rereads the source bytes from FilePath or SourceStream on first request.
 * WriteMetadata can then attach them as a stream to the property bag that ISource.Provide returns.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
namespace Select.Pdf
{
	public abstract class ImageSource2 : BoundedElement3, ISource
	{
		/// <summary>
		/// Created lazily by GetOrCreatePropertyBag and null until then, so ISource.Provide returns
		/// null for an image that never needed a bag.
		/// </summary>
		private PdfStream2 propertyBag = null as PdfStream2;

		/// <summary>
		/// Holds the last result of GetPhysicalSize, which recomputes it on every call.
		/// </summary>
		private System.Drawing.SizeF physicalSize = default;

		/// <summary>
		/// Zero means no DPI was set, and the getters then fall back to the native image's
		/// resolution.
		/// </summary>
		private float horizontalDpi = 0f;

		private float verticalDpi = 0f;

		protected bool loaded = false;

		private int[] indices = new int[0];

		/// <summary>
		/// Shared by all instances and never cleared in this class; it records the path of the most
		/// recent TIFF loaded through LoadFromFile.
		/// </summary>
		internal static string lastTiffPath;

		/// <summary>
		/// Holds the stream reference itself, not a copy, for the most recent TIFF loaded through
		/// LoadFromStream.
		/// </summary>
		internal static System.IO.Stream lastTiffStream;

		/// <summary>
		/// Filled lazily by GetImageData; it is only read or written while UseOriginalData is true.
		/// </summary>
		internal PdfaMetadataWriter ImageData;

		internal bool UseOriginalData = false;

		internal CompressionLevel2 Compression = CompressionLevel2.Normal;

		internal string FilePath = string.Empty;

		internal System.IO.Stream SourceStream = null as System.IO.Stream;

		protected ImageSource2()
		{
		}

		public int GetPixelHeight()
		{
			return GetNativeImage().Height;
		}

		public int GetPixelWidth()
		{
			return GetNativeImage().Width;
		}

		public float GetHorizontalDpi()
		{
		    // A DPI set through SetResolution wins; otherwise the image's own value is used. A
		    // non-positive result from either source becomes the default.
		    float horizontalResolution = horizontalDpi == 0f && GetNativeImage() != null ? (GetNativeImage().HorizontalResolution) : (horizontalDpi);
			if (horizontalResolution <= 0f)
			{
				horizontalResolution = DpiConverter.DefaultHorizontalDpi;
			}
			return horizontalResolution;
		}

		public float GetVerticalDpi()
		{
		    float verticalResolution = verticalDpi == 0f && GetNativeImage() != null ? (GetNativeImage().VerticalResolution) : (verticalDpi);
			if (verticalResolution <= 0f)
			{
				verticalResolution = DpiConverter.DefaultVerticalDpi;
			}
			return verticalResolution;
		}

		public virtual System.Drawing.SizeF GetPhysicalSize()
		{
			// Each axis uses its own DPI. For example, a width of 600 pixels at 300 DPI is 2
			// inches, which is 144 points.
			physicalSize = this.ConvertPixelsToSize((float)GetPixelWidth(), (float)GetPixelHeight(), GetHorizontalDpi(), GetVerticalDpi());
			return physicalSize;
		}

		internal int[] GetIndices()
		{
			return indices;
		}

		internal void SetIndices(int[] value)
		{
			indices = value;
		}

		/// <summary>
		/// Because the bag is created lazily and kept, WriteMetadata and every other caller share
		/// one stream object per image.
		/// </summary>
		internal PdfStream2 GetOrCreatePropertyBag()
		{
			if (propertyBag == null)
			{
				propertyBag = new PdfStream2();
			}
			return propertyBag;
		}

		internal bool IsLoaded()
		{
			return loaded;
		}

		public static ImageSource2 LoadFromFile(string path)
		{
			if (path == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75624299));
			}
			// The file is opened through FileReader.ResolvePath, but lastTiffPath keeps the path
			// exactly as the caller passed it.
			System.Drawing.Image image = System.Drawing.Image.FromFile(FileReader.ResolvePath(path));
			ImageSource2 result = ImageSource2.Create(image);
			if (image.RawFormat.Equals(System.Drawing.Imaging.ImageFormat.Tiff))
			{
				lastTiffPath = path;
			}
			return result;
		}

		public static ImageSource2 LoadFromStream(Stream stream)
		{
			if (stream == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75624288));
			}
			// ValidateStream rejects a null or empty stream before Image.FromStream reads it.
			System.Drawing.Image image = System.Drawing.Image.FromStream(ImageSource2.ValidateStream(stream));
			ImageSource2 result = ImageSource2.Create(image);
			if (image.RawFormat.Equals(System.Drawing.Imaging.ImageFormat.Tiff))
			{
				lastTiffStream = stream;
			}
			return result;
		}

		public static ImageSource2 Create(System.Drawing.Image image)
		{
			if (image == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75624257));
			}
			ImageSource2 result = null;
            // Metafiles become MetafileDrawing; every other image, including all raster formats,
            // becomes FrameImage.
            if (image is System.Drawing.Imaging.Metafile)
            {
                result = new MetafileDrawing(image as System.Drawing.Imaging.Metafile);
            }
            else
            {
                result = new FrameImage(image);
            }
            return result;
		}

		public static ImageSource2 LoadScaled(string text, float width, ImageFormatKind format)
		{
			return ImageSource2.LoadWithResolution(text, width, 0f, format);
		}

		public static ImageSource2 LoadWithResolution(string text, float width, float height, ImageFormatKind format)
		{
			if (text == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75624374));
			}
			// The requested width and height are converted at the default DPI before the rich text
			// is rendered.
			System.Drawing.SizeF sizeF = ImageSource2.ConvertToPoints(width, height);
			System.Drawing.Image image = RtfImageRenderer.RenderToImage(text, sizeF.Width, sizeF.Height, format);
			if (image == null)
			{
				throw new FontException(StringResolver.Decode(-75624383));
			}
			ImageSource2 resource = ImageSource2.Create(image);
			// The bitmap is given the default DPI explicitly, so its physical size is computed at
			// the same resolution used to convert the requested size.
			resource.SetResolution(DpiConverter.DefaultHorizontalDpi, DpiConverter.DefaultVerticalDpi);
			return resource;
		}

		PdfObject2 ISource.Provide()
		{
			return propertyBag;
		}

		internal static System.IO.Stream ValidateStream(System.IO.Stream stream)
		{
			if (stream == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75624347));
			}
			// Reading Length means a stream that cannot seek throws here rather than inside
			// Image.FromStream.
			if (stream.Length <= 0L)
			{
				throw new ArgumentException(StringResolver.Decode(-75624336), StringResolver.Decode(-75624432));
			}
		    return stream;
		}

		public PdfaMetadataWriter GetImageData()
		{
			// The source is parsed only once. A non-empty FilePath takes precedence over
			// SourceStream, and the name from GetFormatName is passed to the reader along with it.
			if (UseOriginalData && ImageData == null)
			{
				using (System.IO.FileStream fileStream = this.FilePath != string.Empty ? new System.IO.FileStream(this.FilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read) : null)
				{
					DocumentReader2 reader = new DocumentReader2(fileStream != null ? fileStream : this.SourceStream, this.GetFormatName());
					ImageData = reader.ParseDocument();
				}
			}
			return ImageData;
		}

		public void SetImageData(PdfaMetadataWriter value)
		{
			// Assignments are silently ignored unless UseOriginalData is set.
			if (UseOriginalData)
			{
				ImageData = value;
			}
		}

		/// <summary>
		/// Maps JPEG, PNG, GIF and TIFF to a name; any other format yields an empty string.
		/// </summary>
		private string GetFormatName()
		{
            ImageFormat rawFormat = this.GetNativeImage().RawFormat;
             if (rawFormat.Equals(ImageFormat.Jpeg))
            {
                return StringResolver.Decode(-75601364);
            }
            if (rawFormat.Equals(ImageFormat.Png))
            {
                return StringResolver.Decode(-75601349);
            }
            if (rawFormat.Equals(ImageFormat.Gif))
            {
                return StringResolver.Decode(-75600948);
            }
            if (rawFormat.Equals(ImageFormat.Tiff))
            {
                return StringResolver.Decode(-75601359);
            }
            return string.Empty;
		}

		internal void WriteMetadata()
		{
			// Requires ImageData to be present, for example after GetImageData. The stream gets
			// two name entries and its byte length, then is linked by reference into the property
			// bag.
			PdfStream2 metadataStream = ImageData.GetStreamSet();
			metadataStream[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75624401));
			metadataStream[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75624386));
			metadataStream[StringResolver.Decode(-75624396)] = new NumericValue(metadataStream.GetBytes().Length);
			GetOrCreatePropertyBag()[StringResolver.Decode(-75624401)] = new ValueReference(metadataStream);
		}

		internal abstract System.Drawing.Image GetNativeImage();

		internal abstract void Prepare();

		/// <summary>
		/// Both dimensions use the default DPI, whatever this image's own resolution is.
		/// </summary>
		protected static System.Drawing.SizeF ConvertToPoints(float width, float height)
		{
			float num = DpiConverter.DefaultHorizontalDpi;
			float num2 = DpiConverter.DefaultVerticalDpi;
		    float convertedWidth = new DpiConverter(num).ToBase(width, MeasureUnit2.Point);
            float convertedHeight = new DpiConverter(num2).ToBase(height, MeasureUnit2.Point);
            System.Drawing.SizeF result = new System.Drawing.SizeF(convertedWidth, convertedHeight);
			return result;
		}

		internal void SetPropertyBag(PdfObject2 value)
		{
			if (value == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75623999));
			}
			// Only a PdfStream2 is accepted because the bag field is typed as one and is indexed
			// as a stream dictionary in WriteMetadata.
			if (!(value is PdfStream2))
			{
				throw new ArgumentException(StringResolver.Decode(-75623972), StringResolver.Decode(-75623949));
			}
			propertyBag = value as PdfStream2;
		}

		protected override void Paint(PageCanvas graphics)
		{
			if (graphics == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75624050));
			}
			// The image is drawn at the local origin, matching GetBounds, which also starts at
			// PointF.Empty.
			graphics.DrawImage(this, System.Drawing.PointF.Empty);
		}

		protected override System.Drawing.RectangleF GetBounds()
		{
			return new System.Drawing.RectangleF(System.Drawing.PointF.Empty, GetPhysicalSize());
		}

		/// <summary>
		/// Works like GetPhysicalSize but ignores the image's DPI and uses the defaults for both
		/// axes.
		/// </summary>
		protected internal System.Drawing.SizeF ConvertDpiToSize(float width, float height)
		{
		    float horizontal = DpiConverter.DefaultHorizontalDpi;
		    float vertical = DpiConverter.DefaultVerticalDpi;
		    return this.ConvertPixelsToSize(width, height, horizontal, vertical);
		}

		protected internal System.Drawing.SizeF ConvertPixelsToSize(float width, float height, float horizontalResolution, float verticalResolution)
		{
            // The axes are converted separately so that unequal DPI keeps the true proportions.
            // For example, 100 by 100 pixels at 200 by 100 DPI gives 36 by 72 points.
            DpiConverter horizontalConverter = new DpiConverter(horizontalResolution);
            DpiConverter verticalConverter = new DpiConverter(verticalResolution);
            float convertedWidth = horizontalConverter.Convert(width, MeasureUnit2.Pixel, MeasureUnit2.Point);
            float convertedHeight = (verticalConverter).Convert(height, MeasureUnit2.Pixel, MeasureUnit2.Point);
            System.Drawing.SizeF result = new System.Drawing.SizeF(convertedWidth, convertedHeight);
            return result;
        }

		/// <summary>
		/// Overrides the resolution the getters report; passing zero on an axis restores the native
		/// value for that axis.
		/// </summary>
		protected void SetResolution(float horizontal, float vertical)
		{
			horizontalDpi = horizontal;
			verticalDpi = vertical;
		}
	}
}
