/// <summary>
/// Builds a reusable PDF drawing stream sized to a rectangle, paints an arc step onto a page
/// canvas, and replays Windows metafile records into a PDF drawing target. LayoutItem3 owns a
/// PdfStream2 whose dictionary entries (a rectangle, fixed values, width, height, a six-number
/// transform and a resource cache) are filled by its constructors. GetBuilder hands out a lazily
/// created PageCanvas that draws into that same stream. When another node writes content,
/// LayoutItem3 emits only a named reference obtained from the caller's resource context.
/// MetafileRenderer4 converts its metafile through EnsureEmf, picks an EMF+ or plain playback
/// renderer by header type, and in TryPlay enumerates records through that renderer into an
/// EmfRecordingGraphics target.
/// </summary>
internal class LayoutItem3 : CloneableNode, ISource {
    /// <summary>
    /// Rectangle the item covers; its width and height become stream entries, and its size sets the
    /// canvas size.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.RectangleF _bounds;
    /// <summary>
    /// Created on the first GetBuilder call and then reused, so every drawing call writes into
    /// _stream.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PageCanvas _builder;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfStream2 _stream;
    /// <summary>
    /// Stored in _stream under a decoded key; CloneNode swaps in a separate cache and rebinds that
    /// key.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ImageResourceCache _resources;
    /// <summary>
    /// Passed unchanged to the writer by every WriteContent overload.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool _flagged;
    /// <summary>
    /// When null, InitializeStream writes no transform entry and the canvas is not given a document
    /// context.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfPage4 _page;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.PointF _origin;
    /// <summary>
    /// When null, InitializeStream builds a plain translation from _origin instead of reading this
    /// matrix.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private MatrixTransform3 _layout;
    /// <summary>
    /// When set, CloneNode overwrites the clone's transform with the raw layout matrix, which drops
    /// the page-height adjustment made in InitializeStream.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal bool CopyLayoutOnClone;
    /// <summary>
    /// All three constructors follow one order: create the stream, attach the cache, then call
    /// SetBounds before InitializeStream, because InitializeStream reads _bounds for the width and
    /// height entries.
    /// </summary>
    public LayoutItem3(System.Drawing.RectangleF bounds) {
        _stream = new PdfStream2();
        _resources = new ImageResourceCache();
        _stream[StringResolver.Decode(-75517609)] = _resources;
        SetBounds(bounds);
        InitializeStream();
    }
    public LayoutItem3(System.Drawing.RectangleF bounds, PdfPage4 page) {
        _page = page;
        _stream = new PdfStream2();
        _resources = new ImageResourceCache();
        _stream[StringResolver.Decode(-75517609)] = _resources;
        SetBounds(bounds);
        InitializeStream();
        // Calling GetBuilder here creates the canvas at once so it can take the page's document
        // context.
        GetBuilder().SetDocumentContext(page.GetRootContent().GetDocumentContext());
    }
    /// <summary>
    /// Used by CloneNode; origin and layout are set before InitializeStream so the transform entry
    /// reflects them, and the canvas is left uncreated.
    /// </summary>
    internal LayoutItem3(System.Drawing.RectangleF bounds, PdfPage4 page, System.Drawing.PointF origin, MatrixTransform3 layout) {
        _page = page;
        _origin = origin;
        _layout = layout;
        _stream = new PdfStream2();
        _resources = new ImageResourceCache();
        _stream[StringResolver.Decode(-75517609)] = _resources;
        SetBounds(bounds);
        InitializeStream();
    }
    internal System.Drawing.PointF GetOrigin() {
        return _origin;
    }
    internal void SetOrigin(System.Drawing.PointF origin) {
        _origin = origin;
    }
    internal MatrixTransform3 GetLayout() {
        return _layout;
    }
    internal void SetLayout(MatrixTransform3 layout) {
        _layout = layout;
    }
    /// <summary>
    /// Width is computed as Right minus Left and height as Bottom minus Top; the transform entry is
    /// written only when a page is set.
    /// </summary>
    private void InitializeStream() {
        _stream[StringResolver.Decode(-75622443)] = new NumericValue(1);
        _stream[StringResolver.Decode(-75626353)] = new NumericValue(1);
        _stream[StringResolver.Decode(-75626337)] = new NumericValue(1);
        _stream[StringResolver.Decode(-75626324)] = new NumericValue(_bounds.Right - _bounds.Left);
        _stream[StringResolver.Decode(-75626312)] = new NumericValue(_bounds.Bottom - _bounds.Top);
        if (_page != null) {
            float[] elements;
            float offsetY;
            // Without a layout, X comes from the origin and Y is the page height modulo the
            // template height minus the origin Y. Example: page 842, template 300, origin Y 50
            // gives 842 % 300 = 242, then 242 - 50 = 192.
            if (_layout == null) {
                float pageHeight = _page.GetSize().Height;
                float templateHeight = GetBounds().Size.Height;
                float p = pageHeight % templateHeight - GetOrigin().Y;
                _stream[StringResolver.Decode(-75501347)] = new ObjectArray2(new float[]{1f, 0f, 0f, 1f, _origin.X, p});
                return;
            }
            // With a layout, the first five matrix elements are kept and only Y is rebuilt. A page
            // of 842 over a template of 300 gives OffsetY minus 242; a page of 200 under a
            // template of 300 gives 200 % 300 = 200 plus OffsetY.
            elements = _layout.GetMatrix().Elements;
            if (_page.GetSize().Height > GetBounds().Size.Height) {
                offsetY = _layout.OffsetY() - _page.GetSize().Height % GetBounds().Size.Height;
            } else {
                offsetY = _page.GetSize().Height % GetBounds().Size.Height + _layout.OffsetY();
            }
            _stream[StringResolver.Decode(-75501347)] = new ObjectArray2(new float[]{elements[0], elements[1], elements[2], elements[3], elements[4], offsetY});
        }
    }
    /// <summary>
    /// Keeps the field and the stream's rectangle entry in step; it must run before
    /// InitializeStream, which reads _bounds.
    /// </summary>
    private void SetBounds(System.Drawing.RectangleF bounds) {
        _bounds = bounds;
        _stream[StringResolver.Decode(-75622485)] = ObjectArray2.FromRectangle(_bounds);
    }
    public System.Drawing.RectangleF GetBounds() {
        return _bounds;
    }
    public System.Drawing.SizeF GetSize() {
        return _bounds.Size;
    }
    public PageCanvas GetBuilder() {
        // The canvas is sized to the bounds and given ProvideResources, so resources it registers
        // land in this item's cache; rotation is applied only on creation.
        if (_builder == null) {
            _builder = new PageCanvas(GetSize(), new PageCanvas.ContextFactory(ProvideResources), _stream);
            _builder.ApplyPageRotation();
        }
        return _builder;
    }
    internal ImageResourceCache GetChildSet() {
        return _resources;
    }
    internal bool GetFlagged() {
        return _flagged;
    }
    internal void SetFlagged(bool flagged) {
        _flagged = flagged;
    }
    private ImageResourceCache ProvideResources() {
        return GetChildSet();
    }
    public override CloneableNode CloneNode() {
        // The clone goes through the internal constructor, so it shares page, origin and layout,
        // but starts with its own stream and cache.
        LayoutItem3 a = new LayoutItem3(GetBounds(), _page, GetOrigin(), _layout);
        a._flagged = _flagged;
        if (CopyLayoutOnClone) {
            if (_layout != null && _layout.GetMatrix() != null) {
                a._stream[StringResolver.Decode(-75501347)] = new ObjectArray2(_layout.GetMatrix().Elements);
            }
        }
        // Raw content bytes are copied, then the clone gets a cache built from this one; the key
        // must be rebound because the constructor attached a different cache.
        a._stream.SetBytes(_stream.GetBytes());
        a._resources = new ImageResourceCache((PropertyBag3)_resources);
        a._stream[StringResolver.Decode(-75517609)] = a._resources;
        return a;
    }
    /// <summary>
    /// Writes a flag string and a resource name from the caller's context only when another node
    /// owns the write. When the owner is this item nothing is written and false is returned, so the
    /// item never references itself; the other overloads behave the same and ignore their extra
    /// flags.
    /// </summary>
    internal override bool WriteContent(CloneableNode owner, PdfContentWriter writer, PageCanvas.ContextFactory factory, bool first, ColorSpace3 colorSpace) {
        bool written = false;
        if ((object)owner != (object)this) {
            writer.WriteStringFlag(StringResolver.Decode(-75622437), _flagged);
            PdfName name = factory().GetOrCreateResource(this);
            writer.WriteArrayWithName(null, name, _flagged);
            written = true;
        }
        return written;
    }
    internal override bool WriteContent(CloneableNode owner, PdfContentWriter writer, PageCanvas.ContextFactory factory, bool first, ColorSpace3 colorSpace, bool second) {
        bool written = false;
        if ((object)owner != (object)this) {
            writer.WriteStringFlag(StringResolver.Decode(-75622437), _flagged);
            PdfName name = factory().GetOrCreateResource(this);
            writer.WriteArrayWithName(null, name, _flagged);
            written = true;
        }
        return written;
    }
    internal override bool WriteContent(CloneableNode owner, PdfContentWriter writer, PageCanvas.ContextFactory factory, bool first, ColorSpace3 colorSpace, bool second, bool third) {
        bool written = false;
        if ((object)owner != (object)this) {
            writer.WriteStringFlag(StringResolver.Decode(-75622437), _flagged);
            PdfName name = factory().GetOrCreateResource(this);
            writer.WriteArrayWithName(null, name, _flagged);
            written = true;
        }
        return written;
    }
    internal override bool WriteContent(CloneableNode owner, PdfContentWriter writer, PageCanvas.ContextFactory factory, bool first, ColorSpace3 colorSpace, bool second, bool third, bool fourth) {
        bool written = false;
        if ((object)owner != (object)this) {
            writer.WriteStringFlag(StringResolver.Decode(-75622437), _flagged);
            PdfName name = factory().GetOrCreateResource(this);
            writer.WriteArrayWithName(null, name, _flagged);
            written = true;
        }
        return written;
    }
    /// <summary>
    /// This overload writes nothing.
    /// </summary>
    internal override void WriteContent(PdfContentWriter writer) {
    }
    /// <summary>
    /// Returns the stream itself, so whatever the canvas has drawn is what the resource reference
    /// points to.
    /// </summary>
    PdfObject2 ISource.Provide() {
        return _stream;
    }
}
internal struct IntTriple {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int First;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Second;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Third;
    /// <summary>
    /// True only when all three fields are zero: (0,0,0) gives true, (2,2,2) fails the final check,
    /// and (0,0,1) fails the second.
    /// </summary>
    public bool IsZeroMatch() {
        if (First != Second) {
            return false;
        }
        if (Second != Third) {
            return false;
        }
        return Third == 0;
    }
}
internal sealed class ElementBuilderStep : PaddedBox {
    /// <summary>
    /// Throws on a null canvas. The style becomes the current element only when one exists;
    /// otherwise the canvas keeps its previous element before the arc is stroked with the target,
    /// bounds and offsets.
    /// </summary>
    protected override void Paint(PageCanvas canvas) {
        if (canvas == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75621639));
        }
        if (GetStyle() != null) {
            canvas.SetCurrentElement(GetStyle());
        }
        canvas.StrokeArc(ResolveTarget(), Bounds(), GetOffsetX(), GetOffsetY());
    }
}
internal sealed class MetafileRenderer4 : System.IDisposable {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.Imaging.Metafile _metafile;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private MetafileRenderer3 _renderer;
    /// <summary>
    /// Used only until a renderer exists; after that, SetTarget and GetTarget go through the
    /// renderer's source.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private EmfRecordingGraphics _target;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool _disposed;
    /// <summary>
    /// Set when the input header is neither EMF nor EMF+, which makes the EnsureEmf result this
    /// object's to dispose.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool _ownsMetafile;
    /// <summary>
    /// LoadMetafile runs first so the renderer already exists, which makes SetTarget hand the
    /// target to the renderer rather than to the field.
    /// </summary>
    public MetafileRenderer4(EmfRecordingGraphics target, System.Drawing.Imaging.Metafile metafile) {
        if (metafile == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75602672));
        }
        LoadMetafile(metafile);
        SetTarget(target);
    }
    public EmfRecordingGraphics GetTarget() {
        // The renderer's source wins; the field is returned only while the renderer has none.
        if (GetRenderer().GetSource() != null) {
            return GetRenderer().GetSource();
        }
        return _target;
    }
    public void SetTarget(EmfRecordingGraphics target) {
        if (target == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75602641));
        }
        if (GetRenderer() != null) {
            GetRenderer().SetSource(target);
            return;
        }
        _target = target;
    }
    public System.Drawing.Imaging.Metafile GetMetafile() {
        return _metafile;
    }
    public void SetMetafile(System.Drawing.Imaging.Metafile metafile) {
        LoadMetafile(metafile);
    }
    /// <summary>
    /// Both this and GetSettings forward to the renderer, so they fail if no renderer was created.
    /// </summary>
    public object GetState() {
        return GetRenderer().GetTag();
    }
    public object GetSettings() {
        return GetRenderer().GetUserData();
    }
    internal MetafileRenderer3 GetRenderer() {
        return _renderer;
    }
    public void Dispose() {
        // Calls after the first do nothing. The renderer is reset and dropped, the metafile is
        // disposed only if owned, and the reference is cleared either way.
        if (!_disposed) {
            if (_renderer != null) {
                _renderer.Reset();
                _renderer = null;
            }
            if (_ownsMetafile && _metafile != null) {
                _metafile.Dispose();
            }
            _metafile = null;
            _disposed = true;
        }
    }
    public bool TryPlay() {
        bool c = true;
        // Playback starts at (0,0) and uses the metafile's own width and height.
        System.Drawing.RectangleF p = new System.Drawing.RectangleF(0f, 0f, (float)GetMetafile().Width, (float)GetMetafile().Height);
        try {
            // The 1x1 bitmap exists only to obtain a Graphics for EnumerateMetafile; each record
            // goes to the renderer's callback, which draws on the target.
            using (System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(1, 1)) {
                using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(bitmap)) {
                    graphics.EnumerateMetafile(GetMetafile(), p.Location, GetRenderer().GetEnumerateProc());
                }
            }
        } catch (System.Exception i) {
            c = false;
            GetTarget().OnError(i);
        }
        return c;
    }
    private void LoadMetafile(System.Drawing.Imaging.Metafile metafile) {
        if (metafile == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75602626));
        }
        // Passing the instance already held does nothing, so no renderer is rebuilt.
        if ((object)_metafile != (object)metafile) {
            System.Drawing.Imaging.MetafileHeader c = metafile.GetMetafileHeader();
            if (_ownsMetafile && _metafile != null) {
                _metafile.Dispose();
            }
            _ownsMetafile = false;
            if (!c.IsEmfOrEmfPlus()) {
                _ownsMetafile = true;
            }
            _metafile = MetafileDrawing.EnsureEmf(metafile);
            // Resolution and header are read from the metafile EnsureEmf returned, so the renderer
            // is chosen from the metafile actually kept.
            System.Drawing.SizeF e = new System.Drawing.SizeF(_metafile.HorizontalResolution, _metafile.VerticalResolution);
            c = _metafile.GetMetafileHeader();
            CreateRenderer(c, e);
        }
    }
    private void CreateRenderer(System.Drawing.Imaging.MetafileHeader header, System.Drawing.SizeF resolution) {
        if (header == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75602635));
        }
        EmfRecordingGraphics target = (GetRenderer() != null && GetRenderer().GetSource() != null) ? GetRenderer().GetSource() : _target;
        // EMF+ only and dual files get an EmfPlusRenderer, while plain EMF and WMF get an
        // EmfPlaybackRenderer; each is told its type and the resolution.
        switch (header.Type) {
        case System.Drawing.Imaging.MetafileType.EmfPlusOnly:
            _renderer = new EmfPlusRenderer(System.Drawing.Imaging.MetafileType.EmfPlusOnly, resolution);
            break;
        case System.Drawing.Imaging.MetafileType.EmfPlusDual:
            _renderer = new EmfPlusRenderer(System.Drawing.Imaging.MetafileType.EmfPlusDual, resolution);
            break;
        case System.Drawing.Imaging.MetafileType.Emf:
            _renderer = new EmfPlaybackRenderer(System.Drawing.Imaging.MetafileType.Emf, resolution);
            break;
        case System.Drawing.Imaging.MetafileType.Wmf:
            _renderer = new EmfPlaybackRenderer(System.Drawing.Imaging.MetafileType.Wmf, resolution);
            break;
        case System.Drawing.Imaging.MetafileType.WmfPlaceable:
            break;
        }
        // Any known target is attached before the metafile is handed over, so the renderer has
        // both a source and a metafile before playback.
        if (target != null) {
            GetRenderer().SetSource(target);
        }
        GetRenderer().SetMetafile(GetMetafile());
    }
}
