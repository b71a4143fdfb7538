/*
 * Replays GDI+ drawing calls onto a PDF page canvas. Each public method mirrors a Graphics
 * operation in two places: it applies the operation to a private GDI+ context, which
 * BeginRecording creates on a shared 1x1 bitmap so that transforms, clips and measurements stay
 * queryable, and it writes the matching commands to the PageCanvas returned by Recorder(). Canvas
 * state is nested in two groups tracked by flags: a transform group opened by BeginTransformState,
 * and a clip group that ApplyPendingClip opens before a draw whenever stateDirty is set. Save and
 * BeginContainer pair GDI+ states with canvas depths in savedStates. Pens and brushes pass through
 * CreatePen and CreateBrush, which also write alpha values, and fonts come from registry streams
 * or keyed caches. Callers construct with a canvas, call BeginRecording before drawing, and finish
 * with ReleaseResources and then Dispose.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.Text.RegularExpressions;
using Microsoft.Win32;

internal sealed class EmfRecordingGraphics : IDisposable
{
    /// <summary>
    /// Last angle passed to DrawStringRotated or DrawStringAngle. AlignText applies alignment
    /// offsets only while this is 0, and the value stays stored after those calls return.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float rotationAngle;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PageCanvas pageCanvas;

    /// <summary>
    /// GDI+ context created by BeginRecording. Every transform, clip and measurement query goes
    /// through it, so any drawing call made before BeginRecording meets a null TargetGraphics().
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Graphics graphics;

    /// <summary>
    /// Page matrix built by SetPageTransform and written once by BeginRecording when
    /// isTransformEnabled is set. Gradient brushes fold it into their matrix only when
    /// pageTransformApplied shows it was actually written.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private MatrixTransform3 pageTransform;

    /// <summary>
    /// Set whenever clip or transform state changes. ApplyPendingClip checks it before each draw
    /// and clears it after rebuilding the clip group, so the clip is re-emitted at most once per
    /// change.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool stateDirty;

    /// <summary>
    /// Both converters are created lazily from the GDI+ context. PageUnit uses them to turn one
    /// page unit into pixels on each axis.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DpiConverter horizontalConverter;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DpiConverter verticalConverter;

    /// <summary>
    /// Canvas state pushed by BeginRecording. ReleaseResources restores to it, so everything pushed
    /// after it is unwound in one step.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RenderContext initialState;

    /// <summary>
    /// When above zero, bitmaps are resampled to this DPI by ResampleImage before drawing. At zero
    /// the source bitmap is kept and imageQuality is applied instead.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int imageResolution;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool isSuspended;

    /// <summary>
    /// Set by RestoreState because the canvas restore has already removed the open transform group.
    /// BeginTransformState then skips its pop once and clears the flag, and CloseTransformState
    /// also skips its fallback pop while it is set.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool stateRestored;

    /// <summary>
    /// Set only by the quality and resolution constructors. In formatted DrawString it blocks the
    /// right-to-left font path, and in DrawStringRotated it disables the paragraph before a point
    /// draw.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool isDualMode;

    /// <summary>
    /// When true, GetFont always embeds the font.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool isPrimaryPass;

    /// <summary>
    /// Passed to every PdfFont2 built here and to nested metafiles; GetFont also forces embedding
    /// while it is set.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool isVerticalText;

    /// <summary>
    /// Font of the last formatted DrawString. ApplyClip reads it to widen the clip for italic text
    /// in two specific font families.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Font currentFont;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool useAdjustedWidth;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool isTranslated;

    /// <summary>
    /// Last matrix given to MultiplyTransform2. CloseTransformState checks its linear part together
    /// with isTranslated to decide whether to pop the transform group.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Matrix lastMultipliedMatrix;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfBlendMode blendMode;

    /// <summary>
    /// True only while DrawLinesWithFlag runs. DrawLines then adds one extra segment from the last
    /// point back to the first.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool closeFigure;

    /// <summary>
    /// When set, FitsOnPage checks text and images against the page height and the drawing methods
    /// skip anything that overflows the page bottom.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool clipToBounds;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private object activeObject;

    /// <summary>
    /// Rectangle from the last SetClipRect. BuildClipPath reads it once so it can clip to the exact
    /// rectangle instead of the region bounds, then resets it. SetClipRegion also clears it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RectangleF pendingClipRect;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool pendingTextMove;

    /// <summary>
    /// Record types set from outside while a metafile is replayed. Formatted DrawString,
    /// MultiplyTransform2, RestoreState and ApplyPendingClip change their behavior for particular
    /// record kinds.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal EmfPlusRecordType previousRecordType;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal EmfPlusRecordType currentRecordType;

    /// <summary>
    /// Kept from SetClipRect until ResetClip3 or a formatted DrawString clears it. While every
    /// field is nonzero, formatted text is drawn into its layout only if this clip is at least half
    /// as wide as the layout.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RectangleF lastClipRect;

    /// <summary>
    /// Sizes for custom arrow caps. DrawLineCap draws a custom cap only while primaryScale is
    /// nonzero and then resets the values, so each set of metrics serves a single cap.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal LayoutMetrics2 customCapMetrics;

    /// <summary>
    /// Set by IntersectClip3 and consumed by the next formatted DrawString that has to shrink its
    /// text. While set, that call skips the zoom if the current record is EmfIntersectClipRect.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool clipIntersected;

    /// <summary>
    /// When useGradientPath is set and the brush converts to a GradientBrush2, FillRectangles fills
    /// this path instead of its rectangles and then clears the flag.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal GraphicsPath gradientPath;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool useGradientPath;

    /// <summary>
    /// Set for each formatted DrawString from the paragraph direction. GetFont forces embedding
    /// while it is true.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool isRightToLeft;

    /// <summary>
    /// Shared document whose registries hold cached images under EncodeImage keys and cached fonts
    /// under GetFontKey keys. When it is null, fonts use the instance's own fontCache instead.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal PdfDocument2 imageCache;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool useImageCache;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private SizeF textOffset;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool usesEmbeddedFont;

    /// <summary>
    /// Geometry of the shape being filled, recorded before ConvertBrush so that gradient brushes
    /// can size and place themselves. CreateBrush and the three-argument CreatePen clear both
    /// fields, so they only ever describe the current call.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RectangleF shapeBounds;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private GraphicsPath shapePath;

    /// <summary>
    /// True once BuildClipPath has produced a real clip. Linear gradients then keep their own
    /// rectangle and, when no page transform was applied, recompute their horizontal offset from
    /// the clip width.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool clipPathActive;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool pageTransformApplied;

    /// <summary>
    /// DrawArrowCap fills the cap when outlineMode is 1 and strokes it otherwise. The cap points
    /// are scaled by the pen width times outlineScaler.Offset.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal int outlineMode;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal Counters outlineScaler;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal PointF currentPoint;

    /// <summary>
    /// In DrawStringRotated at -90 degrees, also moves the start point vertically by the same half
    /// measure that is applied to X.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool adjustVertically;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool isPathMode;

    /// <summary>
    /// Optional registry holding font streams keyed by the lowercased form of the font name joined
    /// by an underscore to GetStyleName, plus private font families. GetFont prefers a stream from
    /// here over any cache.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private FontRegistry2 fontResources;

    /// <summary>
    /// Transform captured after the last PageUnit call. ApplyPendingClip does not rewrite the
    /// transform when the current one equals it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Matrix unitTransform;

    /// <summary>
    /// With this set, MultiplyTransform2 pops two canvas states during a Save record, and
    /// ApplyPendingClip pops and rewrites the transform while the current transform still equals
    /// appliedTransform.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool restoreOnTransform;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Matrix appliedTransform;

    /// <summary>
    /// transformPushed marks that ApplyPendingClip wrote a transform. A later Restore record turns
    /// it into restorePending, which makes ApplyPendingClip pop and rewrite the transform again for
    /// shape fills.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool transformPushed;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool restorePending;

    /// <summary>
    /// A rectangle whose width equals this value is drawn with the canvas IsRotatedText flag forced
    /// on, for that rectangle only.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int defaultWidth;

    /// <summary>
    /// Forces font embedding in GetFont. The value is also passed to paragraphs through SetBold and
    /// to nested metafiles.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool forceNonNativeText;

    /// <summary>
    /// During DrawLines, BuildClipPath moves the clip rectangle to clipOrigin, which comes from the
    /// last SetClipRegion bounds, when the bounds lie right of or below it. DrawLines clears
    /// clipOrigin when it finishes.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool drawingLines;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PointF clipOrigin;

    /// <summary>
    /// False while a clip group pushed by ApplyPendingClip is open; CloseClipState pops that group.
    /// It starts true because no group exists yet.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool clipStateClosed = true;

    /// <summary>
    /// Maps each GraphicsState or GraphicsContainer to the canvas state pushed with it, so
    /// RestoreState and EndContainer2 can return the canvas to the same depth.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Hashtable savedStates = new Hashtable();

    /// <summary>
    /// False while a transform group pushed by BeginTransformState is open. CloseTransformState
    /// pops it before Save and BeginContainer so that saved depths stay balanced.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool transformStateClosed = true;

    /// <summary>
    /// Quality passed to FrameImage.SetQuality for bitmaps that are not resampled.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private long imageQuality = 100L;

    /// <summary>
    /// With UseAdjustedWidth set, ConvertPen, ConvertBrush and DrawLines write scaleX, scaleY and
    /// BlendMode instead of the pen or brush alpha. SRCPAINT image drawing always uses scaleX and
    /// scaleY.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float scaleX = 1f;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float scaleY = 1f;

    /// <summary>
    /// Key of the last image looked up by IsImageCached. DrawImageParallelogram reads or adds the
    /// cache entry under this key immediately after the lookup.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string imageKey = "tagOrigPNG";

    /// <summary>
    /// Lets BeginRecording skip writing the page transform.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool isTransformEnabled = true;

    /// <summary>
    /// Per-instance font cache, used when no imageCache document is set. Keys come from GetFontKey,
    /// and Dispose clears the cache.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Dictionary<string, PdfFont2> fontCache = new Dictionary<string, PdfFont2>();

    /// <summary>
    /// All other constructors chain here, so every instance starts with a non-null canvas.
    /// </summary>
    public EmfRecordingGraphics(PageCanvas canvas)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException("objRenderer");
        }

        this.pageCanvas = canvas;
    }

    /// <summary>
    /// Sets up page-bounded rendering. It sets clipToBounds and installs an empty ValueCollection2
    /// as the active object, which FitsOnPage fills with the vertical spans of drawn text. The
    /// origin argument is not stored.
    /// </summary>
    internal EmfRecordingGraphics(PageCanvas canvas, PointF origin, bool clip) : this(canvas)
    {
        this.clipToBounds = clip;
        this.ActiveObject(new ValueCollection2());
    }

    /// <summary>
    /// Dual-mode constructor. imageQuality replaces the default of 100 for bitmaps drawn without
    /// resampling.
    /// </summary>
    public EmfRecordingGraphics(PageCanvas canvas, long quality, bool dualMode) : this(canvas)
    {
        this.imageQuality = quality;
        this.isDualMode = dualMode;
    }

    /// <summary>
    /// Dual-mode constructor. A positive resolution makes DrawImage and DrawImageParallelogram
    /// resample bitmaps to that DPI.
    /// </summary>
    public EmfRecordingGraphics(PageCanvas canvas, int resolution, bool dualMode) : this(canvas)
    {
        this.imageResolution = resolution;
        this.isDualMode = dualMode;
    }

    /// <summary>
    /// Single 1x1 bitmap that all instances share as the backing image of their GDI+ context.
    /// BeginRecording locks on it because every instance calls Graphics.FromImage on this same
    /// image.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private static Image sharedImage = new Bitmap(1, 1);

    internal bool ForceNonNativeText()
    {
        return this.forceNonNativeText;
    }

    internal void ForceNonNativeText(bool value)
    {
        this.forceNonNativeText = value;
    }

    internal FontRegistry2 FontResources()
    {
        return this.fontResources;
    }

    /// <summary>
    /// A null registry is ignored, so an existing registry is kept.
    /// </summary>
    internal void FontResources(FontRegistry2 registry)
    {
        if (registry != null)
        {
            this.fontResources = registry;
        }
    }

    private Font CurrentFont()
    {
        return this.currentFont;
    }

    private void CurrentFont(Font font)
    {
        this.currentFont = font;
    }

    internal bool UseAdjustedWidth()
    {
        return this.useAdjustedWidth;
    }

    internal void UseAdjustedWidth(bool value)
    {
        this.useAdjustedWidth = value;
    }

    internal float ScaleX()
    {
        return this.scaleX;
    }

    internal void ScaleX(float value)
    {
        this.scaleX = value;
    }

    internal float ScaleY()
    {
        return this.scaleY;
    }

    internal void ScaleY(float value)
    {
        this.scaleY = value;
    }

    internal PdfBlendMode BlendMode()
    {
        return this.blendMode;
    }

    internal void BlendMode(PdfBlendMode value)
    {
        this.blendMode = value;
    }

    internal bool UseImageCache()
    {
        return this.useImageCache;
    }

    internal void UseImageCache(bool value)
    {
        this.useImageCache = value;
    }

    internal PdfDocument2 ImageCache()
    {
        return this.imageCache;
    }

    internal void ImageCache(PdfDocument2 document)
    {
        this.imageCache = document;
    }

    public PageCanvas Recorder()
    {
        return this.pageCanvas;
    }

    public Graphics TargetGraphics()
    {
        return this.graphics;
    }

    private RectangleF EmptyBounds()
    {
        return RectangleF.Empty;
    }

    public Matrix CurrentTransform()
    {
        return this.TargetGraphics().Transform;
    }

    /// <summary>
    /// Replaces the whole transform. Any open clip group is closed first, since it sits inside the
    /// old transform group. GDI+ is updated before the canvas so later clip and gradient math sees
    /// the new matrix. A fresh transform group is then opened and the matrix is written wrapped by
    /// ToPdfTransform with the current page scale.
    /// </summary>
    public void SetTransform(Matrix matrix)
    {
        this.CloseClipState();
        this.TargetGraphics().Transform = matrix;
        var transform = EmfRecordingGraphics.ToPdfTransform(matrix, this.PageScale());
        this.Recorder().WriteTextRaw("WLPP");
        this.BeginTransformState();
        this.Recorder().WriteTextMatrix(transform);
    }

    public float PageScale()
    {
        return this.TargetGraphics().PageScale;
    }

    /// <summary>
    /// Stores the scale on GDI+ and applies it uniformly on the canvas inside a fresh transform
    /// group; for example, a scale of 2 doubles both axes.
    /// </summary>
    public void PageScale(float scale)
    {
        this.TargetGraphics().PageScale = scale;
        this.Recorder().WriteTextRaw("WSPS");
        this.BeginTransformState();
        this.Recorder().ApplyScale(scale, scale);
    }

    public GraphicsUnit PageUnit()
    {
        return this.TargetGraphics().PageUnit;
    }

    /// <summary>
    /// Converts one unit of the new page unit into pixels on each axis with the DpiConverters, then
    /// prepends that scale on both GDI+ and the canvas; Display keeps a factor of 1. For Inch, the
    /// factor is the converter's pixels per inch on each axis. The resulting transform is kept in
    /// unitTransform so ApplyPendingClip can recognise a unit-only transform.
    /// </summary>
    public void PageUnit(GraphicsUnit unit)
    {
        this.TargetGraphics().PageUnit = unit;
        var horizontalScale = 1f;
        var verticalScale = 1f;
        if (unit != GraphicsUnit.Display)
        {
            horizontalScale = this.HorizontalConverter().Convert(horizontalScale, this.ToMeasureUnit(unit), MeasureUnit2.Pixel);
            verticalScale = this.VerticalConverter().Convert(verticalScale, this.ToMeasureUnit(unit), MeasureUnit2.Pixel);
        }
        this.Recorder().WriteTextRaw("WSUT");
        this.TargetGraphics().ScaleTransform(horizontalScale, verticalScale, MatrixOrder.Prepend);
        this.Recorder().ApplyScale(horizontalScale, verticalScale);
        this.unitTransform = this.TargetGraphics().Transform;
    }

    /// <summary>
    /// Created on first use from the GDI+ context, so that first use must come after
    /// BeginRecording.
    /// </summary>
    private DpiConverter HorizontalConverter()
    {
        if (this.horizontalConverter == null)
        {
            this.horizontalConverter = new DpiConverter(this.TargetGraphics());
        }
        return this.horizontalConverter;
    }

    private DpiConverter VerticalConverter()
    {
        if (this.verticalConverter == null)
        {
            this.verticalConverter = new DpiConverter(this.TargetGraphics());
        }
        return this.verticalConverter;
    }

    public bool IsSuspended()
    {
        return this.isSuspended;
    }

    public void IsSuspended(bool value)
    {
        this.isSuspended = value;
    }

    internal bool IsDualMode()
    {
        return this.isDualMode;
    }

    internal bool IsPrimaryPass()
    {
        return this.isPrimaryPass;
    }

    internal void IsPrimaryPass(bool value)
    {
        this.isPrimaryPass = value;
    }

    internal bool IsVerticalText()
    {
        return this.isVerticalText;
    }

    internal void IsVerticalText(bool value)
    {
        this.isVerticalText = value;
    }

    /// <summary>
    /// Returns null unless the active object is a ValueCollection2, as set by the clipping
    /// constructor.
    /// </summary>
    private ValueCollection2 Spans()
    {
        return this.ActiveObject() as ValueCollection2;
    }

    internal object ActiveObject()
    {
        return this.activeObject;
    }

    internal void ActiveObject(object value)
    {
        if (this.activeObject != value)
        {
            this.activeObject = value;
        }
    }

    private RectangleF ClipRectangle()
    {
        return this.pendingClipRect;
    }

    private void ClipRectangle(RectangleF rect)
    {
        this.pendingClipRect = rect;
    }

    internal bool StateDirty()
    {
        return this.stateDirty;
    }

    internal void StateDirty(bool value)
    {
        this.stateDirty = value;
    }

    internal int DefaultWidth()
    {
        return this.defaultWidth;
    }

    internal void DefaultWidth(int value)
    {
        this.defaultWidth = value;
    }

    /// <summary>
    /// Closes both open groups first so the pushed canvas state sits at a clean depth. It then
    /// pairs that canvas state with the GDI+ container in savedStates for EndContainer2.
    /// transformStateClosed is forced true so the next transform opens a new group inside the
    /// container.
    /// </summary>
    public GraphicsContainer BeginContainer2()
    {
        this.CloseClipState();
        this.CloseTransformState();
        this.Recorder().WriteTextRaw("BCNT");
        var state = this.Recorder().PushState();
        var graphicsContainer = this.TargetGraphics().BeginContainer();
        this.savedStates[graphicsContainer] = state;
        this.transformStateClosed = true;
        return graphicsContainer;
    }

    /// <summary>
    /// Same pairing as BeginContainer2, except that the GDI+ container maps srcRect onto destRect
    /// in the given unit. No matrix is written to the canvas here, so that mapping reaches the
    /// canvas only through a later transform call.
    /// </summary>
    public GraphicsContainer BeginContainer3(RectangleF destRect, RectangleF srcRect, GraphicsUnit unit)
    {
        this.CloseClipState();
        this.CloseTransformState();
        this.Recorder().WriteTextRaw("BCNT");
        var state = this.Recorder().PushState();
        var graphicsContainer = this.TargetGraphics().BeginContainer(destRect, srcRect, unit);
        this.savedStates[graphicsContainer] = state;
        return graphicsContainer;
    }

    /// <summary>
    /// Clears the GDI+ surface, then paints the current clip bounds with the color through
    /// FillRectangles, so the fill goes through the normal clip and brush conversion.
    /// </summary>
    public void Clear11(Color color)
    {
        this.TargetGraphics().Clear(color);
        using (Brush fillBrush = new SolidBrush(color))
        {
            var rects = new[] { this.TargetGraphics().ClipBounds };
            this.FillRectangles(fillBrush, rects);
        }
    }

    /// <summary>
    /// ApplyPendingClip runs before ConvertPen because it may pop the previous clip group. Alpha
    /// values written by ConvertPen before that pop would be discarded with the group. The other
    /// drawing methods follow the same order.
    /// </summary>
    public void DrawArc(Pen pen, RectangleF rect, float startAngle, float sweepAngle)
    {
        if (pen == null)
        {
            throw new ArgumentNullException("pen");
        }
        this.ApplyPendingClip();
        var pdfPen = this.ConvertPen(pen);
        this.Recorder().StrokeArc(pdfPen, rect, startAngle, sweepAngle);
    }

    /// <summary>
    /// Consumes a start point followed by groups of three points: two control points and an end
    /// point, where each end point starts the next curve. With 7 points this draws p0 to p3 and p3
    /// to p6. With 8 points, the last point has no complete group and is not drawn.
    /// </summary>
    public void DrawBeziers(Pen pen, PointF[] points)
    {
        if (pen == null)
        {
            throw new ArgumentNullException("pen");
        }
        if (points == null)
        {
            throw new ArgumentNullException("points");
        }
        if (points.Length < 4)
        {
            throw new ArgumentException("Arc requires two end points and start point.", "points");
        }
        this.ApplyPendingClip();
        var pdfPen = this.ConvertPen(pen);
        var segmentLength = 3;
        var index = 0;
        var start = points[index];
        index++;
        while (index + segmentLength <= points.Length)
        {
            var control1 = points[index];
            index++;
            var control2 = points[index];
            index++;
            var end = points[index];
            index++;
            this.Recorder().StrokeBezier(pdfPen, start, control1, control2, end);
            start = end;
        }
    }

    public void DrawClosedCurve(Pen pen, PointF[] points, float tension, FillMode2 fillMode)
    {
        if (pen == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603410));
        }
        this.ApplyPendingClip();
        var pdfPen = this.ConvertPen(pen);
        using (var graphicsPath = new GraphicsPath())
        {
            graphicsPath.AddClosedCurve(points, tension);
            var bezierPath = new BezierPath(graphicsPath.PathPoints, graphicsPath.PathTypes);
            bezierPath.SetLineStyle(fillMode);
            this.Recorder().StrokePath(pdfPen, bezierPath);
        }
    }

    /// <summary>
    /// Straight runs go through AddLines so that collinear points are not bent into a curve; all
    /// other runs use AddCurve with the tension. DrawPath then handles the clip and pen conversion,
    /// and arrow caps are added at the end of the points when capPoints is not null.
    /// </summary>
    public void DrawCurve(Pen pen, PointF[] points, PointF[] capPoints, int offset, int segments, float tension)
    {
        var graphicsPath = new GraphicsPath();
        if (!this.IsStraightLine(points))
        {
            graphicsPath.AddCurve(points, tension);
        }
        else
        {
            graphicsPath.AddLines(points);
        }
        this.DrawPath(pen, graphicsPath);
        this.DrawArrowCap(pen, points, capPoints, false);
    }

    public void DrawRectangle(Pen pen, RectangleF rect)
    {
        if (pen == null)
        {
            throw new ArgumentNullException("pen");
        }
        this.ApplyPendingClip();
        var pdfPen = this.ConvertPen(pen);
        this.Recorder().StrokeEllipse(pdfPen, rect);
    }

    /// <summary>
    /// Skips the draw when clipToBounds finds the rectangle below the page. Metafile images receive
    /// the font registry and the non-native text flag so nested text renders like the outer text.
    /// Bitmaps are resampled when imageResolution is set, falling back to the unresampled image if
    /// ResampleImage returns null; otherwise the quality setting is applied to the FrameImage
    /// source.
    /// </summary>
    public void DrawImage(Image image, RectangleF destRect, RectangleF srcRect, GraphicsUnit unit)
    {
        if (image == null)
        {
            throw new ArgumentNullException("image");
        }
        if (this.clipToBounds && !this.FitsOnPage(destRect, true))
        {
            return;
        }
        this.ApplyPendingClip();
        var source = ImageSource2.Create(image);
        if (source is MetafileDrawing)
        {
            (source as MetafileDrawing).atjk(this.FontResources());
            (source as MetafileDrawing).atjk(this.ForceNonNativeText());
        }
        if (image is Bitmap)
        {
            if (this.imageResolution > 0)
            {
                var resampled = this.ResampleImage(this.imageResolution, image);
                if (resampled != null)
                {
                    this.Recorder().DrawImageRect(new FrameImage(resampled), destRect);
                    return;
                }
                this.Recorder().DrawImageRect(new FrameImage(image), destRect);
                return;
            }
            (source as FrameImage).SetQuality(this.imageQuality);
            this.Recorder().DrawImageRect(source, destRect);
            return;
        }
        this.Recorder().DrawImageRect(source, destRect);
    }

    /// <summary>
    /// Reduces the three destination points to an axis-aligned rectangle. Left is the smaller X of
    /// the first and third points, top is the first point's Y, width runs from the first to the
    /// second point, and height from the first to the third. For points (10,20), (110,20) and
    /// (10,70) the rectangle is (10, 20, 100, 50).
    /// </summary>
    public void DrawImageParallelogram(Image image, PointF[] points, RectangleF srcRect, GraphicsUnit unit)
    {
        if (image == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75602993));
        }
        if (points.Length < 0 || points.Length > 3)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75602982), points, StringResolver.Decode(-75602991));
        }
        var left = Math.Min(points[0].X, points[2].X);
        var top = points[0].Y;
        var width = points[1].X - points[0].X;
        var height = points[2].Y - points[0].Y;
        var destRect = new RectangleF(left, top, width, height);
        if (this.clipToBounds && !this.FitsOnPage(destRect, true))
        {
            return;
        }
        this.ApplyPendingClip();
        ImageSource2 source = null;
        var isMetafile = false;
        if (image is Metafile)
        {
            isMetafile = true;
        }
        // Resampling happens before the cache lookup, so the cache key is computed from the
        // resampled image.
        if (image is Bitmap && this.imageResolution > 0)
        {
            image = this.ResampleImage(this.imageResolution, image);
        }
        // Non-metafile images are looked up in the shared document by their EncodeImage key. A hit
        // reuses the stored source and sets the canvas aoma flag; a miss stores the new source
        // under the same key for later calls.
        if (this.UseImageCache() && this.ImageCache() != null && !isMetafile)
        {
            if (this.IsImageCached(image))
            {
                source = this.ImageCache().GetFontRegistry()[this.imageKey];
                this.Recorder().aoma = true;
            }
            else
            {
                source = ImageSource2.Create(image);
                this.ImageCache().GetFontRegistry().Add(this.imageKey, source);
            }
        }
        else
        {
            source = ImageSource2.Create(image);
        }
        if (image is Bitmap)
        {
            if (this.imageResolution > 0)
            {
                this.Recorder().DrawImageRect(source, destRect);
                return;
            }
            (source as FrameImage).SetQuality(this.imageQuality);
            if (this.Recorder().GetDocumentContext() == null)
            {
                this.Recorder().ResourceBase = this.ImageCache();
            }
            this.Recorder().DrawImageRect(source, destRect);
            return;
        }
        // When the canvas has no document context, the shared document becomes its ResourceBase
        // before drawing, in both the bitmap and metafile branches.
        if (this.Recorder().GetDocumentContext() == null)
        {
            this.Recorder().ResourceBase = this.ImageCache();
        }
        // Anything that is not a Bitmap is treated as a MetafileDrawing here. It is marked
        // prepared and given the vertical-text flag, the font registry and the non-native text
        // flag before it is drawn.
        var metafile = source as MetafileDrawing;
        metafile.isPrepared = true;
        metafile.atjx(this.isVerticalText);
        metafile.atjk(this.FontResources());
        metafile.atjk(this.ForceNonNativeText());
        this.Recorder().DrawImageRect(metafile, destRect);
    }

    /// <summary>
    /// Stores the key in imageKey as a side effect. DrawImageParallelogram relies on that field for
    /// its next read or add.
    /// </summary>
    private bool IsImageCached(Image image)
    {
        this.imageKey = this.ImageCache().EncodeImage(image);
        return this.ImageCache().GetFontRegistry().ContainsKey(this.imageKey);
    }

    /// <summary>
    /// Sets the DPI on the bitmap itself, re-encodes it into a memory stream and loads a new image
    /// from that stream. JPEG and GIF sources are both written as JPEG; PNG, BMP and in-memory
    /// bitmaps keep their format. Any other format writes nothing, so the stream stays empty and
    /// the same bitmap is returned with only its resolution changed. Callers check for Bitmap
    /// first, because the cast result is used without a null check.
    /// </summary>
    private Image ResampleImage(int resolution, Image image)
    {
        var bitmap = image as Bitmap;
        bitmap.SetResolution(resolution, resolution);
        Stream stream = new MemoryStream();
        var format = image.RawFormat;
        if (format.Equals(ImageFormat.Jpeg) || format.Equals(ImageFormat.Gif))
        {
            bitmap.Save(stream, ImageFormat.Jpeg);
        }
        else if (format.Equals(ImageFormat.Png))
        {
            bitmap.Save(stream, ImageFormat.Png);
        }
        else if (format.Equals(ImageFormat.Bmp))
        {
            bitmap.Save(stream, ImageFormat.Bmp);
        }
        else if (format.Equals(ImageFormat.MemoryBmp))
        {
            bitmap.Save(stream, ImageFormat.MemoryBmp);
        }
        if (stream.Length > 0L)
        {
            return Image.FromStream(stream);
        }
        return bitmap;
    }

    /// <summary>
    /// Maps a raster operation code to a canvas drawing. Each variant draws inside its own pushed
    /// state so the values written for it do not leak into later drawing. The brush is converted up
    /// front even for image-only operations. A null brush matches none of CreateBrush's type checks
    /// and throws ArgumentException, so a brush is always required.
    /// </summary>
    public void DrawImageRop(Image image, Brush brush, RectangleF destRect, RectangleF srcRect, uint rop)
    {
        this.Recorder().WriteTextRaw("BFLB");
        this.ApplyPendingClip();
        this.ConvertBrush(brush);
        FrameImage frame = null;
        if (image != null)
        {
            frame = (FrameImage)ImageSource2.Create(image);
            frame.SetQuality(this.imageQuality);
        }
        var operation = (RasterOperation)rop;
        switch (operation)
        {
            // SRCINVERT draws the image after passing 0.1 to WriteFontSize. Without an image, it
            // draws nothing.
            case RasterOperation.SRCINVERT:
                if (image == null)
                {
                    return;
                }
                this.Recorder().PushState();
                this.Recorder().WriteFontSize(0.1f);
                this.Recorder().DrawImageRect(frame, destRect);
                this.Recorder().PopState();
                return;
            // SRCAND and PSDPXAX draw the image with the Multiply blend mode, passing 1.1 for both
            // style values.
            case RasterOperation.SRCAND:
            case RasterOperation.PSDPXAX:
                if (image == null)
                {
                    return;
                }
                this.Recorder().PushState();
                this.Recorder().WriteTextWithStyle(1.1f, 1.1f, PdfBlendMode.Multiply);
                this.Recorder().DrawImageRect(frame, destRect);
                this.Recorder().PopState();
                return;
            // SRCANDDST fills the destination with the brush instead of drawing the image, passing
            // 0.1 to WriteFontSize.
            case RasterOperation.SRCANDDST:
                var dstBrush = this.ConvertBrush(brush);
                this.Recorder().PushState();
                this.Recorder().WriteFontSize(0.1f);
                this.Recorder().FillRectangle(dstBrush, destRect);
                this.Recorder().PopState();
                return;
            // SRCCOPY is a plain image draw through DrawImage, which also applies resampling and
            // the clipToBounds check.
            case RasterOperation.SRCCOPY:
                if (image == null)
                {
                    return;
                }
                this.DrawImage(image, destRect, srcRect, GraphicsUnit.Pixel);
                return;
            // PATCOPY fills the destination with the brush only, through the normal FillRectangles
            // path.
            case RasterOperation.PATCOPY:
                this.FillRectangles(brush, new[] { destRect });
                return;
            // Black pixels are made transparent on a copy of the image. The copy is re-encoded as
            // PNG so that transparency is kept, and it is drawn with the Lighten blend using
            // scaleX and scaleY.
            case RasterOperation.SRCPAINT:
                if (image == null)
                {
                    return;
                }
                this.Recorder().PushState();
                var bitmap = new Bitmap(image);
                bitmap.MakeTransparent(Color.Black);
                var memoryStream = new MemoryStream();
                bitmap.Save(memoryStream, ImageFormat.Png);
                bitmap.Dispose();
                var source = ImageSource2.LoadFromStream(memoryStream);
                memoryStream.Dispose();
                this.Recorder().WriteTextWithStyle(this.ScaleX(), this.ScaleY(), PdfBlendMode.Lighten);
                this.Recorder().DrawImageRect(source, destRect);
                this.Recorder().PopState();
                return;
        }
        // Any other operation draws the image after passing 1 to WriteFontSize. Without an image,
        // it fills the destination with the brush after passing 0.5.
        if (image != null)
        {
            this.Recorder().PushState();
            this.Recorder().WriteFontSize(1f);
            this.Recorder().DrawImageRect(frame, destRect);
            this.Recorder().PopState();
            return;
        }
        var fill = this.ConvertBrush(brush);
        this.Recorder().PushState();
        this.Recorder().WriteFontSize(0.5f);
        this.Recorder().FillRectangle(fill, destRect);
        this.Recorder().PopState();
    }

    /// <summary>
    /// Sets closeFigure only for the duration of one DrawLines call, so other callers never get a
    /// closing segment.
    /// </summary>
    internal void DrawLinesWithFlag(Pen pen, PointF[] points, bool close)
    {
        this.closeFigure = close;
        this.DrawLines(pen, points);
        this.closeFigure = false;
    }

    /// <summary>
    /// Strokes each consecutive pair of points as a separate segment, or draws a compound pen as
    /// parallel bands, then adds caps at both ends. drawingLines is set for the duration of the
    /// call so that BuildClipPath uses clipOrigin.
    /// </summary>
    public void DrawLines(Pen pen, PointF[] points)
    {
        this.drawingLines = true;
        if (pen == null)
        {
            throw new ArgumentNullException("pen");
        }
        if (points == null)
        {
            throw new ArgumentNullException("points");
        }
        var count = points.Length;
        if (count < 2)
        {
            throw new ArgumentException("Points less than 2.", "points");
        }
        this.ApplyPendingClip();
        var vertical = false;
        // A compound pen whose first two points share the same X is treated as vertical, so its
        // bands are offset along X instead of Y.
        if (points.Length > 1 && pen.CompoundArray.Length != 0 && points[0].X == points[1].X)
        {
            vertical = true;
        }
        float alpha;
        // A pen with zero alpha is replaced by a white pen and no alpha is written. Otherwise the
        // pen alpha, or scaleX and scaleY when UseAdjustedWidth is set, is written before the
        // segments are drawn.
        var pdfPen = this.CreatePen(pen, out alpha);
        if (alpha == 0f)
        {
            pdfPen = new Pen2(ColorBrushCache.GetWhite());
        }
        else if (this.UseAdjustedWidth())
        {
            this.Recorder().WriteTextWithStyle(this.ScaleX(), this.ScaleY(), this.BlendMode());
        }
        else
        {
            this.Recorder().WriteTextWithStyle(alpha, alpha, PdfBlendMode.Normal);
        }
        var point = points[0];
        if (pen.CompoundArray.Length != 0)
        {
            this.DrawCompoundLine(pen, points, vertical, pdfPen);
        }
        else
        {
            for (var i = 1; i < count; i++)
            {
                var next = points[i];
                this.Recorder().DrawLine(pdfPen, point, next);
                point = next;
            }
        }
        if (this.closeFigure)
        {
            this.Recorder().DrawLine(pdfPen, points[count - 1], points[0]);
        }
        // Caps are filled with the pen's brush, or with a solid color built from the pen color
        // when the pen has no brush, and they are sized by half the GDI+ pen width. The end cap
        // uses the last two points and the start cap the first two. Count is at least 2 here, so
        // both caps are always attempted.
        var capBrush = this.GetPenBrush(pdfPen);
        var halfWidth = pen.Width / 2f;
        var cap = pen.EndCap;
        if (count > 1 || cap == LineCap.Round)
        {
            this.DrawLineCap(cap, points, count - 2, count - 1, halfWidth, capBrush);
        }
        cap = pen.StartCap;
        if (count > 1 || cap == LineCap.Round)
        {
            this.DrawLineCap(cap, points, 0, 1, halfWidth, capBrush);
        }
        this.drawingLines = false;
        this.clipOrigin = PointF.Empty;
    }

    /// <summary>
    /// Draws one band per pair of CompoundArray entries, using only the first two points. Each band
    /// is as wide as its fraction span times the pen width. The offset then grows by the gap to the
    /// next band plus the current band's width. For entries 0, 0.25, 0.75, 1 and width 8, the first
    /// band is 2 wide at offset 0 and the second is 2 wide at offset 6.
    /// </summary>
    private void DrawCompoundLine(Pen pen, PointF[] points, bool vertical, Pen2 pdfPen)
    {
        var offset = 0f;
        for (var i = 0; i < pen.CompoundArray.Length; i += 2)
        {
            var width = pen.Width;
            pdfPen.DashScale((pen.CompoundArray[i + 1] - pen.CompoundArray[i]) * width);
            if (!vertical)
            {
                this.Recorder().DrawLineSegment(pdfPen, points[0].X, points[0].Y + offset, points[1].X, points[1].Y + offset);
            }
            else
            {
                this.Recorder().DrawLineSegment(pdfPen, points[0].X + offset, points[0].Y, points[1].X + offset, points[1].Y);
            }
            if (i + 1 < pen.CompoundArray.Length - 1)
            {
                offset += (pen.CompoundArray[i + 2] - pen.CompoundArray[i + 1]) * width + pdfPen.DashScale();
            }
        }
    }

    /// <summary>
    /// Copies color, dash settings, cap and join mappings, miter limit and width into a canvas pen,
    /// and returns the alpha to write. Reading the color can throw ArgumentException; the pen then
    /// uses Color.Empty and alpha 0. If the GDI+ pen has a brush, that brush replaces the color
    /// unless it converts to a solid style with alpha byte 0, and the brush alpha is returned
    /// instead.
    /// </summary>
    private Pen2 CreatePen(Pen pen, out float alpha)
    {
        Pen2 pdfPen;
        try
        {
            pdfPen = new Pen2(pen.Color);
        }
        catch (ArgumentException)
        {
            pdfPen = new Pen2(Color.Empty);
        }
        pdfPen.DashStyle(EmfRecordingGraphics.ToDashStyle(pen.DashStyle));
        if (pdfPen.DashStyle() != DashKind.Solid)
        {
            pdfPen.Width(pen.DashOffset);
            pdfPen.DashPattern(pen.DashPattern);
        }
        pdfPen.StartCap(EmfRecordingGraphics.ToCapStyle(pen.StartCap));
        pdfPen.StartCap(EmfRecordingGraphics.ToCapStyle(pen.EndCap));
        pdfPen.EndCap(EmfRecordingGraphics.ToJoinStyle(pen.LineJoin));
        pdfPen.MiterLimit(pen.MiterLimit);
        pdfPen.DashScale(pen.Width);
        try
        {
            alpha = pen.Color.A / 255f;
        }
        catch (ArgumentException)
        {
            alpha = 0f;
        }
        if (pen.Brush != null)
        {
            float brushAlpha;
            var brush = this.CreateBrush(pen.Brush, out brushAlpha);
            var solid = brush as ColorStyle;
            if (solid != null && solid.GetColor().GetAlphaByte() != 0 || solid == null)
            {
                pdfPen.Brush(brush);
                alpha = brushAlpha;
            }
        }
        return pdfPen;
    }

    /// <summary>
    /// Returns without drawing when the path uses Alternate fill and the pen color is fully
    /// transparent, unless the pen brush converted to a LayoutItem3 tile. Alternate paths pass that
    /// rule on through SetLineStyle.
    /// </summary>
    public void DrawPath(Pen pen, GraphicsPath path)
    {
        if (pen == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603022));
        }
        if (path == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603127));
        }
        this.ApplyPendingClip();
        var pdfPen = this.ConvertPen(pen);
        if (!(pdfPen.Brush() is LayoutItem3) || path.FillMode != FillMode.Alternate)
        {
            if (path.FillMode == FillMode.Alternate && pen.Color.A == 0)
            {
                return;
            }
        }
        var bezierPath = new BezierPath(path.PathPoints, path.PathTypes);
        if (path.FillMode == FillMode.Alternate)
        {
            bezierPath.SetLineStyle(FillMode2.Alternate);
        }
        this.Recorder().StrokePath(pdfPen, bezierPath);
    }

    public void DrawPolygon(Pen pen, PointF[] points)
    {
        if (pen == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603132));
        }
        if (points == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603117));
        }
        this.ApplyPendingClip();
        var pdfPen = this.ConvertPen(pen);
        this.Recorder().StrokePolyline(pdfPen, points);
    }

    public void DrawPie(Pen pen, RectangleF rect, float startAngle, float sweepAngle)
    {
        if (pen == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603090));
        }
        this.ApplyPendingClip();
        var pdfPen = this.ConvertPen(pen);
        this.Recorder().StrokePie(pdfPen, rect, startAngle, sweepAngle);
    }

    /// <summary>
    /// Each rectangle whose width equals DefaultWidth is drawn with the canvas IsRotatedText flag
    /// forced on; the previous flag value is put back after that rectangle.
    /// </summary>
    public void DrawRectangles(Pen pen, RectangleF[] rects)
    {
        if (pen == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603099));
        }
        if (rects == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603088));
        }
        this.ApplyPendingClip();
        var pdfPen = this.ConvertPen(pen);
        for (var i = 0; i < rects.Length; i++)
        {
            var rect = rects[i];
            var rotated = this.Recorder().IsRotatedText;
            if (rect.Width == this.DefaultWidth())
            {
                this.Recorder().IsRotatedText = true;
            }
            this.Recorder().StrokeRectangle(pdfPen, rect);
            this.Recorder().IsRotatedText = rotated;
        }
    }

    /// <summary>
    /// Draws unformatted text. The font comes from GetFont. When the text is wider than the layout
    /// it is zoomed to fit: a 100-wide layout with 125-wide text gives scale 0.8 and a zoom of 80
    /// percent, and the layout width is divided back to 125 so the zoomed text fills 100.
    /// </summary>
    public void DrawString(string text, Font font, Brush brush, RectangleF layout)
    {
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603185));
        }
        if (font == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603174));
        }
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603183));
        }
        this.ApplyPendingClip();
        var pdfBrush = this.ConvertBrush(brush);
        MeasuredText pdfFont = null;
        try
        {
            // If GetFont throws for any reason, a PdfFont2 is built from the path FindFontFile
            // finds in the Windows fonts registry key. That path is empty when no entry matches.
            pdfFont = this.GetFont(text, font);
        }
        catch (Exception)
        {
            pdfFont = new PdfFont2(this.FindFontFile(font), font.Size, (FontStyle2)font.Style, false, this.IsVerticalText(), true);
        }
        SizeF measured;
        var scale = this.ComputeTextScale(text, pdfFont, layout, out measured, null);
        // With clipToBounds set, the text box is at least one font line tall, so an empty layout
        // still counts against the page bottom.
        if (this.clipToBounds && !this.FitsOnPage(new RectangleF(layout.Location, new SizeF(layout.Width, Math.Max(layout.Height, pdfFont.MeasureHeight()))), false))
        {
            return;
        }
        if (scale != 1f)
        {
            var scaled = new Paragraph2();
            scaled.SetZoomPercent(scale * 100f);
            layout.Width /= scale;
            scaled.SetBold(this.ForceNonNativeText());
            // A 0x0 layout means a point position, so the text is placed at the aligned point
            // instead of inside a box. A zero height alone is replaced by the font height.
            if (layout.Width == 0f && layout.Height == 0f)
            {
                var origin = this.AlignText(layout.Location, layout.Size, measured, scaled);
                this.Recorder().aonl(text, pdfFont, pdfBrush, origin, scaled);
                return;
            }
            if (layout.Height == 0f)
            {
                layout.Height = font.Height;
            }
            this.Recorder().aonl(text, pdfFont, pdfBrush, layout, scaled);
            return;
        }
        var paragraph = new Paragraph2();
        paragraph.SetBold(this.ForceNonNativeText());
        if (layout.Width == 0f && layout.Height == 0f)
        {
            var origin = this.AlignText(layout.Location, layout.Size, measured, new Paragraph2());
            this.Recorder().aonl(text, pdfFont, pdfBrush, origin, paragraph);
            return;
        }
        if (layout.Height == 0f)
        {
            layout.Height = font.Height;
        }
        this.Recorder().aonl(text, pdfFont, pdfBrush, layout, paragraph);
    }

    /// <summary>
    /// Formatted text path. It builds a Paragraph2 from the StringFormat, picks a font, optionally
    /// shrinks or spaces the text to fit the layout width, checks the page bottom, and then draws
    /// either at an aligned point or inside the layout box.
    /// </summary>
    public void DrawString(string text, Font font, Brush brush, RectangleF layout, StringFormat format)
    {
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603156));
        }
        if (font == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603141));
        }
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603146));
        }
        if (format == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603763));
        }
        // After an EmfExtTextOutW record that left a text move pending, the cursor is reset in
        // place when the transform's m22 is -1. The pending flag is cleared either way, so the
        // move happens at most once.
        if (this.previousRecordType == EmfPlusRecordType.EmfExtTextOutW && this.pendingTextMove)
        {
            if (this.CurrentTransform().Elements[3] == -1d)
            {
                this.Recorder().MoveTextCursorWithFlag(0f, 0f, this.pendingTextMove);
            }
            this.pendingTextMove = false;
        }
        // CurrentFont must be set before ApplyPendingClip, because ApplyClip reads it for its
        // italic adjustment.
        this.CurrentFont(font);
        this.ApplyPendingClip();
        var pdfBrush = this.ConvertBrush(brush);
        var paragraph = this.CreateParagraph(format);
        if (paragraph != null)
        {
            paragraph.SetBold(this.ForceNonNativeText());
        }
        // isRightToLeft is read by GetFont below, so it must be set before the font lookup.
        this.isRightToLeft = paragraph.GetFill() == TextDirection.RightToLeft;
        MeasuredText pdfFont = null;
        try
        {
            // For an enabled paragraph whose text fails TextValue.acky, outside dual mode, the
            // font is always embedded and the paragraph direction is forced to right-to-left.
            if (paragraph.GetEnabled() && !TextValue.acky(text) && !this.IsDualMode())
            {
                pdfFont = this.GetFontSource(font, true);
                paragraph.icv(TextDirection.RightToLeft);
            }
            else
            {
                pdfFont = this.GetFont(text, font);
            }
        }
        catch (Exception)
        {
            pdfFont = new PdfFont2(this.FindFontFile(font), font.Size, (FontStyle2)font.Style, false, this.IsVerticalText(), true);
        }
        // For Unicode-mode fonts, non-breaking spaces are replaced by plain spaces in texts longer
        // than one character. A lone non-breaking space is left unchanged.
        if ((pdfFont as PdfFont2).IsUnicodeMode() && text.Length > 1)
        {
            if (text.Contains('\u00A0'.ToString()))
            {
                var chars = text.ToCharArray();
                for (var i = 0; i < chars.Length; i++)
                {
                    if (chars[i] == 160)
                    {
                        chars[i] = ' ';
                    }
                }
                text = new string(chars);
            }
        }
        var measured = layout.Size;
        var scale = 1f;
        // Right-aligned, non-bold text whose first character code is below 255 is moved left by
        // font.Size before it is measured.
        if (!font.Bold && paragraph != null)
        {
            if (paragraph.GetSource().Equals(TextAlignment.Right) && this.IsSingleByteStart(text))
            {
                layout.X -= font.Size;
            }
        }
        // ComputeTextScale returns 1 unless the measured text is wider than a positive layout
        // width. The measured size is returned through its out parameter either way.
        scale = this.ComputeTextScale(text, pdfFont, layout, out measured, paragraph);
        if (scale != 1f)
        {
            if (paragraph == null)
            {
                paragraph = new Paragraph2();
                paragraph.SetBold(this.ForceNonNativeText());
            }
            // A pending IntersectClip3 suppresses the zoom only when this call happens during an
            // EmfIntersectClipRect record. The flag is consumed either way.
            if (this.clipIntersected)
            {
                if (this.currentRecordType != EmfPlusRecordType.EmfIntersectClipRect)
                {
                    paragraph.SetZoomPercent(scale * 100f);
                }
                this.clipIntersected = false;
            }
            else
            {
                paragraph.SetZoomPercent(scale * 100f);
            }
        }
        // Single-line means NoWrap, LineLimit and NoClip are all set, with no trimming and near
        // alignment on both axes. Such text is placed at a point unless the canvas preserves
        // orientation.
        var singleLineFlags = StringFormatFlags.NoWrap | StringFormatFlags.LineLimit | StringFormatFlags.NoClip;
        var isSingleLine = (format.FormatFlags & singleLineFlags) == singleLineFlags && format.Trimming == StringTrimming.None && format.Alignment == StringAlignment.Near && format.LineAlignment == StringAlignment.Near;
        var layoutWidth = layout.Width;
        var textSize = pdfFont.MeasureTextWithFormat(text, paragraph);
        // When the layout is wider than the measured text, an extra per-character spacing may be
        // computed to widen the text.
        if (layoutWidth > textSize.Width && text.Split((char[])null).Length != 0)
        {
            TextScanner.CountChars(text, TextScanner.WhitespaceChars);
            var trailing = text.Trim();
            trailing = text.Substring(trailing.Length);
            var hasNonBreakingSpace = false;
            foreach (var ch in trailing)
            {
                if (ch == 160)
                {
                    hasNonBreakingSpace = true;
                    break;
                }
            }
            // The non-breaking-space flag only counts for the one font name compared here.
            hasNonBreakingSpace = hasNonBreakingSpace && font.Name == StringResolver.Decode(-75603752);
            var spacing = 0f;
            var measuredWidth = 0f;
            var embeddedFont = pdfFont as PdfFont2;
            if (embeddedFont != null && embeddedFont.IsUnicodeMode())
            {
                var fontName = embeddedFont.FontData.__n05a61e652d7415439f2e7572().tnn;
                var nameMatches = false;
                if (fontName != null && fontName.ToLower().Contains(StringResolver.Decode(-75603733)))
                {
                    nameMatches = true;
                }
                // If the embedded font data's tnx differs from a bold request, and its tnn name
                // does not contain the checked name, GDI+ measures the bold and regular renderings
                // and spreads the difference over the characters. For example, bold 110 and
                // regular 100 over 10 characters give a spacing of 1.
                if (embeddedFont.FontData.__n05a61e652d7415439f2e7572().tnx != font.Bold && font.Bold && !nameMatches)
                {
                    var boldSize = this.graphics.MeasureString(text, font, new PointF(0f, 0f), format);
                    var regularFont = new Font(font.Name, font.Size, FontStyle.Regular);
                    textSize = this.graphics.MeasureString(text, regularFont, new PointF(0f, 0f), format);
                    regularFont.Dispose();
                    measuredWidth = textSize.Width;
                    spacing = (boldSize.Width - measuredWidth) / text.Length;
                }
            }
            // Justified, middle-aligned or single-line text instead spreads the leftover layout
            // width. A 200-wide layout with 150-wide text of 25 characters gives a spacing of 2.
            if ((paragraph.GetSource() == TextAlignment.Justify || paragraph.GetOptions() == VerticalAlignment.Middle) | isSingleLine)
            {
                textSize = pdfFont.MeasureTextWithFormat(text, paragraph);
                measuredWidth = textSize.Width;
                spacing = (layout.Width - measuredWidth) / text.Length;
            }
            // Spacing is applied only while it is smaller than the measured width and no flagged
            // non-breaking space was found. If the spaced text would then overflow the layout, the
            // spacing is reset to 0.
            if (spacing < measuredWidth && !hasNonBreakingSpace)
            {
                paragraph.SetWidth(spacing);
                if (pdfFont.MeasureString(text, paragraph) > layout.Width)
                {
                    paragraph.SetWidth(0f);
                }
            }
        }
        if (this.clipToBounds && !this.FitsOnPage(new RectangleF(layout.Location, new SizeF(layout.Width, Math.Max(layout.Height, pdfFont.MeasureHeight()))), false))
        {
            return;
        }
        // A 0x0 layout, or single-line text when the canvas does not preserve orientation, is
        // drawn at an aligned point with no wrapping box.
        if (layout.Width == 0f && layout.Height == 0f || isSingleLine && !this.Recorder().PreserveOrientation)
        {
            var origin = this.AlignText(layout.Location, layout.Size, measured, paragraph);
            this.Recorder().aonl(text, pdfFont, pdfBrush, origin, paragraph);
            return;
        }
        // The layout width is divided by the scale so that the zoomed text fills the original
        // width. A zero width, or otherwise a zero height, is filled from the measured size.
        layout.Width /= scale;
        if (layout.Width == 0f)
        {
            layout.Width = measured.Width;
        }
        else if (layout.Height == 0f)
        {
            layout.Height = measured.Height;
        }
        if (layout.Width > 0f)
        {
            // With a SetClipRect clip whose fields are all nonzero, the text is drawn only if that
            // clip is at least half the layout width, and the clip record is then cleared. A
            // narrower clip suppresses the text and keeps the record.
            if (this.lastClipRect.X != 0f && this.lastClipRect.Y != 0f && this.lastClipRect.Width != 0f && this.lastClipRect.Height != 0f)
            {
                if (this.lastClipRect.Width >= layout.Width / 2f)
                {
                    this.Recorder().aonl(text, pdfFont, pdfBrush, layout, paragraph);
                    this.lastClipRect = RectangleF.Empty;
                }
            }
            else
            {
                // Otherwise, rotated text with a non-empty aoly, while no embedded font has been
                // used, sets the canvas IsFirstLineMoved flag before drawing.
                if (this.Recorder().IsRotatedText && !this.Recorder().aoly.IsEmpty && !this.usesEmbeddedFont)
                {
                    this.Recorder().IsFirstLineMoved = true;
                }
                this.Recorder().aonl(text, pdfFont, pdfBrush, layout, paragraph);
            }
        }
    }

    /// <summary>
    /// Returns true when the first character code is below 255. Empty text also returns true.
    /// </summary>
    private bool IsSingleByteStart(string text)
    {
        var first = text.Length > 0 ? text[0] : '\0';
        return first >= '\0' && first < 255;
    }

    /// <summary>
    /// Acts only when clipToBounds is set and the canvas target is a PdfPage4; otherwise it always
    /// returns true. Page size is converted from points into the converter's base unit, and text
    /// bounds are recorded as VerticalSpan entries in the active ValueCollection2. Content whose
    /// bottom passes the page height returns false, and the smallest such top, converted back to
    /// points, is kept through SetZoomLevel. An image taller than the whole page is still drawn.
    /// </summary>
    private bool FitsOnPage(RectangleF bounds, bool isImage)
    {
        if (this.clipToBounds && this.Recorder().GetCurrentTarget() is PdfPage4)
        {
            var pageHeight = (this.Recorder().GetCurrentTarget() as PdfPage4).GetDisplaySize().Height;
            var pageWidth = (this.Recorder().GetCurrentTarget() as PdfPage4).GetDisplaySize().Width;
            var converter = new DpiConverter();
            pageHeight = converter.ToBase(pageHeight, MeasureUnit2.Point);
            pageWidth = converter.ToBase(pageWidth, MeasureUnit2.Point);
            if (!isImage)
            {
                var span = new VerticalSpan(bounds.Location.Y, bounds.Height);
                this.Spans().Add(span);
            }
            if (pageHeight < bounds.Bottom)
            {
                if (isImage && bounds.Height > pageHeight)
                {
                    return true;
                }
                if (this.pageCanvas.GetZoomLevel() > 0f)
                {
                    this.pageCanvas.SetZoomLevel(Math.Min(this.pageCanvas.GetZoomLevel(), converter.FromBase(bounds.Y, MeasureUnit2.Point)));
                }
                else
                {
                    this.pageCanvas.SetZoomLevel(converter.FromBase(bounds.Y, MeasureUnit2.Point));
                }
                return false;
            }
        }
        return true;
    }

    /// <summary>
    /// Draws formatted text rotated around its start point. Measuring, zoom and spacing follow the
    /// formatted DrawString. The canvas is then moved to the start point and rotated through
    /// SetLeading inside a pushed state, and the text is drawn at the new origin. Because
    /// rotationAngle is stored first, AlignText skips alignment whenever the angle is nonzero.
    /// </summary>
    public void DrawStringRotated(string text, Font font, Brush brush, RectangleF layout, StringFormat format, float angle)
    {
        this.rotationAngle = angle;
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603738));
        }
        if (font == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603715));
        }
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603832));
        }
        if (format == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603833));
        }
        this.ApplyPendingClip();
        var pdfBrush = this.ConvertBrush(brush);
        var paragraph = this.CreateParagraph(format);
        if (paragraph != null)
        {
            paragraph.SetBold(this.ForceNonNativeText());
        }
        MeasuredText pdfFont = null;
        try
        {
            pdfFont = this.GetFont(text, font);
        }
        catch (Exception)
        {
            pdfFont = new PdfFont2(this.FindFontFile(font), font.Size, (FontStyle2)font.Style, false, this.IsVerticalText(), true);
        }
        var measured = layout.Size;
        var scale = 1f;
        scale = this.ComputeTextScale(text, pdfFont, layout, out measured, paragraph);
        if (scale != 1f)
        {
            if (paragraph == null)
            {
                paragraph = new Paragraph2();
            }
            paragraph.SetZoomPercent(scale * 100f);
        }
        var singleLineFlags = StringFormatFlags.NoWrap | StringFormatFlags.LineLimit | StringFormatFlags.NoClip;
        var isSingleLine = (format.FormatFlags & singleLineFlags) == singleLineFlags && format.Trimming == StringTrimming.None && format.Alignment == StringAlignment.Near && format.LineAlignment == StringAlignment.Near;
        var layoutWidth = layout.Width;
        var textSize = pdfFont.MeasureTextWithFormat(text, paragraph);
        // Here spacing requires more than one whitespace-separated word and is always applied. The
        // paragraph is non-null because the format argument is required.
        if (layoutWidth > textSize.Width && text.Split((char[])null).Length > 1)
        {
            TextScanner.CountChars(text, TextScanner.WhitespaceChars);
            var spacing = 0f;
            textSize = pdfFont.MeasureTextWithFormat(text, paragraph);
            var measuredWidth = textSize.Width;
            spacing = (layout.Width - measuredWidth) / text.Length;
            paragraph.SetWidth(spacing);
        }
        if (this.clipToBounds && !this.FitsOnPage(new RectangleF(layout.Location, new SizeF(layout.Width, Math.Max(layout.Height, pdfFont.MeasureHeight()))), false))
        {
            return;
        }
        if ((layout.Width == 0f && layout.Height == 0f) | isSingleLine)
        {
            var origin = this.AlignText(layout.Location, layout.Size, measured, paragraph);
            // In dual mode the paragraph is disabled before the point draw.
            if (this.IsDualMode())
            {
                paragraph.SetEnabled(false);
            }
            if (this.textOffset.Width > origin.X)
            {
                origin.X = this.textOffset.Width;
                if (angle == 90f)
                {
                    angle = -angle;
                    origin.X = -origin.X;
                }
            }
            // The push and pop keep the move and rotation local to this one string.
            this.Recorder().PushState();
            this.Recorder().MoveTo(origin.X, origin.Y);
            this.Recorder().SetLeading(angle);
            this.Recorder().aonl(text, pdfFont, pdfBrush, PointF.Empty);
            this.Recorder().PopState();
            return;
        }
        layout.Width /= scale;
        if (layout.Width == 0f)
        {
            layout.Width = measured.Width;
        }
        else if (layout.Height == 0f)
        {
            layout.Height = measured.Height;
        }
        var position = this.AlignText(layout.Location, layout.Size, measured, paragraph);
        // An angle of 90 is turned into -90 before rotating. At -90 the start point moves by half
        // of the font container's tnz measure for the paragraph along X, and also along Y when
        // adjustVertically is set.
        if (angle == 90f)
        {
            angle = -angle;
        }
        if (angle == -90f)
        {
            position.X += -pdfFont.GetContainer().tnz(paragraph) / 2f;
            if (this.adjustVertically)
            {
                position.Y -= -pdfFont.GetContainer().tnz(paragraph) / 2f;
            }
        }
        if (layout.Width > 0f)
        {
            this.Recorder().PushState();
            this.Recorder().MoveTo(position.X, position.Y);
            this.Recorder().SetLeading(angle);
            this.Recorder().aonl(text, pdfFont, pdfBrush, PointF.Empty);
            this.Recorder().PopState();
        }
    }

    /// <summary>
    /// Draws rotated unformatted text, with no measuring or zoom. The canvas origin moves to the
    /// layout location, rotates through SetLeading, and the text is drawn at the new origin inside
    /// a pushed state.
    /// </summary>
    public void DrawStringAngle(string text, Font font, Brush brush, RectangleF layout, float angle)
    {
        this.rotationAngle = angle;
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603822));
        }
        if (font == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603799));
        }
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603804));
        }
        this.ApplyPendingClip();
        var pdfBrush = this.ConvertBrush(brush);
        MeasuredText pdfFont = null;
        try
        {
            pdfFont = this.GetFont(text, font);
        }
        catch (Exception)
        {
            pdfFont = new PdfFont2(this.FindFontFile(font), font.Size, (FontStyle2)font.Style, false, this.IsVerticalText(), true);
        }
        var size = layout.Size;
        if (this.clipToBounds && !this.FitsOnPage(new RectangleF(layout.Location, new SizeF(layout.Width, Math.Max(layout.Height, pdfFont.MeasureHeight()))), false))
        {
            return;
        }
        if (layout.Width == 0f && layout.Height == 0f)
        {
            var origin = layout.Location;
            if (this.textOffset.Width > origin.X)
            {
                origin.X = this.textOffset.Width;
            }
            this.Recorder().PushState();
            this.Recorder().MoveTo(origin.X, origin.Y);
            this.Recorder().SetLeading(angle);
            this.Recorder().aonl(text, pdfFont, pdfBrush, PointF.Empty);
            this.Recorder().PopState();
            return;
        }
        if (layout.Width == 0f)
        {
            layout.Width = size.Width;
        }
        else if (layout.Height == 0f)
        {
            layout.Height = size.Height;
        }
        var position = layout.Location;
        if (angle == 90f)
        {
            angle = -angle;
        }
        if (layout.Width > 0f)
        {
            this.Recorder().PushState();
            this.Recorder().MoveTo(position.X, position.Y);
            this.Recorder().SetLeading(angle);
            this.Recorder().aonl(text, pdfFont, pdfBrush, PointF.Empty);
            this.Recorder().PopState();
        }
    }

    /// <summary>
    /// Offsets a point position by the paragraph alignment, but only while rotationAngle is 0.
    /// Center adds half the box width. Right adds the space left after the text: a 100-wide box
    /// with 60-wide text moves X by 40, and nothing is added when the text is wider than the box.
    /// Middle and Bottom adjust Y in the same way.
    /// </summary>
    private PointF AlignText(PointF location, SizeF size, SizeF textSize, Paragraph2 paragraph)
    {
        var result = location;
        if (this.rotationAngle == 0f)
        {
            switch (paragraph.GetSource())
            {
                case TextAlignment.Center:
                    result.X += size.Width / 2f;
                    break;
                case TextAlignment.Right:
                    if (size.Width > textSize.Width)
                    {
                        result.X += size.Width - textSize.Width;
                    }
                    break;
            }
            switch (paragraph.GetOptions())
            {
                case VerticalAlignment.Middle:
                    result.Y += size.Height / 2f;
                    break;
                case VerticalAlignment.Bottom:
                    if (size.Height > textSize.Height)
                    {
                        result.Y += size.Height - textSize.Height;
                    }
                    break;
            }
        }
        return result;
    }

    /// <summary>
    /// Restores the canvas to the state saved with the container; an unknown container restores
    /// nothing on the canvas. It then ends the GDI+ container, marks both groups closed and the
    /// state dirty, and writes the restored GDI+ transform again through SetTransform so the canvas
    /// matches it.
    /// </summary>
    public void EndContainer2(GraphicsContainer container)
    {
        if (container == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603789));
        }
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75603890));
        var state = this.savedStates[container] as RenderContext;
        if (state != null)
        {
            this.Recorder().RestoreState(state);
        }
        this.TargetGraphics().EndContainer(container);
        this.stateDirty = true;
        this.clipStateClosed = true;
        this.transformStateClosed = true;
        this.SetTransform(this.CurrentTransform());
    }

    public void FillPolygonMode(Brush brush, PointF[] points, FillMode fillMode, float tension)
    {
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603875));
        }
        this.ApplyPendingClip();
        var pdfBrush = this.ConvertBrush(brush);
        using (var graphicsPath = new GraphicsPath())
        {
            graphicsPath.AddClosedCurve(points, tension);
            var bezierPath = new BezierPath(graphicsPath.PathPoints, graphicsPath.PathTypes);
            if (fillMode == FillMode.Alternate)
            {
                bezierPath.SetLineStyle(FillMode2.Alternate);
            }
            this.Recorder().FillPath(pdfBrush, bezierPath);
        }
    }

    /// <summary>
    /// shapeBounds is recorded before ConvertBrush so that a gradient brush can size itself to this
    /// rectangle.
    /// </summary>
    public void FillRectangle(Brush brush, RectangleF rect)
    {
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603864));
        }
        this.shapeBounds = rect;
        this.ApplyPendingClip();
        var pdfBrush = this.ConvertBrush(brush);
        this.Recorder().FillEllipse(pdfBrush, rect);
    }

    /// <summary>
    /// Records the path for gradient sizing, then rewrites path types. A line point (type 1)
    /// between Bezier points (type 3) becomes a start point (type 0) when the first path point has
    /// positive X and negative Y, and larger X and Y than that point. The rewritten types are what
    /// reach the canvas path, so that point begins a new figure. The path needs at least one point.
    /// </summary>
    public void FillPath(Brush brush, GraphicsPath path)
    {
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603865));
        }
        if (path == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603854));
        }
        this.shapePath = path;
        this.ApplyPendingClip();
        var types = path.PathTypes;
        var firstX = path.PathPoints[0].X;
        var firstY = path.PathPoints[0].Y;
        for (var i = 1; i < types.Length - 1; i++)
        {
            if (types[i] == 1 && types[i - 1] == 3 && types[i + 1] == 3 && firstX > 0f && firstY < 0f && firstX > path.PathPoints[i].X && firstY > path.PathPoints[i].Y)
            {
                types[i] = 0;
            }
        }
        var pdfBrush = this.ConvertBrush(brush);
        var bezierPath = new BezierPath(path.PathPoints, types);
        if (path.FillMode == FillMode.Alternate)
        {
            bezierPath.SetLineStyle(FillMode2.Alternate);
        }
        this.Recorder().FillPath(pdfBrush, bezierPath);
    }

    public void FillPie(Brush brush, float x, float y, float width, float height, float startAngle, float sweepAngle)
    {
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603959));
        }
        this.ApplyPendingClip();
        var rect = new RectangleF(x, y, width, height);
        var pdfBrush = this.ConvertBrush(brush);
        this.Recorder().FillPie(pdfBrush, rect, startAngle, sweepAngle);
    }

    /// <summary>
    /// Builds a path of line-type points (type 1) only, so that CreateBrush can take the polygon's
    /// bounds for gradients.
    /// </summary>
    public void FillPolygon(Brush brush, PointF[] points)
    {
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603964));
        }
        if (points == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603949));
        }
        this.ApplyPendingClip();
        var types = new byte[points.Length];
        for (var i = 0; i < types.Length; i++)
        {
            types[i] = 1;
        }
        this.shapePath = new GraphicsPath(points, types);
        var pdfBrush = this.ConvertBrush(brush);
        this.Recorder().FillPolyline(pdfBrush, points);
    }

    /// <summary>
    /// Only the first rectangle is recorded as shapeBounds for gradient sizing, so the array must
    /// not be empty. Rectangles that match DefaultWidth get IsRotatedText for their own fill only.
    /// </summary>
    public void FillRectangles(Brush brush, RectangleF[] rects)
    {
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603922));
        }
        if (rects == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603931));
        }
        this.shapeBounds = rects[0];
        this.ApplyPendingClip();
        var pdfBrush = this.ConvertBrush(brush);
        if (!this.useGradientPath || !(pdfBrush is GradientBrush2))
        {
            for (var i = 0; i < rects.Length; i++)
            {
                var rect = rects[i];
                var rotated = this.Recorder().IsRotatedText;
                if (rect.Width == this.DefaultWidth())
                {
                    this.Recorder().IsRotatedText = true;
                }
                this.Recorder().FillRectangle(pdfBrush, rect);
                this.Recorder().IsRotatedText = rotated;
            }
            return;
        }
        // Gradient-path mode resets the transform, fills gradientPath with the gradient instead of
        // the rectangles, and clears useGradientPath so it applies to a single fill. With no
        // gradientPath set, nothing is drawn.
        if (this.useGradientPath && this.gradientPath != null && pdfBrush is GradientBrush2)
        {
            this.ResetTransform3();
            var bezierPath = new BezierPath(this.gradientPath.PathPoints, this.gradientPath.PathTypes);
            this.Recorder().FillPath(pdfBrush, bezierPath);
            this.useGradientPath = false;
        }
    }

    /// <summary>
    /// Splits the region into scan rectangles using the current GDI+ transform and fills them
    /// through FillRectangles.
    /// </summary>
    public void FillRegion(Brush brush, Region region)
    {
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603920));
        }
        if (region == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603505));
        }
        this.ApplyPendingClip();
        var transform = this.TargetGraphics().Transform;
        var scans = region.GetRegionScans(transform);
        if (scans.Length == 0)
        {
            return;
        }
        this.FillRectangles(brush, scans);
    }

    /// <summary>
    /// Applies the matrix on GDI+ first. An appended matrix is written as an extra matrix wrapped
    /// by FlipTransform, without page scale. A prepended matrix rewrites the whole resulting
    /// transform through SetTransform. The result is kept in appliedTransform for ApplyPendingClip.
    /// </summary>
    public void MultiplyTransform2(Matrix matrix, MatrixOrder order)
    {
        if (matrix == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603494));
        }
        this.TargetGraphics().MultiplyTransform(matrix, order);
        // During a Save record, with restoreOnTransform set, two canvas states are popped before
        // anything is written.
        if (this.restoreOnTransform && this.currentRecordType == EmfPlusRecordType.Save)
        {
            this.Recorder().PopState();
            this.Recorder().PopState();
        }
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75603503));
        this.lastMultipliedMatrix = matrix;
        if (order == MatrixOrder.Append)
        {
            var transform = EmfRecordingGraphics.FlipTransform(matrix);
            this.Recorder().WriteTextMatrix(transform);
        }
        else
        {
            this.SetTransform(this.TargetGraphics().Transform);
        }
        this.appliedTransform = this.TargetGraphics().Transform;
        this.stateDirty = true;
    }

    /// <summary>
    /// Same canvas effect as the PageScale setter, but the GDI+ page scale is left untouched.
    /// </summary>
    internal void ApplyScale(float scale)
    {
        this.Recorder().WriteTextRaw("WSPS");
        this.BeginTransformState();
        this.Recorder().ApplyScale(scale, scale);
    }

    /// <summary>
    /// Only GDI+ is changed. The dirty flag makes the next draw rebuild the canvas clip from it.
    /// </summary>
    public void TranslateClip2(float dx, float dy)
    {
        this.TargetGraphics().TranslateClip(dx, dy);
        this.stateDirty = true;
    }

    /// <summary>
    /// Also forgets lastClipRect so formatted text is no longer gated by an old clip, and clears
    /// clipPathActive for gradients.
    /// </summary>
    public void ResetClip3()
    {
        this.TargetGraphics().ResetClip();
        this.stateDirty = true;
        this.lastClipRect = RectangleF.Empty;
        this.clipPathActive = false;
    }

    /// <summary>
    /// Opens a fresh transform group and writes nothing into it. When a group was open, this drops
    /// that group's transform on the canvas. GDI+ is then reset to identity.
    /// </summary>
    public void ResetTransform3()
    {
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75603464));
        this.clipPathActive = false;
        this.CloseClipState();
        this.BeginTransformState();
        this.TargetGraphics().ResetTransform();
    }

    /// <summary>
    /// An appended rotation is passed straight to SetLeading on the canvas. A prepended rotation
    /// rewrites the whole transform.
    /// </summary>
    public void RotateTransform2(float angle, MatrixOrder order)
    {
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75603571));
        this.TargetGraphics().RotateTransform(angle, order);
        if (order == MatrixOrder.Append)
        {
            this.Recorder().SetLeading(angle);
            return;
        }
        this.SetTransform(this.CurrentTransform());
    }

    /// <summary>
    /// Closes both open groups so the saved canvas depth is clean, then pairs the pushed canvas
    /// state with the GDI+ state in savedStates.
    /// </summary>
    public GraphicsState SaveState()
    {
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75603561));
        this.CloseClipState();
        this.CloseTransformState();
        var state = this.Recorder().PushState();
        var graphicsState = this.TargetGraphics().Save();
        this.savedStates[graphicsState] = state;
        return graphicsState;
    }

    /// <summary>
    /// During a Restore record, a transform written by ApplyPendingClip becomes restorePending, so
    /// the next shape fill pops and rewrites it. During a SetWorldTransform record only GDI+ is
    /// restored. Afterwards transformStateClosed is false and stateRestored is true, which tells
    /// BeginTransformState not to pop again.
    /// </summary>
    public void RestoreState(GraphicsState graphicsState)
    {
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75603550));
        var state = this.savedStates[graphicsState] as RenderContext;
        if (this.transformPushed && this.currentRecordType == EmfPlusRecordType.Restore)
        {
            this.transformPushed = false;
            this.restorePending = true;
        }
        var skipRestore = false;
        if (this.currentRecordType == EmfPlusRecordType.SetWorldTransform)
        {
            skipRestore = true;
        }
        if (state != null && !skipRestore)
        {
            this.Recorder().RestoreState(state);
        }
        this.TargetGraphics().Restore(graphicsState);
        this.stateDirty = true;
        this.clipStateClosed = true;
        this.transformStateClosed = false;
        this.stateRestored = true;
    }

    /// <summary>
    /// An appended scale whose resulting transform has no translation is written as a plain scale.
    /// With a translation, or when the scale is prepended, the whole transform is rewritten.
    /// </summary>
    public void ScaleTransform2(float sx, float sy, MatrixOrder order)
    {
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75603524));
        this.TargetGraphics().ScaleTransform(sx, sy, order);
        if (order == MatrixOrder.Append)
        {
            if (this.CurrentTransform().OffsetX == 0f && this.CurrentTransform().OffsetY == 0f)
            {
                this.Recorder().ApplyScale(sx, sy);
                return;
            }
            this.SetTransform(this.CurrentTransform());
            return;
        }
        this.SetTransform(this.CurrentTransform());
    }

    /// <summary>
    /// Clip calls change only GDI+ and mark the state dirty. The canvas clip is built from GDI+ at
    /// the next draw.
    /// </summary>
    public void SetClipPath(GraphicsPath path, CombineMode mode)
    {
        this.TargetGraphics().SetClip(path, mode);
        this.MarkClipDirty();
    }

    /// <summary>
    /// Also keeps the rectangle both as the pending exact clip for BuildClipPath and as
    /// lastClipRect for formatted text.
    /// </summary>
    public void SetClipRect(RectangleF rect, CombineMode mode)
    {
        this.TargetGraphics().SetClip(rect, mode);
        this.ClipRectangle(rect);
        this.lastClipRect = rect;
        this.MarkClipDirty();
    }

    /// <summary>
    /// Clears the pending rectangle so BuildClipPath uses the region, and keeps the region's
    /// top-left corner as clipOrigin for line drawing.
    /// </summary>
    public void SetClipRegion(Region region, CombineMode mode)
    {
        this.ClipRectangle(RectangleF.Empty);
        var bounds = region.GetBounds(this.graphics);
        this.clipOrigin = bounds.Location;
        this.TargetGraphics().SetClip(region, mode);
        this.MarkClipDirty();
    }

    public void ExcludeClip3(Rectangle rect)
    {
        this.TargetGraphics().ExcludeClip(rect);
        this.MarkClipDirty();
    }

    public void ExcludeClip2(Region region)
    {
        this.TargetGraphics().ExcludeClip(region);
        this.MarkClipDirty();
    }

    /// <summary>
    /// Sets clipIntersected, which the next formatted DrawString consumes.
    /// </summary>
    public void IntersectClip3(RectangleF rect)
    {
        this.TargetGraphics().IntersectClip(rect);
        this.clipIntersected = true;
        this.MarkClipDirty();
    }

    public void IntersectClip2(Region region)
    {
        this.TargetGraphics().IntersectClip(region);
        this.MarkClipDirty();
    }

    public void TransformPoints(CoordinateSpace destSpace, CoordinateSpace srcSpace, PointF[] points)
    {
        this.TargetGraphics().TransformPoints(destSpace, srcSpace, points);
    }

    /// <summary>
    /// Moves the canvas origin by the negated rendering origin, but only when a non-default text
    /// rendering hint is set, and then opens a new transform group.
    /// </summary>
    public void SetRenderingOrigin(Point origin)
    {
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75603647));
        this.TargetGraphics().RenderingOrigin = origin;
        if (this.TargetGraphics().TextRenderingHint != TextRenderingHint.SystemDefault)
        {
            this.Recorder().MoveTo(-origin.X, -origin.Y);
            this.BeginTransformState();
        }
    }

    public void SetWorldTransform(Matrix matrix)
    {
        if (matrix == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603602));
        }
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75603611));
        this.CloseClipState();
        this.SetTransform(matrix);
    }

    /// <summary>
    /// An appended translation moves the canvas origin directly; a prepended one rewrites the
    /// transform. isTranslated lets CloseTransformState skip its pop after a multiplied matrix
    /// whose linear part is identity.
    /// </summary>
    public void TranslateTransform3(float dx, float dy, MatrixOrder order)
    {
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75603706));
        if (this.TargetGraphics() != null)
        {
            this.TargetGraphics().TranslateTransform(dx, dy, order);
        }
        this.isTranslated = true;
        if (order == MatrixOrder.Append)
        {
            this.Recorder().MoveTo(dx, dy);
            return;
        }
        this.SetTransform(this.CurrentTransform());
    }

    /// <summary>
    /// Must run before any drawing. It creates the GDI+ context, pushes the initial canvas state
    /// that ReleaseResources returns to, and writes the page transform when one was set and
    /// isTransformEnabled is true.
    /// </summary>
    public void BeginRecording()
    {
        lock (sharedImage)
        {
            this.graphics = Graphics.FromImage(sharedImage);
        }
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75603665));
        this.initialState = this.Recorder().PushState();
        if (this.pageTransform != null && this.isTransformEnabled)
        {
            this.pageTransformApplied = true;
            this.Recorder().WriteTextMatrix(this.pageTransform);
        }
    }

    /// <summary>
    /// Unwinds the canvas to the state pushed by BeginRecording and disposes the GDI+ context.
    /// OnError calls this too, so a failed replay still returns the canvas to that state.
    /// </summary>
    public void ReleaseResources()
    {
        if (this.initialState != null)
        {
            this.Recorder().WriteTextRaw(StringResolver.Decode(-75603651));
            this.Recorder().RestoreState(this.initialState);
        }
        if (this.graphics != null)
        {
            this.graphics.Dispose();
        }
    }

    public void OnError(Exception error)
    {
        this.ReleaseResources();
    }

    /// <summary>
    /// Drops the canvas and GDI+ references and clears the font caches, including the shared
    /// document's cache. It does not restore canvas state, so ReleaseResources must be called
    /// first.
    /// </summary>
    public void Dispose()
    {
        this.pageCanvas = null;
        this.clipStateClosed = true;
        this.graphics = null;
        this.fontCache.Clear();
        if (this.ImageCache() != null)
        {
            this.ImageCache().GetImageCache().Clear();
        }
    }

    /// <summary>
    /// Case-insensitive search of the private font families. Returns -1 when there is no registry,
    /// no private collection, a null name or no match.
    /// </summary>
    internal int FindFontFamilyIndex(string familyName)
    {
        var index = -1;
        if (this.FontResources() != null)
        {
            if (this.FontResources().GetPrivateFonts() != null && familyName != null)
            {
                var families = this.FontResources().GetPrivateFonts().Families;
                for (var i = 0; i < families.Length; i++)
                {
                    if (families[i].Name.ToLower() == familyName.ToLower())
                    {
                        index = i;
                        break;
                    }
                }
            }
        }
        return index;
    }

    /// <summary>
    /// Builds the page matrix: the scale first, then the translation with Y negated, so offset (10,
    /// 20) translates by (10, -20). An empty scale or offset skips that step.
    /// </summary>
    internal void SetPageTransform(PointF offset, SizeF scale)
    {
        this.pageTransform = new MatrixTransform3();
        if (!scale.IsEmpty)
        {
            this.pageTransform.Scale(scale);
        }
        if (!offset.IsEmpty)
        {
            this.pageTransform.Translate(offset.X, -offset.Y);
        }
    }

    internal void SetClipBounds(RectangleF bounds)
    {
        this.pageCanvas.SaveClipBounds(bounds);
    }

    /// <summary>
    /// Clip groups nest inside transform groups, so the clip group is closed first. The previous
    /// transform group is popped unless none is open or a restore has already removed it, and a new
    /// group is pushed for the caller's transform commands.
    /// </summary>
    private void BeginTransformState()
    {
        this.CloseClipState();
        this.Recorder().WriteTextRaw(StringResolver.Decode(-75620659));
        this.clipPathActive = false;
        if (!this.transformStateClosed && !this.stateRestored)
        {
            this.Recorder().PopState();
        }
        else
        {
            this.transformStateClosed = false;
            this.stateRestored = false;
        }
        this.Recorder().PushState();
    }

    private void MarkClipDirty()
    {
        this.stateDirty = true;
    }

    /// <summary>
    /// Writes the GDI+ clip as a canvas clip path with its fill rule. For two specific font names
    /// in italics, the first and fourth path points move left by a tenth of the font size, which is
    /// 2 units for size 20. That adjustment needs at least four points.
    /// </summary>
    private void ApplyClip()
    {
        var clipPath = this.BuildClipPath();
        if (clipPath != null)
        {
            var points = clipPath.PathPoints;
            var types = clipPath.PathTypes;
            var fillRule = this.ToFillMode(clipPath);
            if (this.CurrentFont() != null)
            {
                if (this.CurrentFont().Name.Equals(StringResolver.Decode(-75620656)) || this.CurrentFont().Name.Equals(StringResolver.Decode(-75602387)))
                {
                    if (this.CurrentFont().Italic)
                    {
                        var first = points[0];
                        first.X = first.X - this.CurrentFont().Size / 10f;
                        var fourth = points[3];
                        fourth.X = fourth.X - this.CurrentFont().Size / 10f;
                        points[0] = first;
                        points[3] = fourth;
                    }
                }
            }
            var bezierPath = new BezierPath(points, types);
            this.Recorder().ClipPathWithRule(bezierPath, fillRule);
        }
    }

    private FillMode2 ToFillMode(GraphicsPath path)
    {
        if (path == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75620639));
        }
        if (path.FillMode == FillMode.Winding)
        {
            return FillMode2.Winding;
        }
        return FillMode2.Alternate;
    }

    /// <summary>
    /// Returns null when the GDI+ clip is empty or infinite, so no clip is written. Without a
    /// pending rectangle, region scans are taken in identity space unless both bound coordinates
    /// are negative, in which case the current transform is used. Several scans become several
    /// rectangles, and a single scan becomes the clip bounds.
    /// </summary>
    private GraphicsPath BuildClipPath()
    {
        GraphicsPath path = null;
        var clip = this.TargetGraphics().Clip;
        var bounds = this.TargetGraphics().ClipBounds;
        // While lines are being drawn, a clip origin from SetClipRegion that lies left of or above
        // the bounds replaces their location, and the size is kept.
        if (this.drawingLines && this.clipOrigin != PointF.Empty)
        {
            if (bounds.X > this.clipOrigin.X || bounds.Y > this.clipOrigin.Y)
            {
                bounds = new RectangleF(this.clipOrigin, bounds.Size);
            }
        }
        if (!clip.IsEmpty(this.TargetGraphics()) && !clip.IsInfinite(this.TargetGraphics()))
        {
            this.clipPathActive = true;
            path = new GraphicsPath(FillMode.Winding);
            var pending = this.ClipRectangle();
            if (pending.X == 0f && pending.Y == 0f && pending.Width == 0f && pending.Height == 0f)
            {
                RectangleF[] scans;
                if (!(bounds.X < 0f) || !(bounds.Y < 0f))
                {
                    scans = clip.GetRegionScans(new Matrix());
                }
                else
                {
                    scans = clip.GetRegionScans(this.TargetGraphics().Transform);
                }
                if (scans.Length > 1)
                {
                    path.AddRectangles(scans);
                }
                else
                {
                    path.AddRectangle(bounds);
                }
            }
            else if ((int)pending.Width == (int)bounds.Width || (int)pending.Height == (int)bounds.Height)
            {
                path.AddRectangle(pending);
                this.ClipRectangle(RectangleF.Empty);
            }
            else
            {
                path.AddRectangle(bounds);
                this.ClipRectangle(RectangleF.Empty);
            }
        }
        return path;
    }

    /// <summary>
    /// Produces the style part of font stream keys. Exact Bold or Italic map to their own names,
    /// and Bold plus Italic with any underline or strikeout maps to 'BoldItalic'. Every other
    /// combination maps to 'Regular'.
    /// </summary>
    private string GetStyleName(Font font)
    {
        var name = string.Empty;
        if (font != null)
        {
            switch (font.Style)
            {
                case FontStyle.Bold:
                    name = FontStyle.Bold.ToString();
                    break;
                case FontStyle.Italic:
                    name = FontStyle.Italic.ToString();
                    break;
                case FontStyle.Bold | FontStyle.Italic:
                case FontStyle.Bold | FontStyle.Italic | FontStyle.Underline:
                case FontStyle.Bold | FontStyle.Italic | FontStyle.Strikeout:
                case FontStyle.Bold | FontStyle.Italic | FontStyle.Underline | FontStyle.Strikeout:
                    name = FontStyle.Bold.ToString() + FontStyle.Italic.ToString();
                    break;
                default:
                    name = FontStyle.Regular.ToString();
                    break;
            }
        }
        return name;
    }

    /// <summary>
    /// Decides whether to embed, then looks the font up in order: first a stream in fontResources,
    /// then, unless PdfDocument2 auto-compress is on, the shared document cache or the local
    /// fontCache keyed by GetFontKey. On a miss it creates and caches a new PdfFont2. Embedding is
    /// forced by nonzero conformance, the primary pass, TextValue.acky on the name or the text,
    /// non-native or right-to-left text, vertical text, or the listed family names.
    /// </summary>
    private MeasuredText GetFont(string text, Font font)
    {
        var embed = false;
        if (text == null)
        {
            throw new ArgumentNullException("text");
        }
        if (font == null)
        {
            throw new ArgumentNullException("font");
        }
        if ((int)PdfDocument2.conformance != 0 || this.IsPrimaryPass())
        {
            embed = true;
        }
        else if (TextValue.acky(font.Name))
        {
            embed = true;
        }
        else if (TextValue.acky(text))
        {
            embed = true;
        }
        if (this.ForceNonNativeText() || this.isRightToLeft)
        {
            embed = true;
        }
        var size = font.Size;
        if (font.Name == "HTMLBrowser" || (font.Name == "SevenSegment" || font.Name.ToLower() == "arial" || font.Name.ToLower() == "arial narrow" || font.Name.ToLower() == "tahoma" || font.Name.ToLower() == "verdana" || font.Name.ToLower() == "calibri" || font.Name.ToLower() == "times new roman" || font.Name.ToLower() == "comic sans ms" || font.Name.Contains("Barcode") || font.Name.ToLower() == "courier new"))
        {
            embed = true;
        }
        if (this.IsVerticalText())
        {
            embed = true;
        }
        MeasuredText result = null;
        if (this.FontResources() != null && this.FontResources().GetFontStreams() != null && this.FontResources()
                .GetFontStreams()
                .ContainsKey((font.Name + "_" + this.GetStyleName(font)).ToLower()))
        {
            // The same stored stream object serves every lookup, so it is rewound before each
            // read.
            var stream = this.FontResources().GetFontStreams()[(font.Name + "_" + this.GetStyleName(font)).ToLower()];
            stream.Position = 0L;
            result = new PdfFont2(stream, size, true, (FontStyle2)font.Style);
        }
        else if (!PdfDocument2.GetAutoCompress())
        {
            if (this.ImageCache() != null)
            {
                var key = this.GetFontKey(font, embed);
                if (this.ImageCache().GetImageCache().ContainsKey(key))
                {
                    // A cache hit builds a new PdfFont2 over the cached one, combined with the
                    // requested font.
                    result = new PdfFont2(this.ImageCache().GetImageCache()[key], font, true, this.IsVerticalText());
                }
                else
                {
                    result = new PdfFont2(font, size, embed, false, this.IsVerticalText(), true);
                    this.ImageCache().GetImageCache().Add(key, result as PdfFont2);
                }
            }
            else
            {
                var key2 = this.GetFontKey(font, embed);
                if (this.fontCache.ContainsKey(key2))
                {
                    result = new PdfFont2(this.fontCache[key2], font, true, this.IsVerticalText());
                }
                else
                {
                    result = new PdfFont2(font, size, embed, false, this.IsVerticalText(), true);
                    this.fontCache.Add(key2, result as PdfFont2);
                }
            }
        }
        else
        {
            // With auto-compress on, nothing is cached and a new font is built on every call.
            result = new PdfFont2(font, size, embed, false, this.IsVerticalText(), true);
        }
        // Once any embedded font is requested, usesEmbeddedFont stays true, because this class
        // never clears it. Formatted DrawString reads it.
        if (embed)
        {
            this.usesEmbeddedFont = true;
        }
        return result;
    }

    /// <summary>
    /// Same lookup as GetFont, but it uses the caller's embed flag, applies none of the embedding
    /// rules and does not set usesEmbeddedFont.
    /// </summary>
    internal MeasuredText GetFontSource(Font font, bool embed)
    {
        MeasuredText result = null;
        if (this.FontResources() != null && this.FontResources().GetFontStreams() != null && this.FontResources().GetFontStreams().ContainsKey((font.Name + "_" + this.GetStyleName(font)).ToLower()))
        {
            var stream = this.FontResources().GetFontStreams()[(font.Name + "_" + this.GetStyleName(font)).ToLower()];
            stream.Position = 0L;
            result = new PdfFont2(stream, font.Size, true, (FontStyle2)font.Style);
        }
        else if (!PdfDocument2.GetAutoCompress())
        {
            if (this.ImageCache() != null)
            {
                var key = this.GetFontKey(font, embed);
                if (this.ImageCache().GetImageCache().ContainsKey(key))
                {
                    result = new PdfFont2(this.ImageCache().GetImageCache()[key], font, true, this.IsVerticalText());
                }
                else
                {
                    result = new PdfFont2(font, font.Size, embed, false, this.IsVerticalText(), true);
                    this.ImageCache().GetImageCache().Add(key, result as PdfFont2);
                }
            }
            else
            {
                var key2 = this.GetFontKey(font, embed);
                if (this.fontCache.ContainsKey(key2))
                {
                    result = new PdfFont2(this.fontCache[key2], font, true, this.IsVerticalText());
                }
                else
                {
                    result = new PdfFont2(font, font.Size, embed, false, this.IsVerticalText(), true);
                    this.fontCache.Add(key2, result as PdfFont2);
                }
            }
        }
        else
        {
            result = new PdfFont2(font, font.Size, embed, false, this.IsVerticalText(), true);
        }
        return result;
    }

    /// <summary>
    /// Non-bold styles are keyed as name plus style plus embed flag, so embedded Arial Italic gives
    /// 'ArialItalicTrue'. Styles containing Bold go through GetUnderlineFontKey, which drops the
    /// underline flag, so embedded Arial Bold with Underline gives 'ArialBoldTrue'.
    /// </summary>
    private string GetFontKey(Font font, bool embed)
    {
        var text = string.Empty;
        var style = font.Style;
        if (style.ToString().ToLower().Contains("bold"))
        {
            text = this.GetUnderlineFontKey(font.Name, font.Style, embed);
        }
        else
        {
            var name = font.Name;
            text = name + style.ToString() + embed.ToString();
        }
        return text;
    }

    private string GetUnderlineFontKey(string fontName, FontStyle fontStyle, bool embed)
    {
        var text = string.Empty;
        if (fontStyle == FontStyle.Underline)
        {
            text = fontName + FontStyle.Regular.ToString() + embed.ToString();
        }
        else if (fontStyle == (FontStyle.Bold | FontStyle.Underline) || fontStyle == FontStyle.Bold)
        {
            text = fontName + FontStyle.Bold.ToString() + embed.ToString();
        }
        else if (fontStyle == (FontStyle.Italic | FontStyle.Underline))
        {
            text = fontName + FontStyle.Italic.ToString() + embed.ToString();
        }
        else if (fontStyle == (FontStyle.Bold | FontStyle.Italic | FontStyle.Underline) || fontStyle == (FontStyle.Bold | FontStyle.Italic))
        {
            text = fontName + FontStyle.Bold.ToString() + FontStyle.Italic.ToString() + embed.ToString();
        }
        return text;
    }

    private bool MatchesSymbolPattern(string text)
    {
        var pattern = "^[^\\!-\\/\\:-\\@\\[-\\`\\{-\\~=<>\\u00A1\\u00A6-\\u00A9\\u00AB-\\u00AC\\u00AE-\\u00B1\\u00B6\\u00BB\\u00BF\\u00D7\\u00F7\\w\\s\\p{L}]*$";
        return Regex.IsMatch(text, pattern);
    }

    /// <summary>
    /// Runs before each draw and does nothing until the state is dirty. It closes the previous clip
    /// group, and pops once more when the transform equals appliedTransform with restoreOnTransform
    /// set, or when restorePending is set for a shape fill. It then pushes a new clip group,
    /// rewrites the transform with its Y offset negated in those same cases (in the first case only
    /// when the transform differs from unitTransform), and writes the clip.
    /// </summary>
    private void ApplyPendingClip()
    {
        if (!this.stateDirty)
        {
            return;
        }
        this.CloseClipState();
        if (object.Equals(this.TargetGraphics().Transform, this.appliedTransform) && this.restoreOnTransform || this.restorePending && this.shapePath != null)
        {
            this.Recorder().PopState();
        }
        this.clipStateClosed = false;
        this.Recorder().WriteTextRaw("BCCL");
        this.Recorder().PushState();
        if (object.Equals(this.TargetGraphics().Transform, this.appliedTransform) && (this.restoreOnTransform && !this.TargetGraphics().Transform.Equals(this.unitTransform)) || this.restorePending && this.shapePath != null)
        {
            this.transformPushed = true;
            var transform = new MatrixTransform3();
            transform.SetMatrix(new Matrix(this.TargetGraphics().Transform.Elements[0], this.TargetGraphics().Transform.Elements[1], this.TargetGraphics().Transform.Elements[2], this.TargetGraphics().Transform.Elements[3], this.TargetGraphics().Transform.Elements[4], -this.TargetGraphics().Transform.Elements[5]));
            this.Recorder().WriteTextMatrix(transform);
        }
        this.ApplyClip();
        this.stateDirty = false;
    }

    private void MarkStateDirty()
    {
        this.stateDirty = true;
    }

    /// <summary>
    /// A triangle cap is a filled triangle whose base spans the pen width at the tip and whose apex
    /// extends half the width beyond it. For tip (10,0), previous point (0,0) and half width 2, the
    /// points are (10,-2), (12,0) and (10,2). A round cap fills an ellipse of half-width size whose
    /// box starts at the tip. A custom cap is drawn only while customCapMetrics has a nonzero
    /// scale.
    /// </summary>
    private void DrawLineCap(LineCap cap, PointF[] points, int fromIndex, int tipIndex, float halfWidth, CloneableNode brush)
    {
        if (cap == LineCap.Triangle)
        {
            var tip = points[tipIndex];
            var from = points[fromIndex];
            var x = tip.X;
            var y = tip.Y;
            var dx = x - from.X;
            var dy = y - from.Y;
            var length = (float)Math.Sqrt((double)(dx * dx + dy * dy));
            var unitX = dx / length;
            var offsetX = dy / length * halfWidth;
            var offsetY = unitX * halfWidth;
            var leftX = x - offsetX;
            var leftY = y + offsetY;
            var rightX = x + offsetX;
            var rightY = y - offsetY;
            var apexX = x + offsetY;
            var apexY = y + offsetX;
            var right = new PointF(rightX, rightY);
            var left = new PointF(leftX, leftY);
            var apex = new PointF(apexX, apexY);
            var triangle = new[] { right, apex, left };
            this.Recorder().FillPolyline(brush, triangle);
            return;
        }
        if (cap == LineCap.Round)
        {
            var size = new SizeF(halfWidth, halfWidth);
            var rect = new RectangleF(points[tipIndex], size);
            this.Recorder().FillEllipse(brush, rect);
            return;
        }
        if (cap != LineCap.Custom)
        {
            return;
        }
        if (this.customCapMetrics.primaryScale != 0f)
        {
            this.DrawCustomCap(cap, points, fromIndex, tipIndex, halfWidth, brush);
            this.customCapMetrics.ResetValues();
        }
    }

    /// <summary>
    /// Builds two wing points by rotating the direction vector, scaled to primaryScale, by a fixed
    /// angle each way and subtracting the results from the tip, so the wings sit behind it.
    /// primaryCount 0 draws the wings as two lines from the tip, 1 fills the tip and wings as a
    /// triangle, and any other count draws nothing.
    /// </summary>
    private void DrawCustomCap(LineCap cap, PointF[] points, int fromIndex, int tipIndex, float halfWidth, CloneableNode brush)
    {
        var tip = points[tipIndex];
        var from = points[fromIndex];
        var cos = Math.Cos(0.5235987755982988);
        var sin = Math.Sin(0.5235987755982988);
        var x = tip.X;
        var y = tip.Y;
        var dx = x - from.X;
        var dy = y - from.Y;
        var length = (float)Math.Sqrt((double)(dx * dx + dy * dy));
        var unitX = dx / length;
        var scaledY = dy / length * this.customCapMetrics.primaryScale;
        var scaledX = unitX * this.customCapMetrics.primaryScale;
        var left = new PointF((float)(x - (scaledX * cos + scaledY * -sin)),
            (float)(y - (scaledX * sin + scaledY * cos)));
        var right = new PointF((float)(x - (scaledX * cos + scaledY * sin)),
            (float)(y - (scaledX * -sin + scaledY * cos)));
        if (this.customCapMetrics.primaryCount == 0)
        {
            var pen = new Pen2(brush);
            this.Recorder().DrawLine(pen, new PointF(x, y), left);
            this.Recorder().DrawLine(pen, new PointF(x, y), right);
            return;
        }
        if (this.customCapMetrics.primaryCount == 1)
        {
            var arrow = new[]
                { new PointF(x, y), left, right };
            this.Recorder().FillPolyline(brush, arrow);
        }
    }

    /// <summary>
    /// Returns the shrink factor that fits the text into the layout width, and outputs the measured
    /// size, or the layout size when the text is empty. Only a positive width below the large float
    /// bound counts, and text that already fits returns 1. For example, a 90-wide layout with
    /// 120-wide text gives 0.75.
    /// </summary>
    private float ComputeTextScale(string text, MeasuredText font, RectangleF layout, out SizeF textSize, Paragraph2 paragraph)
    {
        if (text == null)
        {
            throw new ArgumentNullException("text");
        }
        if (font == null)
        {
            throw new ArgumentNullException("stdFont");
        }
        var scale = 1f;
        textSize = layout.Size;
        if (text.Length > 0)
        {
            if (paragraph == null)
            {
                paragraph = new Paragraph2();
            }
            // Text ending in a non-breaking space locks the paragraph, except right-to-left text
            // that fails TextValue.acky and contains Arabic letters. A null paragraph is replaced
            // by a local one here, so the caller never sees that lock.
            if (text.EndsWith("\u00A0"))
            {
                if (paragraph.GetFill() == TextDirection.RightToLeft && text.Length > 0 && !TextValue.acky(text))
                {
                    if (!Regex.IsMatch(text, "\\p{IsArabic}", RegexOptions.IgnoreCase))
                    {
                        paragraph.SetLocked(true);
                    }
                    else
                    {
                        paragraph.SetLocked(false);
                    }
                }
                else
                {
                    paragraph.SetLocked(true);
                }
            }
            textSize = font.MeasureTextWithFormat(text, paragraph);
            if (layout.Width > 0f && layout.Width < 2.14748365E+09f && textSize.Width > layout.Width && textSize.Width > 0f)
            {
                scale = layout.Width / textSize.Width;
            }
        }
        return scale;
    }

    /// <summary>
    /// World, and any other unit without a case, falls back to points.
    /// </summary>
    private MeasureUnit2 ToMeasureUnit(GraphicsUnit unit)
    {
        switch (unit)
        {
            case GraphicsUnit.Display:
                return MeasureUnit2.Pixel;
            case GraphicsUnit.Document:
                return MeasureUnit2.Document;
            case GraphicsUnit.Inch:
                return MeasureUnit2.Inch;
            case GraphicsUnit.Millimeter:
                return MeasureUnit2.Millimeter;
            case GraphicsUnit.Pixel:
                return MeasureUnit2.Pixel;
            case GraphicsUnit.Point:
                return MeasureUnit2.Point;
        }
        return MeasureUnit2.Point;
    }

    /// <summary>
    /// Same mapping as the two-argument overload, plus handling for compound pens. Their brush
    /// becomes a square tile whose side is 2 raised to the rounded log2 of the width plus one, so
    /// width 3 gives 8 and width 1 gives 2. Two band lines are drawn in the tile, horizontally or
    /// vertically. Clears shapeBounds and shapePath at the end so the next brush conversion does
    /// not reuse them.
    /// </summary>
    private Pen2 CreatePen(Pen pen, out float alpha, bool vertical)
    {
        Pen2 pdfPen;
        try
        {
            pdfPen = new Pen2(pen.Color);
        }
        catch (ArgumentException)
        {
            pdfPen = new Pen2(Color.Empty);
        }
        pdfPen.DashStyle(EmfRecordingGraphics.ToDashStyle(pen.DashStyle));
        if (pdfPen.DashStyle() != DashKind.Solid)
        {
            pdfPen.Width(pen.DashOffset);
            pdfPen.DashPattern(pen.DashPattern);
        }
        pdfPen.StartCap(EmfRecordingGraphics.ToCapStyle(pen.StartCap));
        pdfPen.StartCap(EmfRecordingGraphics.ToCapStyle(pen.EndCap));
        pdfPen.EndCap(EmfRecordingGraphics.ToJoinStyle(pen.LineJoin));
        pdfPen.MiterLimit(pen.MiterLimit);
        pdfPen.DashScale(pen.Width);
        try
        {
            var color = pen.Color;
            alpha = color.A / 255f;
        }
        catch (ArgumentException)
        {
            alpha = 0f;
        }
        if (pen.Brush != null)
        {
            float brushAlpha;
            var brush = this.CreateBrush(pen.Brush, out brushAlpha);
            var solid = brush as ColorStyle;
            if (solid != null && solid.GetColor().GetAlphaByte() != 0 || solid == null)
            {
                pdfPen.Brush(brush);
                alpha = brushAlpha;
            }
            if (pen.CompoundArray.Length != 0)
            {
                var width = pen.Width;
                var tileSize = (float)Math.Pow(2d, Math.Round(Math.Log(pen.Width, 2d)) + 1d);
                var tile = new LayoutItem3(new SizeF(tileSize, tileSize));
                var linePen = new Pen2(brush);
                linePen.DashScale((pen.CompoundArray[1] - pen.CompoundArray[0]) * width);
                if (!vertical)
                {
                    tile.GetBuilder().DrawLineSegment(linePen, 0f, linePen.DashScale(), tileSize, linePen.DashScale());
                }
                else
                {
                    tile.GetBuilder().DrawLineSegment(linePen, 0f, linePen.DashScale(), 0f, tileSize);
                }
                linePen.DashScale((pen.CompoundArray[1] - pen.CompoundArray[0]) * width);
                if (!vertical)
                {
                    tile.GetBuilder().MoveTo(0f, pen.Width);
                    tile.GetBuilder().DrawLineSegment(linePen, 0f, linePen.DashScale() / 2f, tileSize, linePen.DashScale() / 2f);
                }
                else
                {
                    tile.GetBuilder().MoveTo(pen.Width, 0f);
                    tile.GetBuilder().DrawLineSegment(linePen, linePen.DashScale() / 2f, linePen.DashScale(), linePen.DashScale() / 2f, tileSize);
                }
                pdfPen.Brush(tile);
            }
        }
        if (this.shapeBounds != RectangleF.Empty)
        {
            this.shapeBounds = RectangleF.Empty;
        }
        if (this.shapePath != null)
        {
            this.shapePath = null;
        }
        return pdfPen;
    }

    /// <summary>
    /// Converts a GDI+ brush to a canvas style and returns its alpha. Solid colors convert
    /// directly, textures become a tile of the image size, linear gradients become a GradientBrush2
    /// with a computed matrix, hatches go through CreateHatchBrush, and path gradients are
    /// rasterised by GDI+. Other brush types, and null, throw ArgumentException. shapeBounds and
    /// shapePath are cleared on return, so fill methods must set them right before converting.
    /// </summary>
    private CloneableNode CreateBrush(Brush brush, out float alpha)
    {
        CloneableNode result = null;
        var solidBrush = brush as SolidBrush;
        var textureBrush = brush as TextureBrush;
        var linearGradientBrush = brush as LinearGradientBrush;
        var hatchBrush = brush as HatchBrush;
        var pathGradientBrush = brush as PathGradientBrush;
        alpha = 1f;
        if (solidBrush != null)
        {
            result = new ColorStyle((DeviceColor)solidBrush.Color);
            var color = solidBrush.Color;
            alpha = color.A / 255f;
        }
        else if (textureBrush != null)
        {
            var image = textureBrush.Image;
            var source = ImageSource2.Create(image);
            var tile = new LayoutItem3(image.Size);
            if (source is FrameImage)
            {
                var bitmap = image as Bitmap;
                var frame = source as FrameImage;
                // Transparency of paletted or 32-bit bitmaps is carried by a separate reader
                // attached to the frame, when one can be built.
                var reader = this.GetTransparencyReader(bitmap);
                if (reader != null)
                {
                    frame.SetFrameProvider(reader);
                }
                tile.GetBuilder().DrawImageSized(frame, PointF.Empty, image.Size);
            }
            else
            {
                tile.GetBuilder().DrawImageSized(source, PointF.Empty, image.Size);
            }
            result = tile;
        }
        else if (linearGradientBrush != null)
        {
            // The gradient angle is read from the brush matrix as the Atan2 of (m21 - m12, m11 +
            // m22), scaled and rounded, then folded. A positive value a becomes 360 - a, a
            // negative value below -90 becomes -(a + 1), and other negatives are simply negated.
            // For example, -120 gives 119 and -45 gives 45.
            var rectangle = linearGradientBrush.Rectangle;
            var angle = 0f;
            var m11 = linearGradientBrush.Transform.Elements[0];
            var m12 = linearGradientBrush.Transform.Elements[1];
            var m21 = linearGradientBrush.Transform.Elements[2];
            var m22 = linearGradientBrush.Transform.Elements[3];
            var numerator = m21 - m12;
            var denominator = m11 + m22;
            var radians = Math.Atan2(numerator, denominator);
            angle = Convert.ToSingle(Math.Round(57.29577951308232 * radians));
            if (angle > 0f)
            {
                angle = 360f - angle;
            }
            if (angle < 0f)
            {
                if (angle < -90f)
                {
                    angle = -(angle + 1f);
                }
                else
                {
                    angle = -angle;
                }
            }
            // Without an active clip path, a shape wider than the brush rectangle replaces it.
            // shapeBounds is used only when it starts at (0,0); otherwise the min/max box of
            // shapePath's points is used.
            if (!this.clipPathActive)
            {
                var shapeRect = default(RectangleF);
                if (this.shapeBounds != RectangleF.Empty)
                {
                    if (this.shapeBounds.X == 0f && this.shapeBounds.Y == 0f)
                    {
                        shapeRect = this.shapeBounds;
                    }
                }
                else if (this.shapePath != null)
                {
                    var minY = this.shapePath.PathPoints[0].Y;
                    var maxY = this.shapePath.PathPoints[0].Y;
                    var minX = this.shapePath.PathPoints[0].X;
                    var maxX = this.shapePath.PathPoints[0].X;
                    foreach (var point in this.shapePath.PathPoints)
                    {
                        minY = Math.Min(point.Y, minY);
                        maxY = Math.Max(point.Y, maxY);
                        minX = Math.Min(point.X, minX);
                        maxX = Math.Max(point.X, maxX);
                    }
                    shapeRect = new RectangleF(minX, minY, maxX - minX, maxY - minY);
                }
                if (rectangle.Width < shapeRect.Width)
                {
                    rectangle = shapeRect;
                }
            }
            var startColor = Color.Empty;
            var endColor = Color.Empty;
            var linearColors = linearGradientBrush.LinearColors;
            ColorBlend colorBlend = null;
            if (linearColors != null)
            {
                startColor = linearColors[0];
                endColor = linearColors[1];
            }
            // A black first color with TileFlipX wrap mode swaps the two end colors.
            if (startColor.R == 0 && startColor.G == 0 && startColor.B == 0 && linearGradientBrush.WrapMode == WrapMode.TileFlipX)
            {
                startColor = linearColors[1];
                endColor = linearColors[0];
            }
            // When no Blend is set, interpolation colors are used instead. Entries with alpha 0
            // but nonzero red, green and blue become Color.Transparent, and averageAlpha is set
            // once more than one such entry is outnumbered by the others. Errors while reading
            // Blend or InterpolationColors are swallowed, leaving the two linear colors.
            var averageAlpha = false;
            try
            {
                if (linearGradientBrush.Blend == null)
                {
                    colorBlend = linearGradientBrush.InterpolationColors;
                    if (colorBlend != null)
                    {
                        var transparentCount = 0;
                        var opaqueCount = 0;
                        var colorCount = colorBlend.Colors.Length;
                        for (var i = 0; i < colorCount; i++)
                        {
                            var blendColor = colorBlend.Colors[i];
                            if (blendColor.A == 0 && blendColor.R != 0 && blendColor.G != 0 && blendColor.B != 0)
                            {
                                transparentCount++;
                                colorBlend.Colors[i] = Color.Transparent;
                                if (transparentCount > 1 && opaqueCount > transparentCount)
                                {
                                    averageAlpha = true;
                                }
                            }
                            else
                            {
                                opaqueCount++;
                            }
                        }
                        startColor = colorBlend.Colors[0];
                        endColor = colorBlend.Colors[colorCount - 1];
                    }
                }
            }
            catch
            {
            }
            // Matrices are laid out as 3x3 row-vector arrays: elements 0 to 3 fill the 2x2 part
            // and elements 4 and 5 the bottom row. The world matrix has its Y offset negated, is
            // multiplied by the page matrix when that was written, and then by the canvas text
            // matrix.
            var textMatrix = new float[3, 3];
            var gradient = new GradientBrush2(rectangle, (DeviceColor)startColor, (DeviceColor)endColor, angle);
            var transform = new MatrixTransform3();
            transform.SetMatrix(this.pageCanvas.GetTextMatrix().GetMatrix());
            var pageMatrix = new float[3, 3];
            var worldMatrix = new float[3, 3];
            var product = new float[3, 3];
            textMatrix[0, 0] = transform.GetMatrix().Elements[0];
            textMatrix[0, 1] = transform.GetMatrix().Elements[1];
            textMatrix[1, 0] = transform.GetMatrix().Elements[2];
            textMatrix[1, 1] = transform.GetMatrix().Elements[3];
            textMatrix[2, 0] = transform.GetMatrix().Elements[4];
            textMatrix[2, 1] = transform.GetMatrix().Elements[5];
            textMatrix[0, 2] = 0f;
            textMatrix[1, 2] = 0f;
            textMatrix[2, 2] = 1f;
            var worldTransform = new MatrixTransform3();
            worldTransform.SetMatrix(this.TargetGraphics().Transform);
            worldMatrix[0, 0] = this.TargetGraphics().Transform.Elements[0];
            worldMatrix[0, 1] = this.TargetGraphics().Transform.Elements[1];
            worldMatrix[1, 0] = this.TargetGraphics().Transform.Elements[2];
            worldMatrix[1, 1] = this.TargetGraphics().Transform.Elements[3];
            worldMatrix[2, 0] = this.TargetGraphics().Transform.Elements[4];
            worldMatrix[2, 1] = -this.TargetGraphics().Transform.Elements[5];
            worldMatrix[0, 2] = 0f;
            worldMatrix[1, 2] = 0f;
            worldMatrix[2, 2] = 1f;
            if (this.pageTransform != null && this.pageTransformApplied)
            {
                var combined = new float[3, 3];
                pageMatrix[0, 0] = this.pageTransform.GetMatrix().Elements[0];
                pageMatrix[0, 1] = this.pageTransform.GetMatrix().Elements[1];
                pageMatrix[1, 0] = this.pageTransform.GetMatrix().Elements[2];
                pageMatrix[1, 1] = this.pageTransform.GetMatrix().Elements[3];
                pageMatrix[0, 2] = 0f;
                pageMatrix[1, 2] = 0f;
                pageMatrix[2, 2] = 1f;
                pageMatrix[2, 0] = this.pageTransform.GetMatrix().Elements[4];
                pageMatrix[2, 1] = this.pageTransform.GetMatrix().Elements[5];
                if (!object.ReferenceEquals(this.TargetGraphics().Transform, this.pageTransform.GetMatrix()))
                {
                    for (var i = 0; i < 3; i++)
                    {
                        for (var j = 0; j < 3; j++)
                        {
                            for (var k = 0; k < 3; k++)
                            {
                                product[i, j] += worldMatrix[i, k] * pageMatrix[k, j];
                            }
                        }
                    }
                }
                for (var i = 0; i < 3; i++)
                {
                    for (var j = 0; j < 3; j++)
                    {
                        for (var k = 0; k < 3; k++)
                        {
                            combined[i, j] += product[i, k] * textMatrix[k, j];
                        }
                    }
                }
                var matrix = new Matrix(combined[0, 0], combined[0, 1], combined[1, 0], combined[1, 1], combined[2, 0], combined[2, 1]);
                transform.SetMatrix(matrix);
                gradient.aisd(transform);
            }
            else
            {
                for (var i = 0; i < 3; i++)
                {
                    for (var j = 0; j < 3; j++)
                    {
                        for (var k = 0; k < 3; k++)
                        {
                            product[i, j] += worldMatrix[i, k] * textMatrix[k, j];
                        }
                    }
                }
                // Without a page transform, the Y offset is rescaled to the shape's top relative
                // to the clip bottom. With clip bottom 200, product offset 400 and shape top 50,
                // the ratio is 0.5, the offset 150 and the new value 300. If the clip bottom is 0,
                // a nonzero offset becomes infinite and the canvas text matrix is used instead.
                var clipBounds = this.TargetGraphics().ClipBounds;
                var clipBottom = clipBounds.Height + clipBounds.Y;
                var verticalRatio = clipBottom / product[2, 1];
                var offsetY = 0f;
                if (this.shapePath != null)
                {
                    offsetY = this.shapePath.PathPoints[0].Y;
                    foreach (var point in this.shapePath.PathPoints)
                    {
                        offsetY = Math.Min(point.Y, offsetY);
                    }
                    offsetY = clipBottom - offsetY;
                    verticalRatio = offsetY / verticalRatio;
                    product[2, 1] = verticalRatio;
                }
                else if (this.shapeBounds.Y >= 0f)
                {
                    offsetY = clipBottom - this.shapeBounds.Y;
                    verticalRatio = offsetY / verticalRatio;
                    product[2, 1] = verticalRatio;
                }
                // With a clip path, X is rescaled the same way from the clip width when the offset
                // is positive. Otherwise it becomes the shape's left edge as a fraction of the
                // visible clip width, or 0.
                if (this.clipPathActive)
                {
                    var clipWidth = this.TargetGraphics().ClipBounds.Width;
                    if (product[2, 0] > 0f)
                    {
                        var horizontalRatio = clipWidth / product[2, 0];
                        var offsetX = 0f;
                        if (this.shapePath != null)
                        {
                            offsetX = this.shapePath.PathPoints[0].X;
                            foreach (var point in this.shapePath.PathPoints)
                            {
                                offsetX = Math.Min(point.X, offsetX);
                            }
                            horizontalRatio = (clipWidth - offsetX) / horizontalRatio;
                            product[2, 0] = horizontalRatio;
                        }
                        else if (this.shapeBounds.X >= 0f)
                        {
                            offsetX = clipWidth - this.shapeBounds.X;
                            horizontalRatio = offsetX / horizontalRatio;
                            product[2, 0] = horizontalRatio;
                        }
                    }
                    else if (this.TargetGraphics() != null)
                    {
                        if (this.shapePath != null && this.TargetGraphics().VisibleClipBounds.Width > 0f)
                        {
                            var minX = this.shapePath.PathPoints[0].X;
                            foreach (var point in this.shapePath.PathPoints)
                            {
                                minX = Math.Min(point.X, minX);
                            }
                            product[2, 0] = minX / this.TargetGraphics().VisibleClipBounds.Width;
                        }
                        else if (this.shapeBounds.X > 0f && this.TargetGraphics().VisibleClipBounds.Width > 0f)
                        {
                            product[2, 0] = this.shapeBounds.X / this.TargetGraphics().VisibleClipBounds.Width;
                        }
                        else
                        {
                            product[2, 0] = 0f;
                        }
                    }
                }
                var matrix2 = new Matrix(product[0, 0], product[0, 1], product[1, 0], product[1, 1], product[2, 0], product[2, 1]);
                transform.SetMatrix(matrix2);
                if (float.IsInfinity(matrix2.Elements[5]))
                {
                    transform.SetMatrix(this.pageCanvas.GetTextMatrix().GetMatrix());
                }
                gradient.aisd(transform);
            }
            // Interpolation colors become a ColorRamp together with their positions; otherwise
            // Blend factors and positions become GradientStops. Tile and TileFlipX wrap modes set
            // AnchorFlags.Both.
            if (colorBlend != null)
            {
                var colors = colorBlend.Colors;
                var ramp = new ColorRamp(colors.Length);
                ramp.SetStops(EmfRecordingGraphics.ToColorArray(colors));
                ramp.aosx(colorBlend.Positions);
                gradient.SetColorBlend(ramp);
            }
            else if (linearGradientBrush.Blend != null)
            {
                var blend = linearGradientBrush.Blend;
                if (blend != null)
                {
                    var stops = new GradientStops();
                    stops.StopPositions(blend.Factors);
                    stops.aosx(blend.Positions);
                    gradient.SetGradientSource(stops);
                }
            }
            if (linearGradientBrush.WrapMode == WrapMode.Tile || linearGradientBrush.WrapMode == WrapMode.TileFlipX)
            {
                gradient.SetAnchorFlags(AnchorFlags.Both);
            }
            // Alpha is the mean of the two end alphas when averaging applies (255 and 0 give 0.5);
            // otherwise it is the start alpha. A transparent start falls back to the end alpha,
            // and to 1 when both ends are transparent.
            if (averageAlpha)
            {
                alpha = ((float)startColor.A + (float)endColor.A) / 510f;
            }
            else
            {
                alpha = startColor.A / 255f;
            }
            if (alpha == 0f)
            {
                alpha = endColor.A / 255f;
                alpha = ((alpha > 0f) ? alpha : 1f);
            }
            result = gradient;
        }
        else if (hatchBrush != null)
        {
            result = this.CreateHatchBrush(hatchBrush, out alpha);
        }
        else if (pathGradientBrush != null)
        {
            // Path gradients are rasterised. The shape is painted with the GDI+ brush onto a
            // page-sized ARGB bitmap (one pixel larger in each direction), scaled by the combined
            // matrix diagonal and shifted by the world offset. The shape's area is then cropped
            // out and drawn as a JPEG image at quality 100 over the shape bounds.
            var imageBounds = RectangleF.Empty;
            var shapeRect = RectangleF.Empty;
            var textMatrix = new float[3, 3];
            var combined = new float[3, 3];
            var transform = new MatrixTransform3();
            var scaleMatrix = new Matrix(0f, 0f, 0f, 0f, 0f, 0f);
            var withoutPageTransform = false;
            transform.SetMatrix(this.pageCanvas.GetTextMatrix().GetMatrix());
            var pageMatrix = new float[3, 3];
            var worldMatrix = new float[3, 3];
            var product = new float[3, 3];
            textMatrix[0, 0] = transform.GetMatrix().Elements[0];
            textMatrix[0, 1] = transform.GetMatrix().Elements[1];
            textMatrix[1, 0] = transform.GetMatrix().Elements[2];
            textMatrix[1, 1] = transform.GetMatrix().Elements[3];
            textMatrix[2, 0] = transform.GetMatrix().Elements[4];
            textMatrix[2, 1] = transform.GetMatrix().Elements[5];
            textMatrix[0, 2] = 0f;
            textMatrix[1, 2] = 0f;
            textMatrix[2, 2] = 1f;
            var worldTransform = new MatrixTransform3();
            worldTransform.SetMatrix(this.TargetGraphics().Transform);
            worldMatrix[0, 0] = this.TargetGraphics().Transform.Elements[0];
            worldMatrix[0, 1] = this.TargetGraphics().Transform.Elements[1];
            worldMatrix[1, 0] = this.TargetGraphics().Transform.Elements[2];
            worldMatrix[1, 1] = this.TargetGraphics().Transform.Elements[3];
            worldMatrix[2, 0] = this.TargetGraphics().Transform.Elements[4];
            worldMatrix[2, 1] = -this.TargetGraphics().Transform.Elements[5];
            worldMatrix[0, 2] = 0f;
            worldMatrix[1, 2] = 0f;
            worldMatrix[2, 2] = 1f;
            if (this.pageTransform != null && this.pageTransformApplied)
            {
                pageMatrix[0, 0] = this.pageTransform.GetMatrix().Elements[0];
                pageMatrix[0, 1] = this.pageTransform.GetMatrix().Elements[1];
                pageMatrix[1, 0] = this.pageTransform.GetMatrix().Elements[2];
                pageMatrix[1, 1] = this.pageTransform.GetMatrix().Elements[3];
                pageMatrix[0, 2] = 0f;
                pageMatrix[1, 2] = 0f;
                pageMatrix[2, 2] = 1f;
                pageMatrix[2, 0] = this.pageTransform.GetMatrix().Elements[4];
                pageMatrix[2, 1] = this.pageTransform.GetMatrix().Elements[5];
                if (!object.ReferenceEquals(this.TargetGraphics().Transform, this.pageTransform.GetMatrix()))
                {
                    for (var i = 0; i < 3; i++)
                    {
                        for (var j = 0; j < 3; j++)
                        {
                            for (var k = 0; k < 3; k++)
                            {
                                product[i, j] += worldMatrix[i, k] * pageMatrix[k, j];
                            }
                        }
                    }
                }
                for (var i = 0; i < 3; i++)
                {
                    for (var j = 0; j < 3; j++)
                    {
                        for (var k = 0; k < 3; k++)
                        {
                            combined[i, j] += product[i, k] * textMatrix[k, j];
                        }
                    }
                }
                scaleMatrix = new Matrix(combined[0, 0], combined[0, 1], combined[1, 0], combined[1, 1], combined[2, 0], combined[2, 1]);
            }
            else
            {
                for (var i = 0; i < 3; i++)
                {
                    for (var j = 0; j < 3; j++)
                    {
                        for (var k = 0; k < 3; k++)
                        {
                            product[i, j] += worldMatrix[i, k] * textMatrix[k, j];
                        }
                    }
                }
                withoutPageTransform = true;
                scaleMatrix = new Matrix(product[0, 0], product[0, 1], product[1, 0], product[1, 1], product[2, 0], product[2, 1]);
            }
            var pageSize = this.Recorder().GetPageSize();
            var bitmapWidth = (int)(pageSize.Width + 1f);
            pageSize = this.Recorder().GetPageSize();
            var canvasBitmap = new Bitmap(bitmapWidth, (int)(pageSize.Height + 1f), PixelFormat.Format32bppArgb);
            var bitmapGraphics = Graphics.FromImage(canvasBitmap);
            bitmapGraphics.SmoothingMode = SmoothingMode.HighQuality;
            // A zero scale on either axis leaves the bitmap unscaled, with only the world offset
            // applied. With a page transform, the Y scale is negated.
            if (scaleMatrix.Elements[0] != 0f && scaleMatrix.Elements[3] != 0f)
            {
                if (withoutPageTransform)
                {
                    bitmapGraphics.ScaleTransform(scaleMatrix.Elements[0], scaleMatrix.Elements[3]);
                }
                else
                {
                    bitmapGraphics.ScaleTransform(scaleMatrix.Elements[0], -scaleMatrix.Elements[3]);
                }
            }
            bitmapGraphics.TranslateTransform(this.TargetGraphics().Transform.Elements[4], this.TargetGraphics().Transform.Elements[5]);
            if (this.shapePath != null)
            {
                shapeRect = this.shapePath.GetBounds();
                bitmapGraphics.FillPath(pathGradientBrush, this.shapePath);
            }
            else
            {
                shapeRect = this.shapeBounds;
                bitmapGraphics.FillRectangle(pathGradientBrush, this.shapeBounds);
            }
            // The crop box is the brush rectangle scaled by the matrix diagonal when its size
            // matches the shape, or the shape size scaled otherwise. It is placed at the scaled
            // shape position plus the world offset, or at the scaled world offset alone when
            // either shape coordinate is 0. An unscaled matrix uses the shape bounds as they are.
            if (scaleMatrix.Elements[0] != 0f && scaleMatrix.Elements[3] != 0f)
            {
                if (pathGradientBrush.Rectangle.Width == shapeRect.Width && pathGradientBrush.Rectangle.Height == shapeRect.Height)
                {
                    imageBounds = new RectangleF(0f, 0f, scaleMatrix.Elements[0] * pathGradientBrush.Rectangle.Width, scaleMatrix.Elements[3] * pathGradientBrush.Rectangle.Height);
                }
                else
                {
                    imageBounds = new RectangleF(0f, 0f, scaleMatrix.Elements[0] * shapeRect.Width, scaleMatrix.Elements[3] * shapeRect.Height);
                }
                if (shapeRect.X != 0f && shapeRect.Y != 0f)
                {
                    imageBounds.Location = new PointF((shapeRect.X + this.TargetGraphics().Transform.Elements[4]) * scaleMatrix.Elements[0], (shapeRect.Y + this.TargetGraphics().Transform.Elements[5]) * scaleMatrix.Elements[3]);
                }
                else
                {
                    imageBounds.Location = new PointF(this.TargetGraphics().Transform.Elements[4] * scaleMatrix.Elements[0], this.TargetGraphics().Transform.Elements[5] * scaleMatrix.Elements[3]);
                }
                if (imageBounds.Location.Y == 0f && imageBounds.Width > shapeRect.Width && imageBounds.Height > shapeRect.Height)
                {
                    imageBounds = shapeRect;
                }
            }
            else
            {
                imageBounds = shapeRect;
            }
            // The crop is clamped to the bitmap's right and bottom edges, and a crop with zero
            // width or height skips the image.
            if (canvasBitmap.Size.Width < imageBounds.Location.X + imageBounds.Size.Width)
            {
                imageBounds.Width = canvasBitmap.Size.Width - imageBounds.Location.X;
            }
            if (canvasBitmap.Size.Height < imageBounds.Location.Y + imageBounds.Size.Height)
            {
                imageBounds.Height = canvasBitmap.Size.Height - imageBounds.Location.Y;
            }
            Bitmap croppedBitmap = null;
            if (imageBounds.Width != 0f && imageBounds.Height != 0f)
            {
                croppedBitmap = canvasBitmap.Clone(imageBounds, canvasBitmap.PixelFormat);
            }
            bitmapGraphics.Dispose();
            canvasBitmap.Dispose();
            if (croppedBitmap != null)
            {
                var memoryStream = new MemoryStream();
                var imageCodecInfo = this.FindEncoder("image/jpeg");
                var encoderParameters = new EncoderParameters(1);
                encoderParameters.Param[0] = new EncoderParameter(Encoder.Quality, 100L);
                // Shapes with a negative top are flipped with RotateFlip before encoding.
                if (shapeRect.Y < 0f)
                {
                    croppedBitmap.RotateFlip(RotateFlipType.Rotate180FlipX);
                }
                croppedBitmap.Save(memoryStream, imageCodecInfo, encoderParameters);
                croppedBitmap.Dispose();
                var source = ImageSource2.LoadFromStream(memoryStream);
                this.Recorder().DrawImageRect(source, shapeRect);
            }
            else
            {
                // Without a crop, the brush falls back to a solid color: the last interpolation
                // color, or black when there is none, with the center color's alpha.
                if (pathGradientBrush.InterpolationColors.Colors.Length != 0)
                {
                    var colorCount = pathGradientBrush.InterpolationColors.Colors.Length;
                    result = new ColorStyle((DeviceColor)pathGradientBrush.InterpolationColors.Colors[colorCount - 1]);
                }
                else
                {
                    result = new ColorStyle((DeviceColor)Color.Black);
                }
                var centerColor = pathGradientBrush.CenterColor;
                alpha = centerColor.A / 255f;
            }
        }
        else
        {
            throw new ArgumentException("Not supported by this NPoco.SelectPdf.Core version: " + (brush == null ? null : brush.ToString()), "brush");
        }
        if (this.shapeBounds != RectangleF.Empty)
        {
            this.shapeBounds = RectangleF.Empty;
        }
        if (this.shapePath != null)
        {
            this.shapePath = null;
        }
        return result;
    }

    /// <summary>
    /// Returns the first installed GDI+ encoder with the given MIME type, or null when there is
    /// none.
    /// </summary>
    private ImageCodecInfo FindEncoder(string mimeType)
    {
        var imageEncoders = ImageCodecInfo.GetImageEncoders();
        for (var i = 0; i < imageEncoders.Length; i++)
        {
            if (imageEncoders[i].MimeType == mimeType)
            {
                return imageEncoders[i];
            }
        }
        return null;
    }

    /// <summary>
    /// Indexed bitmaps get a reader only when their palette carries transparency. 32-bit ARGB and
    /// premultiplied ARGB bitmaps always get one, built from an 8-bit indexed conversion. Other
    /// formats get null.
    /// </summary>
    internal ContainerState GetTransparencyReader(Bitmap bitmap)
    {
        ContainerState reader = null;
        switch (bitmap.PixelFormat)
        {
            case PixelFormat.Format1bppIndexed:
            case PixelFormat.Format4bppIndexed:
            case PixelFormat.Format8bppIndexed:
                var entries = bitmap.Palette.Entries;
                var flags = bitmap.Palette.Flags;
                reader = this.GetPaletteReader(flags, bitmap, entries);
                break;
            case PixelFormat.Format32bppPArgb:
            case PixelFormat.Format32bppArgb:
                reader = new IndexedImageReader(new FrameImage(FrameImage.ConvertToIndexed8(bitmap)));
                break;
        }
        return reader;
    }

    /// <summary>
    /// Transparency counts only when the palette flags equal 1 and some entry's alpha is below 255.
    /// The reader is then built from the image's extracted alpha.
    /// </summary>
    private ContainerState GetPaletteReader(int paletteFlags, Image image, Color[] palette)
    {
        ContainerState reader = null;
        var hasTransparency = false;
        for (int i = 0, count = palette.Length; i < count; i++)
        {
            if (paletteFlags == 1 && palette[i].A < byte.MaxValue)
            {
                hasTransparency = true;
            }
        }
        if (hasTransparency)
        {
            reader = new IndexedImageReader(new FrameImage(FrameImage.ExtractAlpha(image)));
        }
        return reader;
    }

    /// <summary>
    /// Draws the hatch into an 8x8 tile with the foreground pen, over a background fill when the
    /// background color is set and not fully transparent. Dark styles set DashScale to 2, and
    /// dashed or dotted styles change the dash kind. LargeConfetti and Divot keep only the
    /// background. Any unlisted style falls back to a solid foreground color with alpha 0.5;
    /// otherwise alpha is the foreground alpha.
    /// </summary>
    private CloneableNode CreateHatchBrush(HatchBrush hatchBrush, out float alpha)
    {
        var foreColor = hatchBrush.ForegroundColor;
        var backgroundColor = hatchBrush.BackgroundColor;
        var tileSize = new SizeF(8f, 8f);
        var tile = new LayoutItem3(tileSize);
        var canvas = tile.GetBuilder();
        var pen = new Pen2(foreColor, 1f);
        alpha = foreColor.A / 255f;
        if (!backgroundColor.IsEmpty && backgroundColor.A != 0)
        {
            canvas.FillRectangle(new ColorStyle((DeviceColor)backgroundColor), new RectangleF(PointF.Empty, tileSize));
        }
        switch (hatchBrush.HatchStyle)
        {
            case HatchStyle.BackwardDiagonal:
                EmfRecordingGraphics.DrawBackwardDiagonal(canvas, pen, tileSize);
                break;
            case HatchStyle.Cross:
                EmfRecordingGraphics.DrawCrossHatch(canvas, pen, tileSize);
                break;
            case HatchStyle.DarkDownwardDiagonal:
                pen.DashScale(2f);
                EmfRecordingGraphics.DrawDownwardDiagonals(canvas, pen, tileSize);
                break;
            case HatchStyle.DarkHorizontal:
                pen.DashScale(2f);
                EmfRecordingGraphics.DrawHorizontalLines(canvas, pen, tileSize);
                break;
            case HatchStyle.DarkUpwardDiagonal:
                pen.DashScale(2f);
                EmfRecordingGraphics.DrawUpwardDiagonals(canvas, pen, tileSize);
                break;
            case HatchStyle.DarkVertical:
                pen.DashScale(2f);
                EmfRecordingGraphics.DrawVerticalLines(canvas, pen, tileSize);
                break;
            case HatchStyle.ForwardDiagonal:
                EmfRecordingGraphics.DrawForwardDiagonal(canvas, pen, tileSize);
                break;
            case HatchStyle.DashedDownwardDiagonal:
                pen.DashStyle(DashKind.Dash);
                EmfRecordingGraphics.DrawDownwardDiagonals(canvas, pen, tileSize);
                break;
            case HatchStyle.DashedHorizontal:
                pen.DashStyle(DashKind.Dash);
                EmfRecordingGraphics.DrawHorizontalLines(canvas, pen, tileSize);
                break;
            case HatchStyle.DashedUpwardDiagonal:
                pen.DashStyle(DashKind.Dash);
                EmfRecordingGraphics.DrawUpwardDiagonals(canvas, pen, tileSize);
                break;
            case HatchStyle.DashedVertical:
                pen.DashStyle(DashKind.Dash);
                EmfRecordingGraphics.DrawVerticalLines(canvas, pen, tileSize);
                break;
            case HatchStyle.DiagonalBrick:
                EmfRecordingGraphics.DrawForwardDiagonal(canvas, pen, tileSize);
                EmfRecordingGraphics.DrawBrickDiagonal(canvas, pen, tileSize);
                break;
            case HatchStyle.DiagonalCross:
                EmfRecordingGraphics.DrawForwardDiagonal(canvas, pen, tileSize);
                EmfRecordingGraphics.DrawBackwardDiagonal(canvas, pen, tileSize);
                break;
            case HatchStyle.DottedDiamond:
                pen.DashStyle(DashKind.Dot);
                EmfRecordingGraphics.DrawForwardDiagonal(canvas, pen, tileSize);
                EmfRecordingGraphics.DrawBackwardDiagonal(canvas, pen, tileSize);
                break;
            case HatchStyle.DottedGrid:
                pen.DashStyle(DashKind.Dot);
                EmfRecordingGraphics.DrawCrossHatch(canvas, pen, tileSize);
                break;
            case HatchStyle.Horizontal:
                EmfRecordingGraphics.DrawHorizontalLines(canvas, pen, tileSize);
                break;
            case HatchStyle.HorizontalBrick:
                EmfRecordingGraphics.DrawHorizontalBrick(canvas, pen, tileSize);
                break;
            case HatchStyle.LargeCheckerBoard:
                EmfRecordingGraphics.DrawCheckerBoard(canvas, pen, tileSize, 4);
                break;
            case HatchStyle.LightDownwardDiagonal:
                EmfRecordingGraphics.DrawDownwardDiagonals(canvas, pen, tileSize);
                break;
            case HatchStyle.LightHorizontal:
                EmfRecordingGraphics.DrawHorizontalLines(canvas, pen, tileSize);
                break;
            case HatchStyle.LightUpwardDiagonal:
                EmfRecordingGraphics.DrawUpwardDiagonals(canvas, pen, tileSize);
                break;
            case HatchStyle.LightVertical:
                EmfRecordingGraphics.DrawVerticalLines(canvas, pen, tileSize);
                break;
            case HatchStyle.Weave:
                this.DrawWeave(canvas, pen, tileSize);
                break;
            case HatchStyle.LargeConfetti:
            case HatchStyle.Divot:
                break;
            default:
                alpha = 0.5f;
                tile = null;
                break;
        }
        if (tile == null)
        {
            return new ColorStyle((DeviceColor)foreColor);
        }
        return tile;
    }

    /// <summary>
    /// Converts colors element by element in order, so ramp stops stay aligned with their
    /// positions.
    /// </summary>
    internal static DeviceColor[] ToColorArray(Color[] colors)
    {
        var count = colors.Length;
        var array = new DeviceColor[count];
        for (var i = 0; i < count; i++)
        {
            var color = colors[i];
            array[i] = (DeviceColor)color;
        }
        return array;
    }

    private CloneableNode GetPenBrush(Pen2 pen)
    {
        var brush = pen.Brush();
        if (brush == null)
        {
            brush = new ColorStyle(pen.Color());
        }
        return brush;
    }

    /// <summary>
    /// Returns null only for a null format. Writes the format flags and alignments as raw text
    /// lines, maps horizontal and vertical alignment, enables wrapping, sets the right-to-left
    /// direction and Dirty for DirectionRightToLeft, and picks the wrap mode.
    /// </summary>
    private Paragraph2 CreateParagraph(StringFormat format)
    {
        Paragraph2 paragraph = null;
        if (format != null)
        {
            this.Recorder().WriteTextRaw(string.Concat(new string[] { "BSBF FormatFlags=", format.FormatFlags.ToString(), ", Trimming=", ((int)format.FormatFlags).ToString(), "." }));
            this.Recorder().WriteTextRaw("BSBF alignment=" + format.Alignment.ToString());
            this.Recorder().WriteTextRaw("BSBF lineAlignment=" + format.LineAlignment.ToString());
            paragraph = new Paragraph2();
            paragraph.SetVisible(false);
            paragraph.icv(EmfRecordingGraphics.ToTextAlignment(format.Alignment));
            paragraph.icv(EmfRecordingGraphics.ToLineAlignment(format.LineAlignment));
            float firstTabOffset;
            format.GetTabStops(out firstTabOffset);
            paragraph.SetWrapped(true);
            if ((format.FormatFlags & StringFormatFlags.DirectionRightToLeft) != 0)
            {
                paragraph.icv(TextDirection.RightToLeft);
                paragraph.Dirty = true;
            }
            if (paragraph.GetWrapped())
            {
                paragraph.SetVisible(false);
            }
            paragraph.icv(this.ToWrapMode(format.FormatFlags));
        }
        return paragraph;
    }

    /// <summary>
    /// NoWrap gives WrapMode2.None; any other flags wrap by word.
    /// </summary>
    private WrapMode2 ToWrapMode(StringFormatFlags flags)
    {
        var result = WrapMode2.Word;
        if ((flags & StringFormatFlags.NoWrap) != 0)
        {
            result = WrapMode2.None;
        }
        return result;
    }

    /// <summary>
    /// Near maps to Top and Far to Bottom; Center and anything else map to Middle.
    /// </summary>
    internal static VerticalAlignment ToLineAlignment(StringAlignment alignment)
    {
        var result = VerticalAlignment.Middle;
        switch (alignment)
        {
            case StringAlignment.Far:
                result = VerticalAlignment.Bottom;
                break;
            case StringAlignment.Near:
                result = VerticalAlignment.Top;
                break;
            default:
                result = VerticalAlignment.Middle;
                break;
        }
        return result;
    }

    /// <summary>
    /// Far maps to Right and Center to Center; Near and anything else map to Left.
    /// </summary>
    internal static TextAlignment ToTextAlignment(StringAlignment alignment)
    {
        var result = TextAlignment.Left;
        switch (alignment)
        {
            case StringAlignment.Far:
                result = TextAlignment.Right;
                break;
            case StringAlignment.Center:
                result = TextAlignment.Center;
                break;
            default:
                result = TextAlignment.Left;
                break;
        }
        return result;
    }

    private Pen2 ConvertPen(Pen pen)
    {
        return this.ConvertPen(pen, false);
    }

    /// <summary>
    /// Builds the pen and writes its alpha to the canvas before the caller draws. A fully
    /// transparent pen becomes a white pen and writes nothing.
    /// </summary>
    private Pen2 ConvertPen(Pen pen, bool vertical)
    {
        float alpha;
        var pdfPen = this.CreatePen(pen, out alpha, vertical);
        if (alpha == 0f)
        {
            pdfPen = new Pen2(ColorBrushCache.GetWhite());
        }
        else if (this.UseAdjustedWidth())
        {
            this.Recorder().WriteTextWithStyle(this.ScaleX(), this.ScaleY(), this.BlendMode());
        }
        else
        {
            this.Recorder().WriteTextWithStyle(alpha, alpha, PdfBlendMode.Normal);
        }
        return pdfPen;
    }

    /// <summary>
    /// Writes the brush alpha with the Normal blend, or scaleX, scaleY and BlendMode when
    /// UseAdjustedWidth is set, so the next fill on the canvas uses it.
    /// </summary>
    private CloneableNode ConvertBrush(Brush brush)
    {
        float alpha;
        var blend = PdfBlendMode.Normal;
        var pdfBrush = this.CreateBrush(brush, out alpha);
        if (this.UseAdjustedWidth())
        {
            this.Recorder().WriteTextWithStyle(this.ScaleX(), this.ScaleY(), this.BlendMode());
            return pdfBrush;
        }
        this.Recorder().WriteTextWithStyle(alpha, alpha, blend);
        return pdfBrush;
    }

    /// <summary>
    /// Pops the clip group opened by ApplyPendingClip and marks the state dirty, so the next draw
    /// re-applies the clip inside whichever group is then current.
    /// </summary>
    private void CloseClipState()
    {
        if (!this.clipStateClosed)
        {
            this.Recorder().WriteTextRaw("BSSL");
            this.clipStateClosed = true;
            this.Recorder().PopState();
            this.stateDirty = true;
        }
    }

    /// <summary>
    /// Acts only while a transform group is open. After a MultiplyTransform2 call it pops unless
    /// that matrix's linear part is identity and a translation was applied. Otherwise it pops only
    /// if the state is dirty, no clip group is open and no restore has already removed the group.
    /// </summary>
    private void CloseTransformState()
    {
        var identity = new MatrixTransform3();
        if (!this.transformStateClosed)
        {
            this.Recorder().WriteTextRaw("BSCL");
            if (this.lastMultipliedMatrix != null)
            {
                if (this.lastMultipliedMatrix.Elements[0] != identity.GetMatrix().Elements[0] || this.lastMultipliedMatrix.Elements[1] != identity.GetMatrix().Elements[1] || this.lastMultipliedMatrix.Elements[2] != identity.GetMatrix().Elements[2] || this.lastMultipliedMatrix.Elements[3] != identity.GetMatrix().Elements[3] || !this.isTranslated)
                {
                    this.Recorder().PopState();
                }
            }
            else if (this.stateDirty && this.clipStateClosed && !this.stateRestored)
            {
                this.Recorder().PopState();
            }
            this.transformStateClosed = true;
        }
    }

    /// <summary>
    /// Draws a cap outline at one end of a polyline. The canvas is moved and rotated to the tip,
    /// the cap points are scaled by the pen width times outlineScaler.Offset and joined into lines,
    /// the path is filled or stroked, and the canvas state is restored. For tip (10,0) and previous
    /// point (0,0), dx is -10 and atan gives 0; because dx/length is -1, π is added, so the
    /// rotation is 180 + 90 = 270 degrees.
    /// </summary>
    internal void DrawArrowCap(Pen pen, PointF[] points, PointF[] capPoints, bool atStart)
    {
        if (capPoints == null)
        {
            return;
        }
        var state = this.Recorder().PushState();
        var from = PointF.Empty;
        var tip = PointF.Empty;
        if (atStart)
        {
            from = points[1];
            tip = points[0];
        }
        else
        {
            from = points[points.Length - 2];
            tip = points[points.Length - 1];
            // When the last two points coincide, the search walks back to the nearest point that
            // differs, so the direction is defined.
            if (from == tip)
            {
                for (var i = points.Length; i > 0; i--)
                {
                    if (from != points[i - 1])
                    {
                        from = points[i - 1];
                        break;
                    }
                }
            }
        }
        var dx = from.X - tip.X;
        var dy = from.Y - tip.Y;
        var length = (float)Math.Sqrt((double)(dx * dx + dy * dy));
        var angle = (float)Math.Atan((double)(dy / dx));
        if (dx / length <= 0f)
        {
            angle += 3.1415927f;
        }
        this.Recorder().MoveTo(tip.X, tip.Y);
        this.Recorder().SetLeading((float)(angle * 180d / Math.PI) + 90f);
        var scaled = new PointF[capPoints.Length];
        var graphicsPath = new GraphicsPath();
        var factor = pen.Width * this.outlineScaler.Offset;
        scaled[0].X = capPoints[0].X * factor;
        scaled[0].Y = capPoints[0].Y * factor;
        for (var i = 1; i < capPoints.Length; i++)
        {
            scaled[i].X = capPoints[i].X * factor;
            scaled[i].Y = capPoints[i].Y * factor;
            graphicsPath.AddLine(scaled[i - 1], scaled[i]);
        }
        if (this.outlineMode == 1)
        {
            this.FillPath(pen.Brush, graphicsPath);
        }
        else
        {
            this.DrawPath(pen, graphicsPath);
        }
        this.Recorder().RestoreState(state);
    }

    /// <summary>
    /// Returns true when all points share X, all share Y, or every consecutive pair has the same
    /// slope within float.Epsilon; (0,0), (1,1), (2,2) give slopes 1 and 1 and return true. Two
    /// points that differ in both X and Y return false, so they go to AddCurve. At least two points
    /// are required because points[1] is read.
    /// </summary>
    private bool IsStraightLine(PointF[] points)
    {
        var result = false;
        var count = points.Length;
        var x = points[0].X;
        for (var i = 1; i < count; i++)
        {
            result = false;
            if (x != points[i].X)
            {
                break;
            }
            result = true;
        }
        if (!result)
        {
            var y = points[0].Y;
            for (var j = 1; j < count; j++)
            {
                result = false;
                if (y != points[j].Y)
                {
                    break;
                }
                result = true;
            }
        }
        if (!result)
        {
            var dx = points[1].X - points[0].X;
            var slope = (points[1].Y - points[0].Y) / dx;
            for (var k = 2; k < count; k++)
            {
                dx = points[k].X - points[k - 1].X;
                var nextSlope = (points[k].Y - points[k - 1].Y) / dx;
                result = false;
                if (Math.Abs(slope - nextSlope) > float.Epsilon)
                {
                    break;
                }
                result = true;
            }
        }
        return result;
    }

    /// <summary>
    /// Only Square and Round have counterparts; every other cap maps to Flat. DrawLines draws
    /// triangle, round and custom caps itself.
    /// </summary>
    internal static LineCapKind ToCapStyle(LineCap lineCap)
    {
        var result = LineCapKind.Flat;
        switch (lineCap)
        {
            case LineCap.Square:
                result = LineCapKind.Square;
                break;
            case LineCap.Round:
                result = LineCapKind.Round;
                break;
            default:
                result = LineCapKind.Flat;
                break;
        }
        return result;
    }

    /// <summary>
    /// Bevel and Round map directly; Miter, MiterClipped and anything else become Miter.
    /// </summary>
    internal static LineJoinKind ToJoinStyle(LineJoin lineJoin)
    {
        var result = LineJoinKind.Miter;
        switch (lineJoin)
        {
            case LineJoin.Bevel:
                result = LineJoinKind.Bevel;
                break;
            case LineJoin.Round:
                result = LineJoinKind.Round;
                break;
            default:
                result = LineJoinKind.Miter;
                break;
        }
        return result;
    }

    /// <summary>
    /// Each named dash style maps to its counterpart; Solid and unknown values map to Solid.
    /// </summary>
    internal static DashKind ToDashStyle(DashStyle dashStyle)
    {
        var result = DashKind.Solid;
        switch (dashStyle)
        {
            case DashStyle.Custom:
                result = DashKind.Custom;
                break;
            case DashStyle.Dash:
                result = DashKind.Dash;
                break;
            case DashStyle.DashDot:
                result = DashKind.DashDot;
                break;
            case DashStyle.DashDotDot:
                result = DashKind.DashDotDot;
                break;
            case DashStyle.Dot:
                result = DashKind.Dot;
                break;
            default:
                result = DashKind.Solid;
                break;
        }
        return result;
    }

    /// <summary>
    /// Wraps the matrix between two vertical mirrors (a scale of 1, -1) so it acts in the mirrored
    /// Y direction, with no page scale. Used for appended multiplications.
    /// </summary>
    private static MatrixTransform3 FlipTransform(Matrix matrix)
    {
        var result = new MatrixTransform3();
        var source = new MatrixTransform3();
        source.SetMatrix(matrix);
        result.Scale(1f, -1f);
        result.Multiply(source);
        result.Scale(1f, -1f);
        return result;
    }

    /// <summary>
    /// Like FlipTransform, but the first mirror also applies the page scale on both axes, so
    /// SetTransform writes the page scale and the world matrix together.
    /// </summary>
    private static MatrixTransform3 ToPdfTransform(Matrix matrix, float pageScale)
    {
        var result = new MatrixTransform3();
        var source = new MatrixTransform3();
        source.SetMatrix(matrix);
        result.Scale(pageScale, -pageScale);
        result.Multiply(source);
        result.Scale(1f, -1f);
        return result;
    }

    /// <summary>
    /// Draws one vertical and one horizontal line through the tile center, at 4 on the 8x8 tile.
    /// </summary>
    private static void DrawCrossHatch(PageCanvas canvas, Pen2 pen, SizeF size)
    {
        var width = size.Width / 2f;
        var height = size.Height / 2f;
        canvas.DrawLineSegment(pen, width, 0f, width, size.Height);
        canvas.DrawLineSegment(pen, 0f, height, size.Width, height);
    }

    /// <summary>
    /// Draws the diagonal from top-right to bottom-left, plus short segments across the top-left
    /// and bottom-right corners that extend 1 unit past the tile edges.
    /// </summary>
    private static void DrawBackwardDiagonal(PageCanvas canvas, Pen2 pen, SizeF size)
    {
        canvas.DrawLineSegment(pen, size.Width, 0f, 0f, size.Height);
        canvas.DrawLineSegment(pen, -1f, 1f, 1f, -1f);
        canvas.DrawLineSegment(pen, size.Width - 1f, size.Height + 1f, size.Width + 1f, size.Height - 1f);
    }

    /// <summary>
    /// Draws the diagonal from top-left to bottom-right, plus short segments across the same
    /// corners that extend 1 unit past the tile edges.
    /// </summary>
    private static void DrawForwardDiagonal(PageCanvas canvas, Pen2 pen, SizeF size)
    {
        canvas.DrawLineSegment(pen, 0f, 0f, size.Width, size.Height);
        canvas.DrawLineSegment(pen, -1f, -1f, 1f, 1f);
        canvas.DrawLineSegment(pen, size.Width - 1f, size.Height - 1f, size.Width + 1f, size.Height + 1f);
    }

    /// <summary>
    /// Draws lines at the top, middle and bottom of the tile, which is y 0, 4 and 8 on the 8x8
    /// tile.
    /// </summary>
    private static void DrawHorizontalLines(PageCanvas canvas, Pen2 pen, SizeF size)
    {
        var top = 0f;
        var middle = size.Height / 2f;
        var bottom = size.Height;
        canvas.DrawLineSegment(pen, 0f, top, size.Width, top);
        canvas.DrawLineSegment(pen, 0f, middle, size.Width, middle);
        canvas.DrawLineSegment(pen, 0f, bottom, size.Width, bottom);
    }

    /// <summary>
    /// Draws lines at x 0, half the height and the full height. The tile is square, so these fall
    /// at 0, 4 and 8 on the 8x8 tile.
    /// </summary>
    private static void DrawVerticalLines(PageCanvas canvas, Pen2 pen, SizeF size)
    {
        var left = 0f;
        var middle = size.Height / 2f;
        var right = size.Height;
        canvas.DrawLineSegment(pen, left, 0f, left, size.Height);
        canvas.DrawLineSegment(pen, middle, 0f, middle, size.Height);
        canvas.DrawLineSegment(pen, right, 0f, right, size.Height);
    }

    /// <summary>
    /// Draws the main diagonal plus two half-length parallels starting at the left and top
    /// midpoints, giving a spacing of half the tile, and corner segments that reach 1 unit beyond
    /// the tile.
    /// </summary>
    private static void DrawDownwardDiagonals(PageCanvas canvas, Pen2 pen, SizeF size)
    {
        var height = size.Height / 2f;
        var width = size.Width / 2f;
        canvas.DrawLineSegment(pen, 0f, 0f, size.Width, size.Height);
        canvas.DrawLineSegment(pen, 0f, height, width, size.Height);
        canvas.DrawLineSegment(pen, width, 0f, size.Width, height);
        canvas.DrawLineSegment(pen, -1f, -1f, 1f, 1f);
        canvas.DrawLineSegment(pen, size.Width - 1f, size.Height - 1f, size.Width + 1f, size.Height + 1f);
    }

    /// <summary>
    /// Draws a fixed set of lines sized for the 8x8 tile, after moving the origin by -0.5 on both
    /// axes.
    /// </summary>
    private void DrawWeave(PageCanvas canvas, Pen2 pen, SizeF size)
    {
        canvas.MoveTo(-0.5f, -0.5f);
        canvas.DrawLine(pen, new PointF(0f, 0f), new PointF(0.5f, 0.5f));
        canvas.DrawLine(pen, new PointF(0f, 1f), new PointF(1f, 0f));
        canvas.DrawLine(pen, new PointF(0f, 5f), new PointF(5f, 0f));
        canvas.DrawLine(pen, new PointF(0f, 4f), new PointF(5f, 9f));
        canvas.DrawLine(pen, new PointF(2.5f, 2.5f), new PointF(9f, 9f));
        canvas.DrawLine(pen, new PointF(4f, 0f), new PointF(6.5f, 2.5f));
        canvas.DrawLine(pen, new PointF((float)(6.5 - Math.Sqrt(0.125)), (float)(2.5 + Math.Sqrt(0.125))), new PointF(9f, 0f));
        canvas.DrawLine(pen, new PointF(6.5f, 6.5f), new PointF(9f, 4f));
        canvas.DrawLine(pen, new PointF(2.5f, 6.5f), new PointF(0.5f, 8.5f));
    }

    /// <summary>
    /// Mirror of DrawDownwardDiagonals: the main diagonal runs from top-right to bottom-left, with
    /// half-length parallels and corner segments beyond the tile.
    /// </summary>
    private static void DrawUpwardDiagonals(PageCanvas canvas, Pen2 pen, SizeF size)
    {
        var height = size.Height / 2f;
        var width = size.Width / 2f;
        canvas.DrawLineSegment(pen, size.Width, 0f, 0f, size.Height);
        canvas.DrawLineSegment(pen, 0f, height, width, 0f);
        canvas.DrawLineSegment(pen, width, size.Height, size.Width, height);
        canvas.DrawLineSegment(pen, -1f, 1f, 1f, -1f);
        canvas.DrawLineSegment(pen, size.Width - 1f, size.Height + 1f, size.Width + 1f, size.Height - 1f);
    }

    /// <summary>
    /// Adds a half diagonal from the tile center to the bottom-right corner.
    /// </summary>
    private static void DrawBrickDiagonal(PageCanvas canvas, Pen2 pen, SizeF size)
    {
        var width = size.Width / 2f;
        var height = size.Height / 2f;
        canvas.DrawLineSegment(pen, width, height, size.Width, size.Height);
    }

    /// <summary>
    /// Draws horizontal lines at the top, middle and bottom, a vertical joint at the center of the
    /// upper row, and joints at both edges of the lower row, which offsets the rows by half a
    /// brick.
    /// </summary>
    private static void DrawHorizontalBrick(PageCanvas canvas, Pen2 pen, SizeF size)
    {
        var width = size.Width / 2f;
        var height = size.Height / 2f;
        canvas.DrawLineSegment(pen, 0f, 0f, size.Width, 0f);
        canvas.DrawLineSegment(pen, 0f, size.Height, size.Width, size.Height);
        canvas.DrawLineSegment(pen, 0f, height, size.Width, height);
        canvas.DrawLineSegment(pen, width, 0f, width, height);
        canvas.DrawLineSegment(pen, 0f, height, 0f, size.Height);
        canvas.DrawLineSegment(pen, size.Width, height, size.Width, size.Height);
    }

    /// <summary>
    /// Fills a grid of Width/cellSize by Height/cellSize cells with the pen color; cellSize 4 on
    /// the 8x8 tile gives 2 by 2 cells.
    /// </summary>
    private static void DrawCheckerBoard(PageCanvas canvas, Pen2 pen, SizeF size, int cellSize)
    {
        var columns = (int)(size.Width / cellSize);
        var rows = (int)(size.Height / cellSize);
        var fill = new ColorStyle(pen.Color());
        for (var i = 0; i < rows; i++)
        {
            float top = i * cellSize;
            for (var j = 0; j < columns; j++)
            {
                float left = j * cellSize;
                canvas.FillRectangleSegment(fill, left, top, cellSize, cellSize);
            }
        }
    }

    /// <summary>
    /// Looks in the Windows fonts registry key for a value name containing the font name, style
    /// suffix and '(TrueType)', such as 'Arial Bold (TrueType)'. Returns that value's file under
    /// the Fonts directory of the Windows folder, or an empty string when nothing matches.
    /// </summary>
    private string FindFontFile(Font font)
    {
        var registryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion\\Fonts", false);
        var valueNames = registryKey.GetValueNames();
        var windowsFolder = Environment.GetEnvironmentVariable("windir");
        var result = string.Empty;
        var suffix = this.GetStyleSuffix(font.Style);
        var text = suffix.Length == 0 ? string.Format("{0} (TrueType)", font.Name) : string.Format("{0} {1} (TrueType)", font.Name, suffix);
        for (var i = 0; i < valueNames.Length; i++)
        {
            if (valueNames[i].Contains(text))
            {
                result = registryKey.GetValue(valueNames[i]).ToString();
                registryKey.Close();
                return string.Format("{0}\\Fonts\\{1}", windowsFolder, result);
            }
        }
        registryKey.Close();
        return string.Empty;
    }

    /// <summary>
    /// Only pure Bold, Italic and Bold with Italic have suffixes. Regular, and any style that
    /// includes underline or strikeout, gives an empty suffix.
    /// </summary>
    private string GetStyleSuffix(FontStyle fontStyle)
    {
        var result = string.Empty;
        if (fontStyle == FontStyle.Bold)
        {
            result = "Bold";
        }
        else if (fontStyle == FontStyle.Italic)
        {
            result = "Italic";
        }
        else if (fontStyle == (FontStyle.Bold | FontStyle.Italic))
        {
            result = "Bold Italic";
        }
        return result;
    }
}
