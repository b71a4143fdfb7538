/*
 * Turns a System.Drawing image, or data that is already encoded in a memory stream, into an image
 * object. Its named entries record width, height, bit depth, color space and filter, and its body
 * holds the pixel data. The image constructor captures size, frame count, pixel format and
 * resolution up front, so the getters still answer after the source image has been released. Write
 * encodes once and caches a content hash, which IsEquivalentTo compares to find identical images.
 * WriteTo later emits the entries and the bytes: it encodes again from the image while the image
 * is still held, and otherwise copies the stored stream. The extractors lock the bitmap, walk each
 * row by its stride and write every pixel in the current color mode; 1-bit images are packed
 * separately, and other data may be Flate-compressed.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;

internal sealed partial class FrameImageEncoder : BufferedPayload, ImageSource
{
    /// <summary>
    /// Content hash, computed lazily by GetCachedBytes. IsEquivalentTo compares these arrays byte
    /// by byte, so replacing the array through SetCachedBytes changes which images this one
    /// matches.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public byte[] CachedBytes;

    /// <summary>
    /// Source image. Write disposes and clears it for single-frame images; after that, WriteTo
    /// falls back to imageStream and GetWidth/GetHeight fall back to the stored sizes.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public System.Drawing.Image SourceImage;

    /// <summary>
    /// Encoded data, either handed to the stream constructor or produced by Write through
    /// EncodeImage. Dispose disposes it, and Clone passes this same instance to the copy.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private MemoryStream imageStream;

    /// <summary>
    /// Color space name; AddImageEntries fills it with a unique id from the document while it is
    /// still null.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ObjectUri colorSpaceName;

    /// <summary>
    /// Bits per component written into the image entries; InitializeImage sets 8 and SetBitDepth
    /// may change it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public int BitDepth;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public bool HasFrameDimension;

    /// <summary>
    /// Chooses how each pixel is written: three RGB components, four CMYK components or one gray
    /// component.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public ColorMode2 Mode;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public bool IsCompressed;

    /// <summary>
    /// SwapChannels and InvertPalette are read together only by ApplyMonochromePalette, where both
    /// must be true to reverse the decode range.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public bool SwapChannels;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public bool InvertPalette;

    /// <summary>
    /// Frame index selected before writing; SetCurrentFrame accepts values from -1 up to
    /// FrameCount.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public int CurrentFrame;

    /// <summary>
    /// Set by the indexed extractors to the first fully transparent palette color they meet;
    /// palette indexes out of range are then drawn in its foreground color.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public ColorPair ColorTable;

    /// <summary>
    /// First frame dimension of the source image, set by InitializeImage and used by WriteTo to
    /// select the active frame.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public FrameDimension Dimension;

    /// <summary>
    /// While this is set, WriteTo writes neither entries nor data.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public DrawingElement ColorProfile;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public Document2 Metadata;

    /// <summary>
    /// ImageWidth and ImageHeight are copies taken at construction, served once SourceImage is
    /// gone.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public int ImageWidth;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public int ImageHeight;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public int FrameCount;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public string TypeName;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public bool IsMetafile;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public System.Drawing.Imaging.PixelFormat PixelFormat;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public Metafile MetafileImage;

    /// <summary>
    /// Set at the end of Write, so a second Write returns at once.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public bool WriteComplete;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public float HorizontalResolution;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public float VerticalResolution;

    public FrameImageEncoder(System.Drawing.Image img)
        : this()
    {
        if (img == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        SourceImage = img;
        // InitializeImage must run before GetFrameCount below, because it sets the Dimension along
        // which that call counts frames.
        InitializeImage(img);

        // These values are copied now so they stay available after Write disposes a single-frame
        // source.
        ImageWidth = img.Width;
        ImageHeight = img.Height;
        FrameCount = img.GetFrameCount(Dimension);
        TypeName = img.GetType().Name;
        IsMetafile = img is Metafile;
        MetafileImage = img as Metafile;
        PixelFormat = img.PixelFormat;
        HorizontalResolution = img.HorizontalResolution;
        VerticalResolution = img.VerticalResolution;
    }

    /// <summary>
    /// Wraps already encoded data; size, frame count and format are not set here, which is why
    /// Clone assigns them afterwards.
    /// </summary>
    public FrameImageEncoder(System.IO.MemoryStream st)
        : this()
    {
        if (st == null)
        {
            throw new System.Exception(StringResolver.Decode(-75895925));
        }

        imageStream = st;
    }

    public System.Drawing.Image GetImage()
    {
        return SourceImage;
    }

    public int GetWidth()
    {
        // Reads the live image while it exists and the captured width once it has been disposed.
        if (SourceImage != null)
        {
            return SourceImage.Width;
        }

        return ImageWidth;
    }

    public int GetHeight()
    {
        if (SourceImage != null)
        {
            return SourceImage.Height;
        }

        return ImageHeight;
    }

    public string GetTypeName()
    {
        return TypeName;
    }

    public bool GetIsMetafile()
    {
        return IsMetafile;
    }

    public Metafile GetMetafile()
    {
        return MetafileImage;
    }

    public System.Drawing.Imaging.PixelFormat GetPixelFormat()
    {
        return PixelFormat;
    }

    public MemoryStream GetEncodedStream()
    {
        return imageStream;
    }

    public bool IsWriteComplete()
    {
        return WriteComplete;
    }

    public float GetHorizontalResolution()
    {
        return HorizontalResolution;
    }

    public float GetVerticalResolution()
    {
        return VerticalResolution;
    }

    public int GetCurrentFrame()
    {
        return CurrentFrame;
    }

    public void SetCurrentFrame(int a)
    {
        // Setting the index it already holds skips the range check. A new index must lie between
        // -1 and FrameCount inclusive, so with 3 frames the values -1 through 3 pass and 4 throws.
        if (CurrentFrame != a)
        {
            if (a < -1 || a > GetFrameCount())
            {
                throw new System.Exception(StringResolver.Decode(-75895914));
            }

            CurrentFrame = a;
        }
    }

    public int GetFrameCount()
    {
        return FrameCount;
    }

    protected internal byte[] GetCachedBytes()
    {
        // Computes the hash through ContentHasher on first use and reuses it afterwards; Write
        // calls this before encoding, and IsEquivalentTo relies on it.
        if (CachedBytes == null)
        {
            CachedBytes = ContentHasher.ComputeHash2(this);
        }

        return CachedBytes;
    }

    protected internal void SetCachedBytes(byte[] imgData)
    {
        // Replaces the stored hash without recomputing it, so IsEquivalentTo compares against
        // whatever array is supplied here.
        if (CachedBytes != imgData)
        {
            CachedBytes = imgData;
        }
    }

    protected internal ObjectUri GetColorSpaceName()
    {
        return colorSpaceName;
    }

    protected internal string GetColorSpaceText()
    {
        // Gives the name as a path string, or null while no name has been assigned.
        if (colorSpaceName != (ObjectUri)null)
        {
            return colorSpaceName.GetPath();
        }

        return null;
    }

    protected internal void SetColorSpaceName(string filterName)
    {
        // A new name object is created only when none exists or the text differs, so passing the
        // same text again keeps the existing object.
        if (colorSpaceName == (ObjectUri)null || colorSpaceName.GetPath() != filterName)
        {
            colorSpaceName = new ObjectUri(filterName);
        }
    }

    protected internal bool GetHasFrameDimension()
    {
        return HasFrameDimension;
    }

    protected internal void SetHasFrameDimension(bool mod)
    {
        if (HasFrameDimension != mod)
        {
            HasFrameDimension = mod;
        }
    }

    protected internal ColorMode2 GetColorMode()
    {
        return Mode;
    }

    protected internal void SetColorMode(ColorMode2 cs)
    {
        if (Mode != cs)
        {
            Mode = cs;
        }
    }

    protected internal bool GetIsCompressed()
    {
        return IsCompressed;
    }

    protected internal void SetIsCompressed(bool compressed)
    {
        if (IsCompressed != compressed)
        {
            IsCompressed = compressed;
        }
    }

    protected internal bool GetSwapChannels()
    {
        return SwapChannels;
    }

    protected internal void SetSwapChannels(bool swap)
    {
        if (SwapChannels != swap)
        {
            SwapChannels = swap;
        }
    }

    protected internal bool GetInvertPalette()
    {
        return InvertPalette;
    }

    protected internal void SetInvertPalette(bool invert)
    {
        if (InvertPalette != invert)
        {
            InvertPalette = invert;
        }
    }

    protected internal DrawingElement GetColorProfile()
    {
        return ColorProfile;
    }

    protected internal bool HasColorProfile()
    {
        // A stored profile makes WriteTo skip writing altogether.
        return ColorProfile != null;
    }

    public void Write(Document2 page)
    {
        // Encoding happens once per object; later calls return without touching the document.
        if (WriteComplete)
        {
            return;
        }

        if (SourceImage == null)
        {
            throw new System.Exception(StringResolver.Decode(-75895991));
        }

        Metadata = page;
        // The hash is computed before EncodeImage runs and before a single-frame source is
        // disposed, while SourceImage is still available.
        GetCachedBytes();
        EncodeImage(SourceImage, page);

        // Only single-frame sources are released; multi-frame sources are kept so later WriteTo
        // calls can select other frames.
        if (FrameCount == 1)
        {
            SourceImage.Dispose();
            SourceImage = null;
        }

        WriteComplete = true;
    }

    /// <summary>
    /// Maps a pixel format to bits per component. Format1bppIndexed and Format16bppGrayScale give
    /// 1, the 48-bit and 64-bit formats give 16, and every other format, such as Format24bppRgb,
    /// keeps the default of 8.
    /// </summary>
    public void SetBitDepth(System.Drawing.Imaging.PixelFormat format)
    {
        int depth = 8;

        switch (format)
        {
        case System.Drawing.Imaging.PixelFormat.Format1bppIndexed:
        case System.Drawing.Imaging.PixelFormat.Format16bppGrayScale:
            depth = 1;
            break;
        case System.Drawing.Imaging.PixelFormat.Format48bppRgb:
        case System.Drawing.Imaging.PixelFormat.Format64bppPArgb:
        case System.Drawing.Imaging.PixelFormat.Format64bppArgb:
            depth = 16;
            break;
        }

        BitDepth = depth;
    }

    public void SetBitDepth(int depth)
    {
        BitDepth = depth;
    }

    public override void WriteTo(CompressingWriter en)
    {
        if (en == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901133));
        }

        // When a color profile is set, nothing is written. Otherwise the active frame is selected
        // first, because the data below is taken from whichever frame is active.
        if (!HasColorProfile())
        {
            if (SourceImage != null)
            {
                SourceImage.SelectActiveFrame(Dimension, GetCurrentFrame());
            }

            // The entries are added before the data; each one is added only when its key is
            // absent, so values already present are kept.
            AddImageEntries(en.GetCurrentSink());

            // A live image is encoded again from scratch. Once Write has released a single-frame
            // image, the bytes encoded at that time are copied instead.
            if (SourceImage != null)
            {
                WriteImageData(buffer, en.GetCurrentSink());
            }
            else if (imageStream != null)
            {
                WriteStreamData(buffer, en.GetCurrentSink());
            }

            base.WriteTo(en);
        }
    }

    internal override bool HasTransforms()
    {
        return false;
    }

    internal override void SetTransformed(bool flag)
    {
        base.SetTransformed(flag);
    }

    public override void Dispose()
    {
        // The image, the stream and the cached state are released only when WillBeDisposed returns
        // false.
        bool disposing = WillBeDisposed();

        if (!disposing)
        {
            if (SourceImage != null)
            {
                SourceImage.Dispose();
                SourceImage = null;
            }

            if (imageStream != null)
            {
                imageStream.Dispose();
                imageStream = null;
            }

            CachedBytes = null;
            ColorProfile = null;
            Dimension = null;
            ColorTable = null;
        }
    }

    public override object Clone()
    {
        // With a live image, the copy is built through the image constructor. It holds the same
        // Image object and carries only what that constructor derives, not the frame, mode or
        // flags set on this encoder.
        if (SourceImage != null)
        {
            return new FrameImageEncoder(SourceImage);
        }

        // Returns null when neither an image nor a stream is held, for example after Dispose.
        if (imageStream == null)
        {
            return null;
        }

        // The copy shares this stream and this hash array by reference, so disposing either
        // encoder disposes the stream of both.
        FrameImageEncoder clone = new FrameImageEncoder(imageStream);
        clone.CachedBytes = CachedBytes;
        clone.BitDepth = BitDepth;
        clone.HasFrameDimension = HasFrameDimension;
        clone.Mode = Mode;
        clone.IsCompressed = IsCompressed;
        clone.SwapChannels = SwapChannels;
        clone.InvertPalette = InvertPalette;
        clone.CurrentFrame = CurrentFrame;
        clone.ColorTable = ColorTable;
        clone.Dimension = Dimension;
        clone.ColorProfile = ColorProfile;
        clone.Metadata = Metadata;
        clone.ImageWidth = ImageWidth;
        clone.ImageHeight = ImageHeight;
        clone.FrameCount = FrameCount;
        clone.TypeName = TypeName;
        clone.IsMetafile = IsMetafile;
        clone.PixelFormat = PixelFormat;
        clone.MetafileImage = MetafileImage;
        clone.WriteComplete = WriteComplete;
        clone.HorizontalResolution = HorizontalResolution;
        clone.VerticalResolution = VerticalResolution;
        return clone;
    }

    /// <summary>
    /// Adds entries for the data length, width, height, bit depth and color space, and a filter
    /// entry when compressing. Each is added only if its key is missing.
    /// </summary>
    private void AddImageEntries(Document2 page)
    {
        if (!ContainsName(StringResolver.Decode(-75624396)))
        {
            AddNamedItem(StringResolver.Decode(-75624396), new FixedValue((long)(int)GetLength()));
        }

        if (!ContainsName(StringResolver.Decode(-75600934)))
        {
            AddNamedItem(StringResolver.Decode(-75600934), new FixedValue((long)GetWidth()));
        }

        if (!ContainsName(StringResolver.Decode(-75600938)))
        {
            AddNamedItem(StringResolver.Decode(-75600938), new FixedValue((long)GetHeight()));
        }

        if (!ContainsName(StringResolver.Decode(-75600925)))
        {
            AddNamedItem(StringResolver.Decode(-75600925), new FixedValue((long)BitDepth));
        }

        if (!ContainsName(StringResolver.Decode(-75528125)))
        {
            // A missing color space name is replaced by a fresh unique id from the document; that
            // id is then stored and reused on later calls.
            if (GetColorSpaceName() == (ObjectUri)null)
            {
                SetColorSpaceName(page.GenerateUniqueId());
            }

            AddNamedItem(StringResolver.Decode(-75528125), GetColorSpaceName());
        }

        // The DCTDecode filter name is recorded only when the document's compression level is
        // non-zero; at level 0 no filter entry is written.
        if (!ContainsName(StringResolver.Decode(-75501114)))
        {
            ObjectUri f = new ObjectUri(FilterName.DCTDecode.ToString());

            if (page.GetCompressionLevel() != 0)
            {
                AddNamedItem(StringResolver.Decode(-75501114), f);
            }
        }
    }

    /// <summary>
    /// Resets the bit depth to 8, adds two fixed name entries when they are absent, and takes the
    /// first frame dimension of the image. FrameDimensionsList must have at least one entry, or
    /// guids[0] throws.
    /// </summary>
    private void InitializeImage(System.Drawing.Image img)
    {
        BitDepth = 8;

        if (!ContainsName(StringResolver.Decode(-75527449)))
        {
            AddNamedItem(StringResolver.Decode(-75527449), new ObjectUri(StringResolver.Decode(-75517593)));
        }

        if (!ContainsName(StringResolver.Decode(-75527467)))
        {
            AddNamedItem(StringResolver.Decode(-75527467), new ObjectUri(StringResolver.Decode(-75517583)));
        }

        Guid[] guids = img.FrameDimensionsList;
        Dimension = new FrameDimension(guids[0]);
        HasFrameDimension = true;
    }

    /// <summary>
    /// Returns the first installed encoder whose MIME type matches exactly, or null when none
    /// matches or the lookup throws.
    /// </summary>
    private ImageCodecInfo GetCodecInfo(string mimeType)
    {
        try
        {
            ImageCodecInfo[] encoders = ImageCodecInfo.GetImageEncoders();

            for (int i = 0; i < encoders.Length; i++)
            {
                if (encoders[i].MimeType == mimeType)
                {
                    return encoders[i];
                }
            }
        }
        catch
        {
        }

        return null;
    }

    /// <summary>
    /// Copies the entire stored stream into st; it throws when either st or the stored stream is
    /// missing.
    /// </summary>
    private void WriteStreamData(System.IO.Stream st, Document2 page)
    {
        if (st == null)
        {
            throw new System.Exception(StringResolver.Decode(-75896033));
        }

        if (imageStream == null)
        {
            throw new System.Exception(StringResolver.Decode(-75896010));
        }

        imageStream.Position = 0;
        imageStream.WriteTo(st);
    }

    /// <summary>
    /// Stores the result of CreateImageStream as the encoded stream; WriteTo copies it later once
    /// the source is gone.
    /// </summary>
    private void EncodeImage(System.Drawing.Image img, Document2 page)
    {
        imageStream = CreateImageStream(img, page, true);
    }

    /// <summary>
    /// Encodes the live image again into a temporary stream, copies that stream into st and closes
    /// it.
    /// </summary>
    private void WriteImageData(System.IO.Stream st, Document2 page)
    {
        if (SourceImage == null)
        {
            throw new System.Exception(StringResolver.Decode(-75896600));
        }

        MemoryStream ms = CreateImageStream(SourceImage, page, false);
        ms.WriteTo(st);
        ms.Close();
    }

    /// <summary>
    /// Marks the image as gray and builds a decode range from the brightness of palette entries 0
    /// and 1. The bitmap therefore needs at least two palette entries.
    /// </summary>
    private void ApplyMonochromePalette(System.Drawing.Bitmap bmp, bool flag)
    {
        System.Drawing.Color c0 = bmp.Palette.Entries[0];
        System.Drawing.Color c1 = bmp.Palette.Entries[1];

        ColorValue col0 = new ColorValue(c0);
        float value0 = col0.GetBrightness();
        ColorValue col1 = new ColorValue(c1);
        float value1 = col1.GetBrightness();

        SetNamed(StringResolver.Decode(-75522340), new ObjectUri(ColorSpaceKind.DeviceGray.ToString()));
        SetNamed(StringResolver.Decode(-75501114), new ObjectUri(StringResolver.Decode(-75621404)));

        float[] rangeA = new float[] { value0, value1 };

        // The range is reversed only when SwapChannels and InvertPalette are both true; either
        // flag alone leaves entry 0 first.
        if (GetSwapChannels())
        {
            if (GetInvertPalette())
            {
                rangeA = new float[] { value1, value0 };
            }
        }

        SetNamed(StringResolver.Decode(-75621460), new PdfArray(rangeA));

        // A nested table holding -1, the image width, the image height and a true flag is stored
        // under its own key alongside the other entries.
        NamedObjectTable streamDict = new NamedObjectTable();
        streamDict.AddNamedItem(StringResolver.Decode(-75685090), new FixedValue(-1L));
        streamDict.AddNamedItem(StringResolver.Decode(-75601060), new FixedValue((long)GetWidth()));
        streamDict.AddNamedItem(StringResolver.Decode(-75621447), new FixedValue((long)GetHeight()));
        streamDict.AddNamedItem(StringResolver.Decode(-75601042), new ConfigEntry(true));

        AddNamedItem(StringResolver.Decode(-75600998), streamDict);
    }

    /// <summary>
    /// Leaves frame 0 untouched. For any other frame it tries each frame dimension in turn and
    /// selects the frame in the first dimension that has enough frames. With CurrentFrame 2, a
    /// dimension with 2 frames is skipped and one with 5 is used; if none qualifies, frame 0 of the
    /// first dimension is selected.
    /// </summary>
    private void SelectFrame(System.Drawing.Image img)
    {
        if (img == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        Guid[] guids = img.FrameDimensionsList;

        if (guids != null && GetCurrentFrame() != 0)
        {
            FrameDimension dimension = null;
            bool selected = false;

            for (int i = 0; i < guids.Length; i++)
            {
                dimension = new FrameDimension(guids[i]);
                int count = img.GetFrameCount(dimension);

                if (GetCurrentFrame() < count)
                {
                    img.SelectActiveFrame(dimension, GetCurrentFrame());
                    selected = true;
                    break;
                }
            }

            if (!selected)
            {
                dimension = new FrameDimension(guids[0]);
                img.SelectActiveFrame(dimension, 0);
            }
        }
    }

    /// <summary>
    /// Dispatches on the pixel format to the matching extractor. Formats not listed leave the
    /// result null, and an exception inside an extractor is swallowed, so the caller also gets null
    /// in that case.
    /// </summary>
    private MemoryStream ExtractPixelData(System.Drawing.Bitmap bmp, Document2 page)
    {
        if (bmp == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        MemoryStream pixels = null;

        try
        {
            switch (bmp.PixelFormat)
            {
            case System.Drawing.Imaging.PixelFormat.Format16bppRgb555:
            case System.Drawing.Imaging.PixelFormat.Format16bppRgb565:
            case System.Drawing.Imaging.PixelFormat.Format16bppArgb1555:
                pixels = Extract16bppPixels(bmp);
                break;
            case System.Drawing.Imaging.PixelFormat.Format24bppRgb:
                pixels = Extract24bppPixels(bmp);
                break;
            case System.Drawing.Imaging.PixelFormat.Format32bppRgb:
            case System.Drawing.Imaging.PixelFormat.Format32bppPArgb:
            case System.Drawing.Imaging.PixelFormat.Format32bppArgb:
                pixels = Extract32bppPixels(bmp);
                break;
            case System.Drawing.Imaging.PixelFormat.Format48bppRgb:
            case System.Drawing.Imaging.PixelFormat.Format64bppPArgb:
            case System.Drawing.Imaging.PixelFormat.Format64bppArgb:
                pixels = ExtractWidePixels(bmp);
                break;
            case System.Drawing.Imaging.PixelFormat.Format8bppIndexed:
                pixels = Extract8bppPixels(bmp);
                break;
            case System.Drawing.Imaging.PixelFormat.Format4bppIndexed:
                pixels = Extract4bppPixels(bmp);
                break;
            case System.Drawing.Imaging.PixelFormat.Format1bppIndexed:
                pixels = Extract1bppPixels(bmp);
                break;
            }
        }
        catch
        {
        }

        // A result is Flate-compressed at the document's level, except 1-bit data, which its own
        // extractor has already encoded with BitPackWriter; level 0 leaves the bytes raw.
        if (pixels != null && page.GetCompressionLevel() != 0 && bmp.PixelFormat != System.Drawing.Imaging.PixelFormat.Format1bppIndexed)
        {
            FlateCompressor compressor = new FlateCompressor();
            compressor.SetCompressionLevel(page.GetCompressionLevel());
            // The compressor's result is cast with as, so any stream that is not a MemoryStream
            // leaves pixels null.
            pixels = (object)compressor.CompressStream(pixels) as MemoryStream;
        }

        if (pixels != null)
        {
            // Rewinds the stream so the caller reads from the first byte.
            pixels.Seek(0L, SeekOrigin.Begin);
        }

        return pixels;
    }

    /// <summary>
    /// Accepts the same thirteen formats that ExtractPixelData dispatches on; any other format,
    /// including 16-bit grayscale, is reported as unsupported.
    /// </summary>
    private bool IsSupportedFormat(System.Drawing.Image img)
    {
        if (img == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        switch (img.PixelFormat)
        {
        case System.Drawing.Imaging.PixelFormat.Format16bppRgb555:
        case System.Drawing.Imaging.PixelFormat.Format16bppRgb565:
        case System.Drawing.Imaging.PixelFormat.Format24bppRgb:
        case System.Drawing.Imaging.PixelFormat.Format32bppRgb:
        case System.Drawing.Imaging.PixelFormat.Format1bppIndexed:
        case System.Drawing.Imaging.PixelFormat.Format4bppIndexed:
        case System.Drawing.Imaging.PixelFormat.Format8bppIndexed:
        case System.Drawing.Imaging.PixelFormat.Format32bppPArgb:
        case System.Drawing.Imaging.PixelFormat.Format32bppArgb:
        case System.Drawing.Imaging.PixelFormat.Format16bppArgb1555:
        case System.Drawing.Imaging.PixelFormat.Format48bppRgb:
        case System.Drawing.Imaging.PixelFormat.Format64bppPArgb:
        case System.Drawing.Imaging.PixelFormat.Format64bppArgb:
            return true;
        default:
            return false;
        }
    }

    /// <summary>
    /// Reads each pixel as a ColorArgb through Marshal.PtrToStructure, stepping by the structure
    /// size, and writes only its red, green and blue, so alpha is dropped in every color mode. Each
    /// row starts at scan0 plus row times stride, which skips any padding at the end of a row.
    /// </summary>
    [SecuritySafeCritical]
    private MemoryStream Extract32bppPixels(System.Drawing.Bitmap bmp)
    {
        if (bmp == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        MemoryStream output = new MemoryStream();

        if (bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format32bppArgb || bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format32bppRgb || bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
        {
            Type pixelType = typeof(ColorArgb);
            Rectangle bounds = new Rectangle(0, 0, bmp.Width, bmp.Height);
            BitmapData data = bmp.LockBits(bounds, ImageLockMode.ReadWrite, bmp.PixelFormat);
            int stride = data.Stride;
            long scan0 = data.Scan0.ToInt64();
            int pixelSize = Marshal.SizeOf(pixelType);
            int width = bmp.Width;
            int height = bmp.Height;

            for (int row = 0; row < height; row++)
            {
                long address = scan0 + row * stride;

                for (int column = 0; column < width; column++)
                {
                    ColorArgb pixel = (ColorArgb)Marshal.PtrToStructure(new IntPtr(address), pixelType);
                    WritePixel(output, pixel);
                    address += pixelSize;
                }
            }

            bmp.UnlockBits(data);
        }

        return output;
    }

    /// <summary>
    /// Only Format16bppRgb555 is decoded; for the other two 16-bit formats the lock is skipped and
    /// an empty stream is returned. Each pixel spans two bytes: ReadRgb555 advances the pointer by
    /// one byte and the loop by another.
    /// </summary>
    private MemoryStream Extract16bppPixels(System.Drawing.Bitmap bmp)
    {
        if (bmp == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        MemoryStream output = new MemoryStream();

        if (bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format16bppRgb555)
        {
            Rectangle bounds = new Rectangle(0, 0, bmp.Width, bmp.Height);
            BitmapData data = bmp.LockBits(bounds, ImageLockMode.ReadWrite, bmp.PixelFormat);
            int stride = data.Stride;
            long scan0 = data.Scan0.ToInt64();

            for (int row = 0; row < bmp.Height; row++)
            {
                IntPtr address = new IntPtr(scan0 + row * stride);

                for (int column = 0; column < bmp.Width; column++)
                {
                    ColorRgb24 pixel = ReadRgb555(ref address);
                    WritePixel(output, pixel);
                    address = new IntPtr(address.ToInt64() + 1);
                }
            }

            bmp.UnlockBits(data);
        }

        return output;
    }

    /// <summary>
    /// Reads ColorRgb24 structures in place, starting every row at scan0 plus row times stride. For
    /// a width of 5, 15 bytes of pixels are read from each row of a 16-byte stride.
    /// </summary>
    [SecuritySafeCritical]
    private MemoryStream Extract24bppPixels(System.Drawing.Bitmap bmp)
    {
        if (bmp == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        MemoryStream output = new MemoryStream();

        if (bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        {
            Type pixelType = typeof(ColorRgb24);
            Rectangle bounds = new Rectangle(0, 0, bmp.Width, bmp.Height);
            BitmapData data = bmp.LockBits(bounds, ImageLockMode.ReadWrite, bmp.PixelFormat);
            int stride = data.Stride;
            long scan0 = data.Scan0.ToInt64();
            int pixelSize = Marshal.SizeOf(pixelType);

            for (int row = 0; row < bmp.Height; row++)
            {
                long address = scan0 + row * stride;

                for (int column = 0; column < bmp.Width; column++)
                {
                    ColorRgb24 pixel = (ColorRgb24)Marshal.PtrToStructure(new IntPtr(address), pixelType);
                    WritePixel(output, pixel);
                    address += pixelSize;
                }
            }

            bmp.UnlockBits(data);
        }

        return output;
    }

    /// <summary>
    /// Reads the first three 16-bit components of each pixel as a ColorRgb48. For the two 64-bit
    /// formats it steps two bytes further to pass over the fourth component. Components are written
    /// as two-byte values in machine byte order.
    /// </summary>
    [SecuritySafeCritical]
    private MemoryStream ExtractWidePixels(System.Drawing.Bitmap bmp)
    {
        if (bmp == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        MemoryStream output = new MemoryStream();

        if (bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format48bppRgb || bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format64bppArgb || bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format64bppPArgb)
        {
            Type pixelType = typeof(ColorRgb48);
            Rectangle bounds = new Rectangle(0, 0, bmp.Width, bmp.Height);
            BitmapData data = bmp.LockBits(bounds, ImageLockMode.ReadWrite, bmp.PixelFormat);
            int stride = data.Stride;
            long scan0 = data.Scan0.ToInt64();
            int pixelSize;

            if (bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format48bppRgb)
            {
                pixelSize = Marshal.SizeOf(pixelType);
            }
            else
            {
                pixelSize = Marshal.SizeOf(pixelType) + 2;
            }

            for (int row = 0; row < bmp.Height; row++)
            {
                long address = scan0 + row * stride;

                for (int column = 0; column < bmp.Width; column++)
                {
                    ColorRgb48 pixel = (ColorRgb48)Marshal.PtrToStructure(new IntPtr(address), pixelType);

                    switch (GetColorMode())
                    {
                    case ColorMode2.RGB:
                        output.Write(BitConverter.GetBytes(pixel.Red), 0, 2);
                        output.Write(BitConverter.GetBytes(pixel.Green), 0, 2);
                        output.Write(BitConverter.GetBytes(pixel.Blue), 0, 2);
                        break;
                    // Converted by ConvertRgbToCmyk, which works on a 0 to 255 scale.
                    case ColorMode2.CMYK:
                        short cyan = 0;
                        short magenta = 0;
                        short yellow = 0;
                        short black = 0;
                        ConvertRgbToCmyk(pixel.Red, pixel.Green, pixel.Blue, ref cyan, ref magenta, ref yellow, ref black);
                        output.Write(BitConverter.GetBytes(cyan), 0, 2);
                        output.Write(BitConverter.GetBytes(magenta), 0, 2);
                        output.Write(BitConverter.GetBytes(yellow), 0, 2);
                        output.Write(BitConverter.GetBytes(black), 0, 2);
                        break;
                    // Gray is the integer mean of the three components: 30, 60 and 90 give 60.
                    case ColorMode2.GrayScale:
                        byte[] gray = BitConverter.GetBytes((short)((pixel.Red + pixel.Green + pixel.Blue) / 3));
                        output.Write(gray, 0, 2);
                        break;
                    }

                    address += pixelSize;
                }
            }

            bmp.UnlockBits(data);
        }

        return output;
    }

    /// <summary>
    /// Maps each index byte through the palette and writes the resulting color in the current mode.
    /// The first zero-alpha palette color it meets becomes ColorTable. An index past the end of the
    /// palette takes that color's foreground, or white when no such color has been recorded yet.
    /// </summary>
    [SecuritySafeCritical]
    private MemoryStream Extract8bppPixels(System.Drawing.Bitmap bmp)
    {
        if (bmp == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        MemoryStream output = new MemoryStream();

        if (bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format8bppIndexed)
        {
            Rectangle bounds = new Rectangle(0, 0, bmp.Width, bmp.Height);
            BitmapData data = bmp.LockBits(bounds, ImageLockMode.ReadWrite, bmp.PixelFormat);
            int stride = data.Stride;
            long scan0 = data.Scan0.ToInt64();
            ColorPalette palette = bmp.Palette;

            for (int row = 0; row < bounds.Height; row++)
            {
                long address = scan0 + row * stride;

                for (int column = 0; column < bounds.Width; column++)
                {
                    byte index = Marshal.ReadByte(new IntPtr(address));
                    System.Drawing.Color color;

                    if (index < palette.Entries.Length)
                    {
                        color = palette.Entries[index];

                        if (color.A == 0 && ColorTable == null)
                        {
                            ColorValue transparent = new ColorValue(color);
                            ColorTable = new ColorPair(transparent, transparent);
                        }
                    }
                    else if (ColorTable != null)
                    {
                        ColorValue foreground = ColorTable.GetForeground();
                        color = System.Drawing.Color.FromArgb(foreground.GetRedByte(), foreground.GetGreenByte(), foreground.GetBlueByte());
                    }
                    else
                    {
                        color = System.Drawing.Color.White;
                    }

                    WritePixel(output, color);
                    address++;
                }
            }

            bmp.UnlockBits(data);
        }

        return output;
    }

    /// <summary>
    /// Each byte holds two pixels, high nibble first. For an odd width, only the high nibble of the
    /// last byte in a row is used: with width 5 the loop visits columns 0, 2 and 4, and at column 4
    /// count is 1.
    /// </summary>
    [SecuritySafeCritical]
    private MemoryStream Extract4bppPixels(System.Drawing.Bitmap bmp)
    {
        if (bmp == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        MemoryStream output = new MemoryStream();

        if (bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format4bppIndexed)
        {
            Rectangle bounds = new Rectangle(0, 0, bmp.Width, bmp.Height);
            BitmapData data = bmp.LockBits(bounds, ImageLockMode.ReadWrite, bmp.PixelFormat);
            int stride = data.Stride;
            long scan0 = data.Scan0.ToInt64();
            ColorPalette palette = bmp.Palette;

            for (int row = 0; row < bounds.Height; row++)
            {
                long address = scan0 + row * stride;

                for (int column = 0; column < bounds.Width; column += 2)
                {
                    byte packed = Marshal.ReadByte(new IntPtr(address));
                    int count = column + 1 == bounds.Width ? 1 : 2;

                    for (int half = 0; half < count; half++)
                    {
                        // A byte of 0xA3 gives index 10 for the first pixel and 3 for the second.
                        int index = half == 0 ? packed >> 4 & 15 : packed & 15;
                        System.Drawing.Color color;

                        if (index < palette.Entries.Length)
                        {
                            color = palette.Entries[index];

                            if (color.A == 0 && ColorTable == null)
                            {
                                ColorValue transparent = new ColorValue(color);
                                ColorTable = new ColorPair(transparent, transparent);
                            }
                        }
                        else if (ColorTable != null)
                        {
                            ColorValue foreground = ColorTable.GetForeground();
                            color = System.Drawing.Color.FromArgb(foreground.GetRedByte(), foreground.GetGreenByte(), foreground.GetBlueByte());
                        }
                        else
                        {
                            color = System.Drawing.Color.White;
                        }

                        WritePixel(output, color);
                    }

                    address++;
                }
            }

            bmp.UnlockBits(data);
        }

        return output;
    }

    /// <summary>
    /// Gathers the rows top-down without their stride padding and passes the packed bits to
    /// BitPackWriter.
    /// </summary>
    [SecuritySafeCritical]
    private MemoryStream Extract1bppPixels(System.Drawing.Bitmap bmp)
    {
        if (bmp == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        MemoryStream output = new MemoryStream();

        if (bmp.PixelFormat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed)
        {
            Rectangle bounds = new Rectangle(0, 0, bmp.Width, bmp.Height);
            BitmapData data = bmp.LockBits(bounds, ImageLockMode.ReadWrite, bmp.PixelFormat);
            long scan0 = data.Scan0.ToInt64();

            // A negative stride means the rows run bottom-up in memory, so scan0 is moved back to
            // the lowest row address before the block copy.
            if (data.Stride < 0)
            {
                scan0 += data.Stride * (bmp.Height - 1);
            }

            IntPtr start = new IntPtr(scan0);
            // Bytes per row without padding: a width of 10 gives 1 + 1 = 2 bytes, even where the
            // stride is 4.
            int rowBytes = bmp.Width / 8 + ((bmp.Width & 7) != 0 ? 1 : 0);
            int stride = Math.Abs(data.Stride);

            byte[] raw = new byte[bmp.Height * stride];
            Marshal.Copy(start, raw, 0, raw.Length);

            // Reverses the row order so the copied rows run from the top of the image.
            if (data.Stride < 0)
            {
                byte[] flipped = new byte[raw.Length];

                for (int row = bmp.Height - 1; row >= 0; row--)
                {
                    for (int column = 0; column < stride; column++)
                    {
                        flipped[(bmp.Height - row - 1) * stride + column] = raw[row * stride + column];
                    }
                }

                raw = flipped;
            }

            // BitArray numbers the bits of each byte from the least significant. Reading indexes 7
            // down to 0 into masks 128 down to 1 therefore rebuilds every byte unchanged. Only the
            // first rowBytes bytes of each stride are kept, which drops the padding.
            BitArray bits = new BitArray(raw);
            byte[] packed = new byte[bmp.Height * rowBytes];
            int bitsPerRow = rowBytes * 8;
            int position = 0;
            int mask = 128;
            int value = 0;

            for (int row = 0; row < bmp.Height; row++)
            {
                int rowStart = row * stride * 8;

                for (int bit = 0; bit < bitsPerRow; bit += 8)
                {
                    int byteStart = rowStart + bit;

                    for (int k = 7; k >= 0; k--)
                    {
                        if (bits[byteStart + k])
                        {
                            value |= mask;
                        }

                        mask >>= 1;
                    }

                    packed[position] = (byte)value;
                    position++;
                    mask = 128;
                    value = 0;
                }
            }

            BitPackWriter writer = new BitPackWriter();
            // Encodes the packed rows using the image width and height; ExtractPixelData returns
            // this output without Flate compression.
            byte[] encoded = writer.Encode(packed, bmp.Width, bmp.Height);
            output.Write(encoded, 0, encoded.Length);
            bmp.UnlockBits(data);
        }

        return output;
    }

    /// <summary>
    /// Reads the two bytes of an Rgb555 pixel, leaving the pointer on the second byte, and spreads
    /// the three five-bit fields into the top bits of three bytes. Bits 0-4, 5-9 and 10-14 land at
    /// positions 3-7, 11-15 and 19-23, and the sixteenth bit is ignored. For example, low 0x1F and
    /// high 0x00 give blue 0xF8, which is 31 shifted left by 3, with green and red at 0.
    /// </summary>
    [SecuritySafeCritical]
    private ColorRgb24 ReadRgb555(ref IntPtr address)
    {
        byte low = Marshal.ReadByte(address);
        address = new IntPtr(address.ToInt64() + 1);
        byte high = Marshal.ReadByte(address);

        BitArray source = new BitArray(new byte[] { low, high });
        BitArray target = new BitArray(24);
        int position = 0;

        for (int bit = 0; bit < source.Length - 1; bit++)
        {
            if (bit == 0 || bit == 5 || bit == 10)
            {
                position += 3;
            }

            target[position] = source[bit];
            position++;
        }

        byte[] channels = new byte[3];
        target.CopyTo(channels, 0);

        ColorRgb24 pixel = new ColorRgb24();
        pixel.Blue = channels[0];
        pixel.Green = channels[1];
        pixel.Red = channels[2];
        return pixel;
    }

    /// <summary>
    /// Writes one pixel in the current color mode: three bytes for RGB, four for CMYK or one for
    /// grayscale. The CMYK and gray bytes come from ColorValue's float results scaled by 255 and
    /// truncated. Any other mode writes nothing.
    /// </summary>
    private void WritePixel(MemoryStream output, ColorRgb24 pixel)
    {
        ColorValue color;

        switch (GetColorMode())
        {
        case ColorMode2.RGB:
            output.WriteByte(pixel.Red);
            output.WriteByte(pixel.Green);
            output.WriteByte(pixel.Blue);
            return;
        case ColorMode2.CMYK:
            color = new ColorValue(pixel.Red, pixel.Green, pixel.Blue);
            output.WriteByte((byte)(color.GetCyan() * 255f));
            output.WriteByte((byte)(color.GetMagenta() * 255f));
            output.WriteByte((byte)(color.GetYellow() * 255f));
            output.WriteByte((byte)(color.GetBlack() * 255f));
            return;
        case ColorMode2.GrayScale:
            color = new ColorValue(pixel.Red, pixel.Green, pixel.Blue);
            output.WriteByte((byte)(color.GetBrightness() * 255f));
            return;
        default:
            return;
        }
    }

    /// <summary>
    /// Produces the same output as the ColorRgb24 overload; the alpha byte of ColorArgb is never
    /// written.
    /// </summary>
    private void WritePixel(MemoryStream output, ColorArgb pixel)
    {
        ColorValue color;

        switch (GetColorMode())
        {
        case ColorMode2.RGB:
            output.WriteByte(pixel.Red);
            output.WriteByte(pixel.Green);
            output.WriteByte(pixel.Blue);
            return;
        case ColorMode2.CMYK:
            color = new ColorValue(pixel.Red, pixel.Green, pixel.Blue);
            output.WriteByte((byte)(color.GetCyan() * 255f));
            output.WriteByte((byte)(color.GetMagenta() * 255f));
            output.WriteByte((byte)(color.GetYellow() * 255f));
            output.WriteByte((byte)(color.GetBlack() * 255f));
            return;
        case ColorMode2.GrayScale:
            color = new ColorValue(pixel.Red, pixel.Green, pixel.Blue);
            output.WriteByte((byte)(color.GetBrightness() * 255f));
            return;
        default:
            return;
        }
    }

    /// <summary>
    /// Same as the other overloads but takes a System.Drawing.Color, as the indexed extractors
    /// supply; alpha is ignored.
    /// </summary>
    private void WritePixel(MemoryStream output, System.Drawing.Color pixel)
    {
        if (output == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        ColorValue color;

        switch (GetColorMode())
        {
        case ColorMode2.RGB:
            output.WriteByte(pixel.R);
            output.WriteByte(pixel.G);
            output.WriteByte(pixel.B);
            return;
        case ColorMode2.CMYK:
            color = new ColorValue(pixel.R, pixel.G, pixel.B);
            output.WriteByte((byte)(color.GetCyan() * 255f));
            output.WriteByte((byte)(color.GetMagenta() * 255f));
            output.WriteByte((byte)(color.GetYellow() * 255f));
            output.WriteByte((byte)(color.GetBlack() * 255f));
            return;
        case ColorMode2.GrayScale:
            color = new ColorValue(pixel.R, pixel.G, pixel.B);
            output.WriteByte((byte)(color.GetBrightness() * 255f));
            return;
        default:
            return;
        }
    }

    /// <summary>
    /// Rejects null; unlike the string overload, it always replaces the stored object.
    /// </summary>
    protected internal void SetColorSpaceName(ObjectUri filterName)
    {
        if (filterName == (ObjectUri)null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        colorSpaceName = filterName;
    }

    /// <summary>
    /// Storing a profile makes WriteTo write nothing for this object.
    /// </summary>
    protected internal void SetColorProfile(DrawingElement img)
    {
        if (img == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        ColorProfile = img;
    }

    /// <summary>
    /// Inverts each component against 255, takes the smallest result as black and rescales the
    /// others into the range left above black. Red 128, green 128 and blue 0 give K 127, C 0, M 0
    /// and Y 255. Pure black makes every inversion 255, so K is 255 and the others are set to 0,
    /// which also keeps the division from using zero.
    /// </summary>
    protected void ConvertRgbToCmyk(short red, short green, short blue, ref short cyan, ref short magenta, ref short yellow, ref short black)
    {
        cyan = (short)(255 - red);
        magenta = (short)(255 - green);
        yellow = (short)(255 - blue);
        black = Math.Min(cyan, magenta);
        black = Math.Min(black, yellow);

        if (black == 255)
        {
            cyan = 0;
            magenta = 0;
            yellow = 0;
            return;
        }

        cyan = (short)((float)(cyan - black) / (float)(255 - black) * 255f);
        magenta = (short)((float)(magenta - black) / (float)(255 - black) * 255f);
        yellow = (short)((float)(yellow - black) / (float)(255 - black) * 255f);
    }

    /// <summary>
    /// Treats two encoders as the same image when both have a frame dimension, share frame index
    /// and type name, and their content hashes match byte for byte. Calling it computes either hash
    /// that is not cached yet. An encoder whose HasFrameDimension is false never matches, not even
    /// itself.
    /// </summary>
    internal bool IsEquivalentTo(FrameImageEncoder other)
    {
        if (other == null || !GetHasFrameDimension() || GetHasFrameDimension() != other.GetHasFrameDimension() || GetCurrentFrame() != other.GetCurrentFrame() || GetTypeName() != other.GetTypeName())
        {
            return false;
        }

        if (GetCachedBytes().Length != other.GetCachedBytes().Length)
        {
            return false;
        }

        bool equal = true;

        for (int i = 0, length = GetCachedBytes().Length; i < length; i++)
        {
            if (GetCachedBytes()[i] != other.GetCachedBytes()[i])
            {
                equal = false;
                break;
            }
        }

        return equal;
    }

    /// <summary>
    /// Walks the JPEG marker segments to read the component count from the start-of-scan header: 1
    /// gives grayscale, 3 gives RGB and 4 gives CMYK. Markers are compared as little-endian 16-bit
    /// reads, so 0xD8FF matches the bytes FF D8.
    /// </summary>
    private ColorMode2 DetectJpegColorMode(MemoryStream st)
    {
        int offset = 0;
        int markerSize = 2;
        byte[] data = st.GetBuffer();
        // Only the used part of the buffer is read, since GetBuffer may return an array longer
        // than the data.
        int limit = (int)Math.Min(st.Length, (long)data.Length);

        if (limit >= markerSize && BitConverter.ToUInt16(data, offset) == 0xD8FF)
        {
            offset += markerSize;

            // Only data whose second marker is APP0 is examined further; anything else falls
            // through to the current mode.
            if (offset + markerSize <= limit && BitConverter.ToUInt16(data, offset) == 0xE0FF)
            {
                while (true)
                {
                    offset += markerSize;

                    if (offset + markerSize > limit)
                    {
                        break;
                    }

                    // Segment lengths are big-endian, so the bytes are swapped: bytes 00 10 read
                    // as 0x1000 and become 16. The length counts its own two bytes, so a value
                    // below 2 or one running past the end of the data stops the walk.
                    int length = BitConverter.ToUInt16(data, offset);
                    length = length >> 8 | length << 8 & 0xFFFF;

                    if (length < markerSize || length > limit - offset)
                    {
                        break;
                    }

                    offset += length;

                    if (offset + markerSize > limit)
                    {
                        break;
                    }

                    ushort marker = BitConverter.ToUInt16(data, offset);

                    if (marker == 0xDAFF)
                    {
                        // Skips the start-of-scan marker and its two-byte length to reach the
                        // component-count byte.
                        offset += markerSize + 2;

                        if (offset >= limit)
                        {
                            break;
                        }

                        switch (data[offset])
                        {
                        case 1:
                            return ColorMode2.GrayScale;
                        case 3:
                            return ColorMode2.RGB;
                        case 4:
                            return ColorMode2.CMYK;
                        default:
                            continue;
                        }
                    }

                    // An end-of-image marker ends the search without a result.
                    if (marker == 0xD9FF)
                    {
                        break;
                    }
                }
            }
        }

        // When no decisive marker is found, the current mode is returned unchanged.
        return GetColorMode();
    }
}
