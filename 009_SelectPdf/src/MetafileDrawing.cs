/*
 * Wraps a metafile so it can be placed on a PDF page as vector content. The constructor converts
 * old-style metafiles to the enhanced format and sizes an internal canvas to match. Prepare then
 * replays a copy of the drawing onto that canvas, or onto a clip canvas, through a recording
 * graphics object. Fonts, image cache, scale, blend mode, page scale and unit set through the
 * accessors are passed to that object. The two Render overloads set the document context, call
 * Prepare unless drawing is deferred, and hand measuring to a page layout object. Disposing the
 * element also disposes the metafile given to the constructor.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Diagnostics;

/// <summary>
/// Vector image element built from a metafile.
/// </summary>
internal sealed class MetafileDrawing : ImageSource2, ISource, IDisposable
{
    #region fields

    /// <summary>
    /// Enhanced-format metafile that is actually replayed: either the constructor's image itself or
    /// a converted copy of it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Metafile _metafile;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfPage3 _canvas;

    /// <summary>
    /// Set after the first replay that returns normally; Prepare plays again only while this is
    /// false or a clip canvas is set.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _played;

    /// <summary>
    /// Results of the last replay, taken from the renderer's state and settings; null until Prepare
    /// has run.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ValueCollection2 _page;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ShapeList _document;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _disposed;

    /// <summary>
    /// Image passed to the constructor; the element owns it and disposes it along with any
    /// converted copy.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Metafile _originalImage;

    /// <summary>
    /// When above zero, Prepare passes this limit to the recording graphics instead of _cacheLimit,
    /// and records to the canvas writer even if a clip canvas is set.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _pageLimit;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _useAdjustedWidth;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfBlendMode _tint;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _dirty;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal PdfDocument2 context;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _primaryPass;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _verticalText;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool hasClipBounds;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal float clipScale;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _skipPrepare;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool isAttached;

    /// <summary>
    /// When set, Prepare records into this canvas instead of the canvas writer and replays on every
    /// call.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PageCanvas _clip;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal PointF currentPoint;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private FontRegistry2 _fontResources;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool isPrepared;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _forceNonNativeText;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private long _cacheLimit = 100L;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ArrayList _shapes = new ArrayList();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ArrayList _annotations = new ArrayList();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ArrayList _layers = new ArrayList();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ArrayList _fonts = new ArrayList();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ArrayList _brushes = new ArrayList();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float _zoom = 1f;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private GraphicsUnit _unit = GraphicsUnit.Display;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float _scaleX = 1f;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float _scaleY = 1f;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool useImageCache = true;

    /// <summary>
    /// Used only when hasClipBounds is true; Render(ElementLayout) copies it into the measurer so
    /// the drawing can be split across pages.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal RectangleF clipBounds = RectangleF.Empty;

    #endregion

    #region constructor

    /// <summary>
    /// Creates a new element with specified image. The image must be in vector graphic format only.
    /// </summary>
    /// <param name="image">Metafile format image.</param>
    public MetafileDrawing(Metafile image)
    {
        if (image == null)
            throw new ArgumentNullException(StringResolver.Decode(-75624941));

        // Conversion runs first so the canvas below is sized from the enhanced metafile; when no
        // conversion is needed, _metafile and _originalImage are the same object.
        _metafile = EnsureEmf(image);
        _originalImage = image;

        // Resolution starts at the converter's default dpi; Render(ElementLayout) can later
        // replace it with the image's own resolution.
        SetResolution(DpiConverter.dpiX, DpiConverter.dpiY);

        _canvas = new PdfPage3((float)_metafile.Width, (float)_metafile.Height);

        SetPropertyBag(((ISource)_canvas).Provide());
    }

    #endregion

    #region public, protected, internal methods

    internal bool GetForceNonNativeText()
    {
        return _forceNonNativeText;
    }

    internal void SetForceNonNativeText(bool value)
    {
        _forceNonNativeText = value;
    }

    internal FontRegistry2 GetFontResources()
    {
        return _fontResources;
    }

    internal void SetFontResources(FontRegistry2 resources)
    {
        // A null argument is ignored, keeping any registry set earlier.
        if (resources != null)
            _fontResources = resources;
    }

    internal bool IsDirty()
    {
        return _dirty;
    }

    internal void SetDirty(bool value)
    {
        _dirty = value;
    }

    internal bool GetUseAdjustedWidth()
    {
        return _useAdjustedWidth;
    }

    internal void SetUseAdjustedWidth(bool value)
    {
        _useAdjustedWidth = value;
    }

    internal float ScaleX()
    {
        return _scaleX;
    }

    internal void SetScaleX(float value)
    {
        _scaleX = value;
    }

    internal float ScaleY()
    {
        return _scaleY;
    }

    internal void SetScaleY(float value)
    {
        _scaleY = value;
    }

    internal PdfBlendMode Tint()
    {
        return _tint;
    }

    internal void SetTint(PdfBlendMode value)
    {
        _tint = value;
    }

    /// <summary>
    /// Gets metafile image associated with this element.
    /// </summary>
    /// <returns>Metafile object.</returns>
    internal override Image GetNativeImage()
    {
        return _metafile;
    }

    internal ValueCollection2 Page()
    {
        return _page;
    }

    internal ShapeList Document()
    {
        return _document;
    }

    internal PdfPage3 Canvas()
    {
        return _canvas;
    }

    internal PdfDocument2 Context()
    {
        return context;
    }

    internal void SetContext(PdfDocument2 value)
    {
        context = value;
    }

    internal bool UseImageCache()
    {
        return useImageCache;
    }

    internal void SetUseImageCache(bool value)
    {
        useImageCache = value;
    }

    internal bool GetPrimaryPass()
    {
        return _primaryPass;
    }

    internal void SetPrimaryPass(bool value)
    {
        _primaryPass = value;
    }

    internal bool GetVerticalText()
    {
        return _verticalText;
    }

    internal void SetVerticalText(bool value)
    {
        _verticalText = value;
    }

    public long CacheLimit()
    {
        return _cacheLimit;
    }

    public void SetCacheLimit(long value)
    {
        _cacheLimit = value;
    }

    public int PageLimit()
    {
        return _pageLimit;
    }

    public void SetPageLimit(int value)
    {
        _pageLimit = value;
    }

    internal ArrayList Shapes()
    {
        return _shapes;
    }

    internal void SetShapes(ArrayList value)
    {
        _shapes = value;
    }

    internal ArrayList Annotations()
    {
        return _annotations;
    }

    internal void SetAnnotations(ArrayList value)
    {
        _annotations = value;
    }

    internal ArrayList Layers()
    {
        return _layers;
    }

    internal void SetLayers(ArrayList value)
    {
        _layers = value;
    }

    internal ArrayList Fonts()
    {
        return _fonts;
    }

    internal void SetFonts(ArrayList value)
    {
        _fonts = value;
    }

    internal ArrayList Brushes()
    {
        return _brushes;
    }

    internal void SetBrushes(ArrayList value)
    {
        _brushes = value;
    }

    public float Zoom()
    {
        return _zoom;
    }

    public void SetZoom(float value)
    {
        _zoom = value;
    }

    public GraphicsUnit Unit()
    {
        return _unit;
    }

    public void SetUnit(GraphicsUnit value)
    {
        _unit = value;
    }

    internal bool IsPrepareSkipped()
    {
        return _skipPrepare;
    }

    internal void SetPrepareSkipped(bool value)
    {
        _skipPrepare = value;
    }

    internal PageCanvas Clip()
    {
        return _clip;
    }

    internal void SetClip(PageCanvas value)
    {
        _clip = value;
    }

    #endregion

    #region IDisposable methods

    /// <summary>
    /// Disposes GDI object.
    /// </summary>
    public void Dispose()
    {
        // Disposing with true releases both the caller's image and the enhanced copy; the
        // _disposed flag makes later calls do nothing.
        DisposeMetafiles(true);
        // Call the GC to suppress the finalizer
        GC.SuppressFinalize(this);
    }

    private void DisposeMetafiles(bool disposing)
    {
        if (!_disposed)
        {
            if (disposing)
            {
                if (_originalImage != null)
                {
                    _originalImage.Dispose();
                    _originalImage = null;
                }

                if (_metafile != null)
                {
                    _metafile.Dispose();
                    _metafile = null;
                }
            }
            else if ((_originalImage != null) && (_metafile != null) && (!ReferenceEquals(_metafile, _originalImage)))
            {
                // Reached only when disposing is false and conversion produced a separate
                // metafile, so the caller's image is left alone on this path.
                _metafile.Dispose();
                _metafile = null;
            }

            _disposed = true;
        }
    }
    #endregion

    #region drawing methods

    internal override void Prepare()
    {
        EmfRecordingGraphics graphics = null;
        // Replays only on the first call, or on every call while a clip canvas is set; otherwise
        // the content recorded earlier is kept.
        if (!_played || _clip != null)
        {
            // A positive page limit wins and records to the canvas writer; otherwise the cache
            // limit is used, with the clip canvas as the target when one is set. For example, a
            // page limit of 0 with a clip set takes the third branch.
            if (PageLimit() > 0)
            {
                graphics = new EmfRecordingGraphics(_canvas.GetOrCreateWriter(), _pageLimit, IsBoundsFixed());
            }
            else if (_clip == null)
            {
                graphics = new EmfRecordingGraphics(_canvas.GetOrCreateWriter(), _cacheLimit, IsBoundsFixed());
            }
            else
            {
                graphics = new EmfRecordingGraphics(_clip, _cacheLimit, IsBoundsFixed());
            }

            graphics.FontResources(GetFontResources());
            graphics.ForceNonNativeText(GetForceNonNativeText());
            graphics.currentPoint = currentPoint;
            graphics.prepared = isPrepared;

            // The image cache is attached only when caching is on and a document context exists;
            // both Render overloads set that context before calling Prepare.
            if (UseImageCache() && Context() != null)
            {
                graphics.ImageCache(Context());
                graphics.UseImageCache(UseImageCache());
            }

            if (GetPrimaryPass())
                graphics.IsPrimaryPass(GetPrimaryPass());

            if (GetVerticalText())
                graphics.IsVerticalText(GetVerticalText());

            // The renderer plays a clone that is disposed at the end of this block, so _metafile
            // itself is never handed to the renderer.
            using (Metafile copy = _metafile.Clone() as Metafile)
            {
                MetafileRenderer4 renderer = new MetafileRenderer4(graphics, copy);
                try
                {
                    // Scale, blend mode and adjusted width are forwarded only when adjusted width
                    // is on; otherwise values set through Configure or the setters have no effect
                    // here.
                    if (GetUseAdjustedWidth())
                    {
                        graphics.ScaleY(ScaleY());
                        graphics.ScaleX(ScaleX());
                        graphics.BlendMode(Tint());
                        graphics.UseAdjustedWidth(GetUseAdjustedWidth());
                    }

                    // Page scale and unit come from Zoom and Unit, which default to 1 and
                    // GraphicsUnit.Display.
                    renderer.GetRenderer().SetPageScale(_zoom);
                    renderer.GetRenderer().SetPageUnit(_unit);
                    renderer.TryPlay();

                    // The as casts leave _page or _document null if the renderer returns other
                    // types.
                    _page = renderer.GetState() as ValueCollection2;
                    _document = renderer.GetSettings() as ShapeList;
                }
                finally
                {
                    ((IDisposable)renderer).Dispose();
                }
            }

            // Set only after playback returns; if TryPlay throws, the exception propagates,
            // _played stays false, and the next call replays.
            _played = true;
        }
    }

    /// <summary>
    /// Draws the element in a PDF page layout. This method is used only internally.
    /// </summary>
    /// <param name="layout">The layout which is used for drawing this element.</param>
    /// <exception cref="System.ArgumentNullException"><paramref name="layout"/> is null.</exception>
    protected override PlacedItem Render(ElementLayout layout)
    {
        if (layout == null)
            throw new ArgumentNullException(StringResolver.Decode(-75624914));

        // Under PDF/X-1a:2001 conformance the document's color mode is forced to CMYK, and the
        // next line copies that mode to the canvas writer so recorded colors follow it.
        if (PdfDocument2.conformance == PdfConformance.Pdf_X1A2001)
            layout.GetPaint().GetDocument().SetColorMode(ColorSpace3.CMYK);

        _canvas.GetOrCreateWriter().SetColorMode(layout.GetPaint().GetDocument().GetColorMode());

        SetContext(layout.GetPaint().GetDocument());

        // Only a FlagSet3 transform whose GetVisible returns true switches the resolution to the
        // metafile's own horizontal and vertical dpi.
        object transform = layout.GetTransform();
        if (transform != null)
        {
            if (transform is FlagSet3 && ((FlagSet3)transform).GetVisible())
            {
                SetResolution(GetNativeImage().HorizontalResolution, GetNativeImage().VerticalResolution);
            }
        }

        // Prepare is skipped here when the document options are deferred.
        if (!layout.GetPaint().GetDocument().GetOptions().IsDeferred())
            Prepare();

        PageLayout8 measurer = new PageLayout8(this);
        // With clip bounds, the measurer splits the drawing across pages using clipBounds, with
        // clipScale as its bottom margin.
        if (hasClipBounds)
        {
            measurer.SplitAcrossPages = true;
            measurer.ClipBounds = clipBounds;
            measurer.BottomMargin = clipScale;
        }
        measurer.SetDirty(IsDirty());
        return measurer.Measure(layout);
    }

    /// <summary>
    /// Draws the element in a bounded item. This method is used only internally.
    /// </summary>
    /// <param name="item">The item which is used for drawing this element.</param>
    /// <exception cref="System.ArgumentNullException"><paramref name="item"/> is null.</exception>
    protected override PlacedItem Render(BoundedItem2 item)
    {
        if (item == null)
            throw new ArgumentNullException(StringResolver.Decode(-75624923));

        // The context is replaced only when the target has a document.
        if (item.Target().GetDocument() != null)
            SetContext(item.Target().GetDocument());

        // Prepare runs only when drawing is not deferred and has not been turned off through
        // SetPrepareSkipped.
        if ((item.Target().GetDocument() == null || !item.Target().GetDocument().GetOptions().IsDeferred()) && !IsPrepareSkipped())
            Prepare();

        PageLayout8 measurer = new PageLayout8(this);
        return measurer.Measure(item);
    }

    #endregion

    #region private methods

    /// <summary>
    /// Returns the image itself when it is already EMF or EMF+; otherwise returns a newly converted
    /// metafile. A failed conversion throws ArgumentException instead of returning null.
    /// </summary>
    internal static Metafile EnsureEmf(Metafile image)
    {
        if (image == null)
            throw new ArgumentNullException(StringResolver.Decode(-75624912));

        Metafile newMetafile = image;

        if (newMetafile != null)
        {
            MetafileHeader mf = image.GetMetafileHeader();

            if (!mf.IsEmfOrEmfPlus())
            {
                newMetafile = ConvertWmfToEmf(image);

                if (newMetafile == null)
                    throw new ArgumentException(StringResolver.Decode(-75624497));
            }
        }

        return newMetafile;
    }

    /// <summary>
    /// Converts by cloning the metafile, reading its raw bits and rebuilding an enhanced metafile
    /// sized for the converter's dpi. The clone is released afterwards, but the input is not.
    /// Returns null when the bits can't be read or the rebuild fails.
    /// </summary>
    private static Metafile ConvertWmfToEmf(Metafile image)
    {
        if (image == null)
            throw new ArgumentNullException(StringResolver.Decode(-75624450));

        Metafile returnImage = null;

        MetafileHeader mf = image.GetMetafileHeader();

        if (!mf.IsEmfOrEmfPlus())
        {
            image = (Metafile)image.Clone();

            // The physical size is read before the handle is taken, because the clone can't be
            // used as an image once GetHenhmetafile has been called.
            SizeF physicalDimension = image.PhysicalDimension;

            IntPtr wmfHandle = image.GetHenhmetafile();

            // The first call, with a null buffer, returns the required size; the second call fills
            // the buffer.
            int encodedMetafileSize = GdiNativeMethods.GetMetaFileBitsEx(wmfHandle, 0, null);
            if (encodedMetafileSize > 0)
            {
                byte[] encodedMetafileBuffer = new byte[encodedMetafileSize];
                if (GdiNativeMethods.GetMetaFileBitsEx(wmfHandle, encodedMetafileSize, encodedMetafileBuffer) > 0)
                {
                    // This device context serves only as the reference device for
                    // SetWinMetaFileBits, and it is deleted after the rebuild.
                    IntPtr hdc = GdiNativeMethods.CreateDC(StringResolver.Decode(-75600190), null, null, IntPtr.Zero);

                    // screen resolution in dpi
                    float screenResolX = DpiConverter.screenWidthPx / DpiConverter.screenWidthMm * 25.4f;
                    float screenResolY = DpiConverter.screenHeightPx / DpiConverter.screenHeightMm * 25.4f;

                    // Worked example: on a 96 dpi screen with a target of 72 dpi, xRatio is 0.75,
                    // so a physical width of 1000 becomes an extent of 750. The int casts truncate
                    // any fraction.
                    float xRatio = DpiConverter.dpiX / screenResolX;
                    float yRatio = DpiConverter.dpiY / screenResolY;

                    // metafile with new resolution
                    MetafileFrame frame = default(MetafileFrame);
                    frame.extentX = (int)(physicalDimension.Width * xRatio);
                    frame.extentY = (int)(physicalDimension.Height * yRatio);
                    frame.mappingMode = 8; // MM_ANISOTROPIC

                    IntPtr metafileWithNewResolution = GdiNativeMethods.SetWinMetaFileBits(
                        encodedMetafileSize, encodedMetafileBuffer, hdc, ref frame);

                    if (metafileWithNewResolution != IntPtr.Zero)
                    {
                        // Passing true makes the new Metafile delete the enhanced handle when it
                        // is disposed.
                        returnImage = new Metafile(metafileWithNewResolution, true);
                    }
                    GdiNativeMethods.DeleteDC(hdc);
                }
            }
            // The clone's handle is deleted and the clone disposed on every path through this
            // branch, including failed reads.
            GdiNativeMethods.DeleteEnhMetaFile(wmfHandle);
            image.Dispose();
        }
        else if (mf.Type == MetafileType.EmfPlusDual)
        {
            // EMF+ dual images are redrawn into an EMF-only metafile in memory, over a pixel frame
            // the size of the image. The 1x1 bitmap's graphics only supply the reference device
            // context.
            Rectangle pageBounds = new Rectangle(0, 0, image.Width, image.Height);
            Graphics graph = Graphics.FromImage(new Bitmap(1, 1));
            IntPtr screenHDC = graph.GetHdc();

            MemoryStream memStr = new MemoryStream();
            returnImage = new Metafile(memStr, screenHDC,
                                 pageBounds, MetafileFrameUnit.Pixel, EmfType.EmfOnly);
            graph.Dispose();
            graph = Graphics.FromImage(returnImage);

            Rectangle bounds = pageBounds;
            graph.DrawImage(image, bounds, bounds, GraphicsUnit.Pixel);

            graph.Dispose();
            memStr.Dispose();
        }
        return returnImage;
    }

    #endregion

    /// <summary>
    /// Sets all four adjusted-width values at once; Prepare forwards the scales and tint only when
    /// useAdjustedWidth is true.
    /// </summary>
    public void Configure(float scaleX, float scaleY, PdfBlendMode tint, bool useAdjustedWidth)
    {
        _scaleY = scaleY;
        _scaleX = scaleX;
        _tint = tint;
        _useAdjustedWidth = useAdjustedWidth;
    }
}
