/*
 * Turns a System.Drawing image into an image stream object for a generated document, one frame at
 * a time. Prepare is the entry point and runs a fixed sequence. EncodeImage picks an encoder from
 * the image's raw format and fills the stream bytes. ApplyMask attaches a color-key array or a
 * second FrameImage as a mask. WriteImageDictionary and WriteDecodeParams then write size, bit
 * depth, filter and decode entries. The steps share state through bitsPerComponent, colorSpace,
 * rawEncoding, flateApplied and outputState, so each step depends on what the earlier ones left
 * behind.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

public partial class ImageDescriptor {
    private bool boundsSet;
    private RectangleF bounds;
    private PageMode primaryLayer;
    private FitMode pixelSource;
    /// <summary>
    /// Copies every setting from another descriptor. The bounds flag is restored last because
    /// SetBounds always sets it to true, even when the source never had bounds set.
    /// </summary>
    public ImageDescriptor(ImageDescriptor source) : this() {
        if (source == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75624162));
        }
        SetPixelSource(source.GetPixelSource());
        SetPrimaryLayer(source.GetPrimaryLayer());
        SetBounds(source.GetBounds());
        boundsSet = source.IsBoundsSet();
    }
    public PageMode GetPrimaryLayer() {
        return primaryLayer;
    }
    public void SetPrimaryLayer(PageMode value) {
        primaryLayer = value;
    }
    public FitMode GetPixelSource() {
        return pixelSource;
    }
    public void SetPixelSource(FitMode value) {
        pixelSource = value;
    }
    public RectangleF GetBounds() {
        return bounds;
    }
    /// <summary>
    /// Storing any rectangle, including an empty one, counts as setting the bounds. IsBoundsSet
    /// then reports true.
    /// </summary>
    public void SetBounds(RectangleF value) {
        bounds = value;
        boundsSet = true;
    }
    internal bool IsBoundsSet() {
        return boundsSet;
    }
}

/// <summary>
/// Holds a label, an index and a length, exactly as passed to the constructor.
/// </summary>
internal sealed class FrameRecord {
    internal string Label;
    internal int Index;
    internal int Length;
    internal FrameRecord(string label, int index, int length) {
        Label = label;
        Index = index;
        Length = length;
    }
}

internal sealed partial class FrameImage : ImageSource2, IDisposable {
    /// <summary>
    /// The pixel format value the constructor and EncodeImage compare against to route images
    /// through the CMYK handling.
    /// </summary>
    private const PixelFormat CmykPixelFormat = (PixelFormat)8207;
    /// <summary>
    /// The GDI+ image being encoded. It is set to null on Dispose, after which GetFrameCount
    /// returns 0.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Image image;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Stream stream;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int activeFrame;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private FrameDimension frameDimension;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ContainerState frameProvider;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int bitsPerComponent;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ColorSpace3 colorSpace;
    /// <summary>
    /// When true, EncodeWithFilter always goes to EncodeRaw. PNG images with alpha set this, and
    /// ApplyMask sets it on every mask image.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool rawEncoding;
    /// <summary>
    /// One slot per frame, filled in the constructor with -1 to mean unused. IsFrameProcessed
    /// writes each frame number into the first free slot the first time that frame is seen.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int[] processedFrames;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool disposed;
    /// <summary>
    /// 0 means nothing decided yet. WriteImageDictionary sets 1 or 2, and WriteDecodeParams reads
    /// the value to choose which decode parameter block to write.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int outputState;
    /// <summary>
    /// A copy of the source's encoded bytes, captured only by the constructor's CMYK branch.
    /// EncodeJpeg uses it in place of re-encoding and then disposes it.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Stream cmykStream;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private List<byte> globalSegments;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private RasterOps rasterOps;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private CompressionKind compression;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal bool QualityChanged;
    /// <summary>
    /// Set only when EncodeRaw deflates TIFF data. It stops WriteImageDictionary from marking an
    /// output state, so WriteDecodeParams adds no decode parameters.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool flateApplied;
    /// <summary>
    /// JPEG quality from 0 to 100. At 100, EncodeRaw copies the pixels unchanged instead of
    /// re-encoding them as JPEG.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private long quality = 100L;
    public FrameImage(Image source) {
        if (source == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75621757));
        }
        // Metafiles are rasterized into a Bitmap first, because the later code locks bits and
        // reads frames, which needs a raster image.
        if (source is Metafile) {
            source = new Bitmap(source);
        }
        // When the pixel format matches CmykPixelFormat and the OS version reads 6.1, the source's
        // own encoded bytes are kept. The color space is then fixed as CMYK rather than decided
        // after re-encoding.
        if (source.PixelFormat == CmykPixelFormat && System.Environment.OSVersion.Version.Minor == 1 && System.Environment.OSVersion.Version.Major == 6) {
            cmykStream = new MemoryStream();
            source.Save(cmykStream, source.RawFormat);
            cmykStream.Position = 0L;
            colorSpace = ColorSpace3.CMYK;
        }
        // Must be assigned before GetBitsPerComponent, because the 1 bpp branch of that method
        // reads image.Palette.
        image = source;
        bitsPerComponent = GetBitsPerComponent(source.PixelFormat);
        Guid[] dimensions = image.FrameDimensionsList;
        // Only the first frame dimension listed by the image is used. Frame counts and frame
        // selection all go through this dimension.
        frameDimension = new FrameDimension(dimensions[0]);
        int length = GetFrameCount();
        processedFrames = new int[length];
        for (int i = 0; i < length; i++) {
            processedFrames[i] = -1;
        }
    }
    /// <summary>
    /// The path is resolved twice: once to load the bitmap and once to record it in FilePath.
    /// OwnsSource is set only after the bitmap has loaded.
    /// </summary>
    public FrameImage(string path, bool ownsSource) : this(new Bitmap(FileReader.ResolvePath(path))) {
        OwnsSource = ownsSource;
        FilePath = FileReader.ResolvePath(path);
    }
    /// <summary>
    /// The stream is validated before GDI+ decodes it, and it is kept in SourceStream. GDI+ needs
    /// the stream of an image created from a stream to stay open for the image's lifetime.
    /// </summary>
    public FrameImage(Stream source, bool ownsSource) : this(Image.FromStream(ImageSource2.ValidateStream(source))) {
        OwnsSource = ownsSource;
        SourceStream = source;
    }
    internal int GetOutputState() {
        return outputState;
    }
    internal void SetOutputState(int value) {
        outputState = value;
    }
    public int GetActiveFrame() {
        return activeFrame;
    }
    /// <summary>
    /// Accepts 0 to frame count minus one and makes GDI+ switch to that frame, so later pixel reads
    /// see it. After Dispose the frame count is 0, so every value throws.
    /// </summary>
    public void SetActiveFrame(int value) {
        if (value < 0 || value >= GetFrameCount()) {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75621730));
        }
        activeFrame = value;
        if (image != null) {
            image.SelectActiveFrame(frameDimension, activeFrame);
        }
    }
    public int GetFrameCount() {
        if (image == null) {
            return 0;
        }
        return image.GetFrameCount(frameDimension);
    }
    public ContainerState GetFrameProvider() {
        return frameProvider;
    }
    /// <summary>
    /// An eight-bit IndexedImageReader must wrap an image of exactly this image's size, otherwise
    /// the call throws. Any other provider, including a ColorGradient, is stored without checks.
    /// </summary>
    public void SetFrameProvider(ContainerState provider) {
        if (provider is IndexedImageReader) {
            IndexedImageReader reader = provider as IndexedImageReader;
            if (reader.IsEightBit()) {
                Image maskImage = reader.Image().image;
                if (image != null && image.Size != maskImage.Size) {
                    throw new ArgumentException(StringResolver.Decode(-75621716));
                }
            }
        }
        frameProvider = provider;
    }
    public long GetQuality() {
        return quality;
    }
    /// <summary>
    /// The range 0 to 100 is inclusive. QualityChanged is raised even when the value does not
    /// change, and EncodeImage later copies it into the stream's isReadOnly flag.
    /// </summary>
    public void SetQuality(long value) {
        if (value > 100L || value < 0L) {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75621804), value, StringResolver.Decode(-75621786));
        }
        QualityChanged = true;
        quality = value;
    }
    internal override Image GetNativeImage() {
        return image;
    }
    public CompressionKind GetCompression() {
        return compression;
    }
    public void SetCompression(CompressionKind value) {
        compression = value;
    }
    public void Dispose() {
        Dispose(true);
        GC.SuppressFinalize(this);
    }
    /// <summary>
    /// The GDI+ image is disposed only on an explicit Dispose. Segment data and RasterOps are
    /// released on both paths. The disposed flag turns repeated calls into no-ops.
    /// </summary>
    private void Dispose(bool disposing) {
        if (!disposed) {
            if (disposing) {
                GetNativeImage().Dispose();
            }
            if (globalSegments != null) {
                globalSegments.Clear();
            }
            if (rasterOps != null) {
                rasterOps.Release();
                rasterOps = null;
            }
            image = null;
            disposed = true;
        }
    }
    /// <summary>
    /// Each frame is written at most once, and IsFrameProcessed records the frame as it answers.
    /// The order of steps matters. EncodeImage can install a mask provider that ApplyMask then
    /// uses. Encoding also fixes bitsPerComponent and the filter entry that WriteImageDictionary
    /// reads. WriteDecodeParams relies on the outputState that WriteImageDictionary has just set.
    /// </summary>
    internal override void Prepare() {
        if (!IsFrameProcessed(GetActiveFrame())) {
            SetPropertyBag(new PdfStream2());
            if (GetImageData() != null) {
                WriteMetadata();
            }
            EncodeImage();
            ApplyMask();
            WriteColorSpace();
            WriteImageDictionary();
            WriteDecodeParams();
        }
    }
    /// <summary>
    /// Returns the bits per color component for a GDI+ pixel format. Unknown formats fall back to
    /// 8.
    /// </summary>
    private int GetBitsPerComponent(PixelFormat format) {
        switch (format) {
            case PixelFormat.Format48bppRgb:
            case PixelFormat.Format64bppPArgb:
            case PixelFormat.Format64bppArgb:
                return 16;
            case PixelFormat.Format16bppRgb555:
            case PixelFormat.Format16bppRgb565:
            case PixelFormat.Format24bppRgb:
            case PixelFormat.Format32bppRgb:
            case PixelFormat.Format8bppIndexed:
            case PixelFormat.Format16bppArgb1555:
            case PixelFormat.Format32bppPArgb:
            case PixelFormat.Format32bppArgb:
                return 8;
            // A two-entry palette with no flags counts as bilevel (1) only when its two entries
            // are a specific pair of color names, in either order. Any other two-entry palette
            // returns 8. A palette with flags or with a different entry count returns 1.
            case PixelFormat.Format1bppIndexed:
            case PixelFormat.Format16bppGrayScale:
                if (image.Palette.Entries.Length == 2 && image.Palette.Flags == 0) {
                    int index = 0;
                    if (image.Palette.Entries[index].Name == StringResolver.Decode(-75621842)) {
                        if (image.Palette.Entries[index + 1].Name == StringResolver.Decode(-75621831)) {
                            return 1;
                        }
                    }
                    if (image.Palette.Entries[index].Name == StringResolver.Decode(-75621831) && image.Palette.Entries[index + 1].Name == StringResolver.Decode(-75621842)) {
                        return 1;
                    }
                    return 8;
                }
                return 1;
            default:
                return 8;
        }
    }
    /// <summary>
    /// Linear search of the installed GDI+ encoders by MIME type. Returns null when none matches.
    /// </summary>
    private System.Drawing.Imaging.ImageCodecInfo GetEncoder(string mimeType) {
        System.Drawing.Imaging.ImageCodecInfo[] encoders = ImageCodecInfo.GetImageEncoders();
        for (int i = 0; i < encoders.Length; i++) {
            if (encoders[i].MimeType == mimeType) {
                return encoders[i];
            }
        }
        return null;
    }
    /// <summary>
    /// Produces JPEG bytes in the stream's buffer and always leaves bitsPerComponent at 8.
    /// </summary>
    private void EncodeJpeg() {
        System.Drawing.Imaging.ImageCodecInfo codec = GetEncoder(StringResolver.Decode(-75621432));
        System.Drawing.Imaging.EncoderParameters parameters = new System.Drawing.Imaging.EncoderParameters(1);
        parameters.Param[0] = new System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, quality);
        MemoryStream output = GetOrCreatePropertyBag().GetStream();
        // When the constructor captured the CMYK bytes, those bytes replace the stream's data
        // unchanged, and colorSpace keeps the CMYK value set earlier.
        if (cmykStream != null) {
            byte[] buffer = new byte[cmykStream.Length];
            cmykStream.Position = 0L;
            cmykStream.Read(buffer, 0, (int)cmykStream.Length);
            GetOrCreatePropertyBag().SetStream(new MemoryStream(buffer));
            cmykStream.Dispose();
        } else {
            // A JPEG source at full quality is saved with the default JPEG settings. Every other
            // case passes the explicit quality parameter.
            if (ImageFormat.Jpeg.Equals(image.RawFormat)) {
                if (quality < 100L) {
                    image.Save(output, codec, parameters);
                } else {
                    image.Save(output, ImageFormat.Jpeg);
                }
            } else {
                image.Save(output, codec, parameters);
            }
            // Reads the color space back from the JPEG just written. If no answer is found, the
            // current colorSpace is kept.
            colorSpace = DetectColorSpace(output);
        }
        bitsPerComponent = 8;
    }
    /// <summary>
    /// Copies pixels row by row into the stream, or re-encodes them as JPEG when quality is below
    /// 100. Full quality, 1 bpp bitmaps and JBIG2 compression always take the pixel-copy path.
    /// </summary>
    private void EncodeRaw() {
        System.Drawing.Bitmap bitmap = image as Bitmap;
        byte[] data;
        int width = image.Width;
        int height = image.Height;
        int originalBits = GetBitsPerComponent(image.PixelFormat);
        int bitsPerPixel = Image.GetPixelFormatSize(bitmap.PixelFormat);
        int bytesPerPixel = bitsPerPixel / 8;
        int rowLength = bytesPerPixel * width;
        if (quality == 100L || bitmap.PixelFormat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed || compression == CompressionKind.JBIG2) {
            // For sub-byte formats bytesPerPixel is 0, so the row length is rounded up to whole
            // bytes. For example, width 10 at 1 bpp gives 10*1/8 = 1, and the remainder 10*1%8 = 2
            // adds a byte, giving 2.
            System.Drawing.Imaging.BitmapData lockedData = bitmap.LockBits(new System.Drawing.Rectangle(0, 0, width, height), System.Drawing.Imaging.ImageLockMode.ReadWrite, image.PixelFormat);
            if (bytesPerPixel == 3) {
                rowLength = bytesPerPixel * width;
            } else if (bytesPerPixel == 0) {
                rowLength = width * bitsPerPixel / 8;
                if (width * bitsPerPixel % 8 != 0) {
                    rowLength++;
                }
                if (image.RawFormat.Equals(System.Drawing.Imaging.ImageFormat.Tiff) && bitsPerPixel == 4) {
                    bytesPerPixel = originalBits / 8;
                }
            } else if (bytesPerPixel == 1) {
                rowLength = bitmap.Width;
            }
            byte[] row = new byte[rowLength];
            data = null;
            MemoryStream raw = new MemoryStream();
            System.IntPtr scan = lockedData.Scan0;
            int stride = lockedData.Stride;
            // Only rowLength bytes are taken from each scan line, and the pointer then moves by
            // the full stride. This drops GDI+'s row padding so the output rows are tightly
            // packed.
            for (int y = 0; y < height; y++) {
                System.Runtime.InteropServices.Marshal.Copy(scan, row, 0, row.Length);
                scan = new System.IntPtr(stride + (long)scan);
                raw.Write(row, 0, row.Length);
            }
            bool runLengthEncoded = false;
            switch (bytesPerPixel) {
                // Sub-byte data is treated as grayscale and run-length encoded unless rawEncoding
                // is set. The runLengthEncoded flag keeps the TIFF flate step below from running
                // on it.
                case 0:
                    colorSpace = ColorSpace3.GrayScale;
                    data = raw.GetBuffer();
                    if (!rawEncoding) {
                        RunLengthEncoder encoder = new RunLengthEncoder();
                        data = encoder.Encode(data, width, height);
                        runLengthEncoded = true;
                    }
                    break;
                case 1:
                    colorSpace = ColorSpace3.Indexed;
                    data = raw.GetBuffer();
                    if (image.RawFormat.Equals(System.Drawing.Imaging.ImageFormat.Tiff) && bitsPerPixel == 4) {
                        bitsPerComponent = 4;
                    }
                    break;
                case 2:
                    colorSpace = ColorSpace3.RGB;
                    data = raw.GetBuffer();
                    break;
                // GDI+ stores 24 bpp pixels as blue, green, red. Swapping the first and third byte
                // of each triple gives red, green, blue order.
                case 3:
                    colorSpace = ColorSpace3.RGB;
                    data = raw.GetBuffer();
                    for (int i = (int)raw.Length, j = 0; j < i; j += 3) {
                        int k = j + 2;
                        byte swap = data[k];
                        data[k] = data[j];
                        data[j] = swap;
                    }
                    break;
                // 32 bpp pixels are cut to three bytes each. The fourth byte is dropped and the
                // first and third are swapped, so a 2x1 image of 8 source bytes becomes 6 output
                // bytes.
                case 4:
                    colorSpace = ColorSpace3.RGB;
                    data = new byte[width * height * 3];
                    int length = width * height * 4;
                    byte[] source = raw.GetBuffer();
                    for (int i = 0, j = 0; i < length; i += 4) {
                        data[j + 2] = source[i];
                        data[j + 1] = source[i + 1];
                        data[j] = source[i + 2];
                        j += 3;
                    }
                    break;
            }
            System.IO.MemoryStream output = GetOrCreatePropertyBag().GetStream();
            // For JBIG2 on TIFF, a RasterOps is created only when the image has a single frame.
            // The pixel data is replaced only if RasterOps returns encoded data, and its global
            // segments are then kept for WriteDecodeParams.
            if (image.RawFormat.Equals(System.Drawing.Imaging.ImageFormat.Tiff) && compression == CompressionKind.JBIG2) {
                if (processedFrames.Length == 1) {
                    if (ImageSource2.EncoderOptions == null) {
                        rasterOps = new RasterOps(ImageSource2.DefaultEncoderOptions);
                    } else {
                        rasterOps = new RasterOps(ImageSource2.EncoderOptions);
                    }
                }
                if (rasterOps != null && rasterOps.GetEncodedData() != null) {
                    data = rasterOps.GetEncodedData().ToArray();
                    globalSegments = rasterOps.GetGlobalSegments();
                    colorSpace = ColorSpace3.GrayScale;
                }
            } else if (image.RawFormat.Equals(System.Drawing.Imaging.ImageFormat.Tiff) && !runLengthEncoded && bitsPerComponent != 1) {
                flateApplied = true;
                FlateCodec codec = new FlateCodec(CompressionLevel);
                data = codec.Encode(data);
                GetOrCreatePropertyBag().SetFilterName(StringResolver.Decode(-75501101));
                GetOrCreatePropertyBag().SetNew(false);
            }
            output.Write(data, 0, data.Length);
            bitmap.UnlockBits(lockedData);
            raw.Close();
            return;
        }
        // Lossy path: the bitmap is saved once as a default JPEG, reloaded, and saved again with
        // the chosen quality. The result is always treated as RGB, with the JPEG filter name
        // written directly on the stream.
        System.IO.MemoryStream jpegOutput = GetOrCreatePropertyBag().GetStream();
        data = null;
        using (MemoryStream encodedStream = new MemoryStream()) {
            using (MemoryStream tempStream = new MemoryStream()) {
                Bitmap copy = new Bitmap(bitmap);
                System.Drawing.Imaging.ImageCodecInfo codec = GetEncoder(StringResolver.Decode(-75621432));
                System.Drawing.Imaging.EncoderParameters parameters = new System.Drawing.Imaging.EncoderParameters(1);
                parameters.Param[0] = new System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, quality);
                copy.Save(tempStream, ImageFormat.Jpeg);
                copy.Dispose();
                Bitmap reloaded = new Bitmap(tempStream);
                reloaded.Save(encodedStream, codec, parameters);
                data = encodedStream.ToArray();
                reloaded.Dispose();
            }
        }
        colorSpace = ColorSpace3.RGB;
        ObjectArray2 filters = new ObjectArray2();
        filters.Add(new PdfName(StringResolver.Decode(-75601014)));
        GetOrCreatePropertyBag()[StringResolver.Decode(-75501114)] = filters;
        jpegOutput.Write(data, 0, data.Length);
        data = null;
        // For TIFF, the bit depth read from the original pixel format is restored if encoding
        // changed it.
        if (image.RawFormat.Equals(System.Drawing.Imaging.ImageFormat.Tiff) && originalBits != bitsPerComponent) {
            bitsPerComponent = originalBits;
        }
    }
    /// <summary>
    /// Walks the segment headers of the encoded bytes to find the color space. It checks a fixed
    /// two-byte value at the start, then a masked value in the next two bytes. It then skips each
    /// segment by its length.
    /// </summary>
    private ColorSpace3 DetectColorSpace(MemoryStream stream) {
        int offset = 0;
        int step = 2;
        byte[] buffer = stream.GetBuffer();
        if (System.BitConverter.ToUInt16(buffer, offset) == 55551) {
            offset += step;
            if ((ushort)(System.BitConverter.ToUInt16(buffer, offset) & 61695) == 57599) {
                while (true) {
                    offset += step;
                    int segmentLength = System.BitConverter.ToUInt16(buffer, offset);
                    // Segment lengths are stored big-endian, but BitConverter reads little-endian
                    // on this platform, so the two bytes are swapped. For example, the bytes 0x00
                    // 0x11 read as 0x1100 and swap to 17.
                    segmentLength = segmentLength >> 8 | segmentLength << 8 & 65535;
                    offset += segmentLength;
                    ushort marker = System.BitConverter.ToUInt16(buffer, offset);
                    // At the chosen marker, the byte four bytes past the marker decides the
                    // result. 1 gives RGB when bitsPerComponent is 8 and grayscale otherwise. 3
                    // gives RGB, 4 gives CMYK, and any other value continues the walk. Reaching
                    // the other marker ends the walk.
                    if (marker == 56063) {
                        offset += step + 2;
                        switch (buffer[offset]) {
                            case 1:
                                if (bitsPerComponent == 8) {
                                    return ColorSpace3.RGB;
                                }
                                return ColorSpace3.GrayScale;
                            case 3:
                                return ColorSpace3.RGB;
                            case 4:
                                return ColorSpace3.CMYK;
                            default:
                                continue;
                        }
                    }
                    if (marker == 55807) {
                        break;
                    }
                }
            }
        }
        return colorSpace;
    }
    /// <summary>
    /// Does nothing without a provider. A ColorGradient becomes an inline six-number range: start
    /// red, green and blue, then end red, green and blue. Any other provider is used as an
    /// IndexedImageReader whose image is prepared as a separate mask object.
    /// </summary>
    private void ApplyMask() {
        if (frameProvider != null) {
            if (frameProvider is ColorGradient) {
                ObjectArray2 mask = new ObjectArray2();
                ColorGradient gradient = frameProvider as ColorGradient;
                DeviceColor start = gradient.Start();
                DeviceColor end = gradient.End();
                mask.Add(new NumericValue((int)start.GetRedByte()));
                mask.Add(new NumericValue((int)start.GetGreenByte()));
                mask.Add(new NumericValue((int)start.GetBlueByte()));
                mask.Add(new NumericValue((int)end.GetRedByte()));
                mask.Add(new NumericValue((int)end.GetGreenByte()));
                mask.Add(new NumericValue((int)end.GetBlueByte()));
                GetOrCreatePropertyBag()[StringResolver.Decode(-75621415)] = mask;
                return;
            }
            IndexedImageReader reader = frameProvider as IndexedImageReader;
            FrameImage maskImage = reader.Image();
            // The mask image shares this image's indices and is forced to raw encoding, so
            // EncodeWithFilter never JPEG-encodes it.
            if (GetIndices() != null) {
                maskImage.SetIndices(GetIndices());
            }
            maskImage.rawEncoding = true;
            // An eight-bit mask is referenced under its own key and sets HasSoftMask. Any other
            // mask gets a boolean flag and is referenced under the same key as the gradient range.
            if (reader.IsEightBit()) {
                maskImage.Prepare();
                maskImage.GetOrCreatePropertyBag()[StringResolver.Decode(-75522340)] = new PdfName(StringResolver.Decode(-75501138));
                GetOrCreatePropertyBag()[StringResolver.Decode(-75601721)] = new ValueReference(maskImage);
                HasSoftMask = true;
                return;
            }
            maskImage.Prepare();
            maskImage.GetOrCreatePropertyBag()[StringResolver.Decode(-75621420)] = new AnnotationItem(true);
            GetOrCreatePropertyBag()[StringResolver.Decode(-75621415)] = new ValueReference(maskImage);
        }
    }
    /// <summary>
    /// Reads the filter entry first to set outputState. Any filter except one written by the flate
    /// step gives 1. A first filter name equal to the one EncodeWithFilter adds for bilevel data
    /// gives 2.
    /// </summary>
    private void WriteImageDictionary() {
        PdfStream2 stream = GetOrCreatePropertyBag();
        PdfName typeName = stream.ToKey(StringResolver.Decode(-75517593));
        PropertyBag3 bag = stream;
        if (bag.ContainsKey2(StringResolver.Decode(-75501114))) {
            if (!flateApplied) {
                SetOutputState(1);
                if (bag.GetValue(StringResolver.Decode(-75501114)) is ObjectArray2 && ((bag.GetValue(StringResolver.Decode(-75501114)) as ObjectArray2)[0] as PdfName).GetName() == StringResolver.Decode(-75621404)) {
                    SetOutputState(2);
                }
            }
        }
        stream[StringResolver.Decode(-75527449)] = typeName;
        PdfName subtypeName = stream.ToKey(StringResolver.Decode(-75517583));
        stream[StringResolver.Decode(-75527467)] = subtypeName;
        // Width, height and bitsPerComponent are written after encoding, because EncodeJpeg and
        // EncodeRaw can change bitsPerComponent.
        stream[StringResolver.Decode(-75600934)] = new NumericValue(image.Width);
        stream[StringResolver.Decode(-75600938)] = new NumericValue(image.Height);
        stream[StringResolver.Decode(-75600925)] = new NumericValue(bitsPerComponent);
        if (GetIndices() != null) {
            stream[StringResolver.Decode(-75621495)] = new ObjectArray2(GetIndices());
        }
    }
    /// <summary>
    /// Builds an 8 bpp bitmap of the same size holding each source pixel's fourth byte. The source
    /// must be a Bitmap with four bytes per pixel. Pixels where that byte is 0 are left at the new
    /// bitmap's initial value.
    /// </summary>
    internal static Bitmap ConvertToIndexed8(Image source) {
        Bitmap sourceBitmap = source as Bitmap;
        int width = source.Width;
        int height = source.Height;
        Bitmap result = new Bitmap(width, height, System.Drawing.Imaging.PixelFormat.Format8bppIndexed);
        System.Drawing.Imaging.BitmapData sourceData = sourceBitmap.LockBits(new System.Drawing.Rectangle(0, 0, width, height), System.Drawing.Imaging.ImageLockMode.ReadWrite, source.PixelFormat);
        System.Drawing.Imaging.BitmapData resultData = result.LockBits(new System.Drawing.Rectangle(0, 0, width, height), System.Drawing.Imaging.ImageLockMode.ReadWrite, result.PixelFormat);
        System.IntPtr resultScan = resultData.Scan0;
        System.IntPtr sourceScan = sourceData.Scan0;
        int index = 0;
        int resultStride = resultData.Stride;
        int sourceStride = sourceData.Stride;
        // The destination index moves one byte per pixel and then skips the stride padding at the
        // end of each row. For example, width 5 has a stride of 8 (rows are padded to 4 bytes), so
        // 3 bytes are skipped per row.
        int padding = resultStride - result.Width;
        int rowOffset = 0;
        for (int y = 0; y < height; y++) {
            int rowBytes = width * 4;
            for (int x = 0; x < rowBytes; x += 4) {
                byte alpha = System.Runtime.InteropServices.Marshal.ReadByte(sourceScan, rowOffset + x + 3);
                if (alpha != 0) {
                    System.Runtime.InteropServices.Marshal.WriteByte(resultScan, index, alpha);
                }
                index++;
            }
            if (resultStride != width) {
                index += padding;
            }
            rowOffset += sourceStride;
        }
        result.UnlockBits(resultData);
        sourceBitmap.UnlockBits(sourceData);
        return result;
    }
    /// <summary>
    /// Same result as ConvertToIndexed8, but it reads alpha through GetPixel, so it works for any
    /// Bitmap format. Before returning, it also saves the mask to the path given by the resolved
    /// string.
    /// </summary>
    internal static Image ExtractAlpha(Image source) {
        Bitmap sourceBitmap = source as Bitmap;
        int width = source.Width;
        int height = source.Height;
        Bitmap result = new Bitmap(width, height, System.Drawing.Imaging.PixelFormat.Format8bppIndexed);
        System.Drawing.Imaging.BitmapData resultData = result.LockBits(new System.Drawing.Rectangle(0, 0, width, height), System.Drawing.Imaging.ImageLockMode.ReadWrite, result.PixelFormat);
        System.IntPtr resultScan = resultData.Scan0;
        int index = 0;
        int stride = resultData.Stride;
        int padding = stride - result.Width;
        for (int y = 0; y < height; y++) {
            for (int x = 0; x < width; x++) {
                byte alpha = sourceBitmap.GetPixel(x, y).A;
                if (alpha != 0) {
                    System.Runtime.InteropServices.Marshal.WriteByte(resultScan, index, alpha);
                }
                index++;
            }
            if (stride != width) {
                index += padding;
            }
        }
        result.UnlockBits(resultData);
        result.Save(StringResolver.Decode(-75621499));
        return result;
    }
    /// <summary>
    /// Dispatches on the image's raw format. The filter array collected along the way is written
    /// only if an encoder added a name to it.
    /// </summary>
    private void EncodeImage() {
        ObjectArray2 filters = new ObjectArray2();
        ImageFormat format = image.RawFormat;
        if (format.Equals(System.Drawing.Imaging.ImageFormat.Jpeg)) {
            EncodeWithFilter(filters);
        } else if (format.Equals(System.Drawing.Imaging.ImageFormat.Png)) {
            // A PNG with alpha gets its alpha plane as a mask image, and the main image switches
            // to raw encoding.
            if (Image.IsAlphaPixelFormat(image.PixelFormat)) {
                SetFrameProvider(new IndexedImageReader(new FrameImage(ConvertToIndexed8(image))));
                rawEncoding = true;
            }
            EncodeWithFilter(filters);
        } else if (format.Equals(System.Drawing.Imaging.ImageFormat.Tiff)) {
            // For a TIFF matching CmykPixelFormat, any failure of the filtered encode swaps in a
            // fresh empty stream and falls back to EncodeRaw.
            if (image.PixelFormat == CmykPixelFormat) {
                try {
                    EncodeWithFilter(filters);
                } catch {
                    GetOrCreatePropertyBag().SetStream(new PdfStream2().GetStream());
                    EncodeRaw();
                }
            } else {
                EncodeRaw();
            }
        } else if (format.Equals(System.Drawing.Imaging.ImageFormat.Bmp)) {
            EncodeWithFilter(filters);
        } else if (format.Equals(System.Drawing.Imaging.ImageFormat.Gif)) {
            // The GIF frame is reselected before reading, so both the alpha check and the encoding
            // see the active frame.
            image.SelectActiveFrame(frameDimension, activeFrame);
            if (Image.IsAlphaPixelFormat(image.PixelFormat)) {
                SetFrameProvider(new IndexedImageReader(new FrameImage(ConvertToIndexed8(image))));
            }
            EncodeWithFilter(filters);
        } else if (format.Equals(System.Drawing.Imaging.ImageFormat.MemoryBmp)) {
            if (GetFrameProvider() != null) {
                rawEncoding = true;
            }
            EncodeWithFilter(filters);
        } else {
            EncodeWithFilter(filters);
        }
        if (filters.GetCount() > 0) {
            GetOrCreatePropertyBag()[StringResolver.Decode(-75501114)] = filters;
        }
        if (QualityChanged && GetOrCreatePropertyBag() != null) {
            GetOrCreatePropertyBag().isReadOnly = QualityChanged;
        }
    }
    /// <summary>
    /// Three routes. Raw encoding adds no filter name. Bilevel data is copied raw and tagged with
    /// the bilevel filter name. Everything else is JPEG-encoded and tagged with the same filter
    /// name that EncodeRaw's lossy branch uses.
    /// </summary>
    private void EncodeWithFilter(ObjectArray2 filters) {
        if (rawEncoding) {
            EncodeRaw();
            return;
        }
        if (bitsPerComponent == 1) {
            EncodeRaw();
            filters.Add(new PdfName(StringResolver.Decode(-75621404)));
            return;
        }
        EncodeJpeg();
        filters.Add(new PdfName(StringResolver.Decode(-75601014)));
    }
    /// <summary>
    /// Bilevel TIFF data, or output state 2, gets the bilevel filter with its parameters. The first
    /// block sets the state to 2, so the state-1 block below never also runs in the same call.
    /// </summary>
    private void WriteDecodeParams() {
        if (bitsPerComponent == 1 && image.RawFormat.Equals(System.Drawing.Imaging.ImageFormat.Tiff) || GetOutputState() == 2) {
            PropertyBag3 parameters;
            PdfStream2 stream = GetOrCreatePropertyBag();
            SetOutputState(2);
            stream[StringResolver.Decode(-75501114)] = new PdfName(StringResolver.Decode(-75621404));
            parameters = new PropertyBag3();
            // Without JBIG2 global segments or with the default compression, the parameters are
            // -1, the pixel width and height, and a flag. The flag is cleared only when the two
            // palette names appear in the reverse order.
            if (globalSegments == null || compression == default(CompressionKind)) {
                parameters[StringResolver.Decode(-75685090)] = new NumericValue(-1);
                parameters[StringResolver.Decode(-75601060)] = new NumericValue(GetPixelWidth());
                parameters[StringResolver.Decode(-75621447)] = new NumericValue(GetPixelHeight());
                parameters[StringResolver.Decode(-75601042)] = new AnnotationItem(true);
                if (image.Palette.Entries.Length == 2) {
                    int index = 0;
                    if (image.Palette.Entries[index].Name == StringResolver.Decode(-75621842) && image.Palette.Entries[index + 1].Name == StringResolver.Decode(-75621831)) {
                        parameters[StringResolver.Decode(-75601042)] = new AnnotationItem(true);
                    } else if (image.Palette.Entries[index].Name == StringResolver.Decode(-75621831) && image.Palette.Entries[index + 1].Name == StringResolver.Decode(-75621842)) {
                        parameters[StringResolver.Decode(-75601042)] = new AnnotationItem(false);
                    }
                }
            } else {
                // Otherwise the filter changes to another name, and the global segments collected
                // by EncodeRaw go into a separate stream that is referenced from the parameters.
                stream[StringResolver.Decode(-75501114)] = new PdfName(StringResolver.Decode(-75621452));
                PdfStream2 globals = new PdfStream2();
                globals.SetBytes(globalSegments.ToArray());
                parameters[StringResolver.Decode(-75621542)] = new ValueReference(globals);
            }
            stream[StringResolver.Decode(-75600998)] = parameters;
            stream.SetNew(false);
        }
        // Output state 1 replaces the filter with the JPEG filter name and writes the same four
        // parameters as the bilevel default.
        if (GetOutputState() == 1) {
            PdfStream2 stream = GetOrCreatePropertyBag();
            stream[StringResolver.Decode(-75501114)] = new PdfName(StringResolver.Decode(-75601014));
            PropertyBag3 parameters = new PropertyBag3();
            parameters[StringResolver.Decode(-75685090)] = new NumericValue(-1);
            parameters[StringResolver.Decode(-75601060)] = new NumericValue(GetPixelWidth());
            parameters[StringResolver.Decode(-75621447)] = new NumericValue(GetPixelHeight());
            parameters[StringResolver.Decode(-75601042)] = new AnnotationItem(true);
            stream[StringResolver.Decode(-75600998)] = parameters;
            stream.SetNew(false);
        }
    }
    /// <summary>
    /// Returns true only for a frame already recorded. A new frame is stored in the first -1 slot
    /// and reported false. With 3 frames: 2 fills slot 0 and returns false, 2 again returns true,
    /// and 0 fills slot 1 and returns false.
    /// </summary>
    private bool IsFrameProcessed(int frame) {
        for (int count = GetFrameCount(), i = 0; i < count; i++) {
            if (processedFrames[i] == -1) {
                processedFrames[i] = frame;
                return false;
            }
            if (processedFrames[i] == frame) {
                return true;
            }
        }
        return false;
    }
}
