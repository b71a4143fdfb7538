/*
 * Lays out and draws page content against the frame given at construction, which supplies every
 * margin and the page size. The visible area, the available width and height, and the watermark
 * sizing are all worked out from that frame. The rounded-rectangle methods share one path: a
 * shortcut check, the rectangle is rounded and transformed, then the curve segments are written as
 * path operators and emitted. The text overloads check their arguments, build a layout rectangle
 * and hand everything to MeasureTextInRect. The measure methods load or clone a picture and size
 * it according to the requested alignment.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Text;
using System.Threading;

internal sealed partial class DocumentLayout : IGraphicsContext, ITextRenderer2
{

    #region Members

    /// <summary>
    /// Clip rectangle read and written through GetClipBounds and SetClipBounds. It starts empty and
    /// nothing else in this class changes it.
    /// </summary>
    private RectangleF                  bounds;
    private PdfObject                   style;
    private int                         offsetX;
    private int                         offsetY;
    /// <summary>
    /// Source of every margin and of the page size. The public constructor rejects null, so all the
    /// margin and size helpers can call it without checking.
    /// </summary>
    private ILayoutMetrics              currentFrame;
    private MeasureUnit                 measureUnit;
    private FillStyle                   mode;
    private BackingItemList             target;
    private Document2                   document;
    private bool                        antiAlias;
    private bool                        clipped;
    private ChangedEventHandler         changed;
    private InvalidatedHandler          cache;
    private RenderedHandler             fragmentHandler;
    /// <summary>
    /// Output and Buffer both start as empty builders owned by this instance. The Output and Buffer
    /// setters can swap in other builders, which are then shared with whoever passed them.
    /// </summary>
    private StringBuilder               output = new StringBuilder();
    private StringBuilder               buffer = new StringBuilder();

    /// <summary>
    /// Static, so every instance shares this one black value.
    /// </summary>
    private static ColorValue           blackColor    = (ColorValue)Color.FromArgb(0, 0, 0);
    /// <summary>
    /// A single 1x1 bitmap shared by all instances. It exists only so a Graphics can be created
    /// from it for measuring, not for drawing real pages.
    /// </summary>
    private static Bitmap               scratchBitmap = new Bitmap(1, 1);

    #endregion

    //--------------------------------------------------------------------------

    #region Initializer (s)

    //////--------------------------------------------------------------------------

    private DocumentLayout(Document2 document)
    {
        // The document is required because the watermark and the rounded-rectangle paths call it
        // to create graphics states and look up page entries.
        if (document == null)
            throw new Exception(StringResolver.Decode(-75901179));
        this.document = document;

        // Every layout starts in points until SetBrush changes the unit.
        this.measureUnit = MeasureUnit.Point;
    }

    //////--------------------------------------------------------------------------

    internal DocumentLayout(Document2 document, ILayoutMetrics frame)
        : this(document)
    {
        // The frame check comes after the chained constructor has already checked and stored the
        // document.
        if (frame == null)
            throw new Exception(StringResolver.Decode(-75901179));
        this.currentFrame = frame;

        // Sets the starting fill style. Because the setter only assigns when the value differs,
        // this call is a no-op whenever Standard is already the field's value.
        this.QualityMode(FillStyle.Standard);
    }

    //////--------------------------------------------------------------------------

    private static Graphics CreateScratchGraphics()
    {
        // Each call returns a new Graphics drawn on the shared scratch bitmap. The caller owns it
        // and should dispose it.
        return Graphics.FromImage(scratchBitmap);
    }

    #endregion

    //--------------------------------------------------------------------------

    #region Properties

    //////--------------------------------------------------------------------------

    public RectangleF GetVisibleBounds()
    {
        // The origin is the left margin (GetWidthFactor) and the top margin. The size is the
        // available area. Example: a 612x792 frame with GetWidthFactor 36, GetLeftOffset 36,
        // GetTopMargin 50 and GetTopOffset 50 gives the rectangle (36, 50, 540, 692).
        PointF origin = new PointF(this.currentFrame.GetWidthFactor(), this.currentFrame.GetTopMargin());
        SizeF size = new SizeF(this.AvailableWidth(), this.AvailableHeight());
        return new RectangleF(origin, size);
    }

    //////--------------------------------------------------------------------------

    public RectangleF GetClipBounds()
    {
        return this.bounds;
    }

    public void SetClipBounds(RectangleF value)
    {
        // Like the other setters here, this compares before assigning, so setting the same value
        // twice changes nothing.
        if (this.bounds != value)
            this.bounds = value;
    }

    //////--------------------------------------------------------------------------

    public FillStyle GetPen()
    {
        return this.mode;
    }

    public void QualityMode(FillStyle value)
    {
        if (this.mode != value)
            this.mode = value;
    }

    //////--------------------------------------------------------------------------

    public MeasureUnit GetBrush()
    {
        return this.measureUnit;
    }

    public void SetBrush(MeasureUnit value)
    {
        if (this.measureUnit != value)
            this.measureUnit = value;
    }

    //////--------------------------------------------------------------------------

    public ImageFrameCollection HostSnapshot()
    {
        return this.currentFrame.GetBounds();
    }

    //////--------------------------------------------------------------------------

    protected float LeftMargin()
    {
        return this.currentFrame.GetWidthFactor();
    }

    protected float TopMargin()
    {
        return this.currentFrame.GetTopMargin();
    }

    /// <summary>
    /// RightMargin reads GetTopOffset and BottomMargin reads GetLeftOffset. Callers get exactly
    /// those frame values under these names.
    /// </summary>
    protected float RightMargin()
    {
        return this.currentFrame.GetTopOffset();
    }

    protected float BottomMargin()
    {
        return this.currentFrame.GetLeftOffset();
    }

    //////--------------------------------------------------------------------------

    protected float ViewHeight()
    {
        return this.currentFrame.GetSize().Height;
    }

    protected internal float AvailableHeight()
    {
        // Subtracts GetTopMargin plus GetTopOffset from the frame height. For example, 792 - (50 +
        // 50) = 692. The result goes negative if the margins exceed the height.
        return this.ViewHeight() - (this.currentFrame.GetTopMargin() + this.currentFrame.GetTopOffset());
    }

    protected internal float AvailableWidth()
    {
        // Subtracts GetWidthFactor plus GetLeftOffset from the frame width. For example, 612 - (36
        // + 36) = 540.
        return this.ViewWidth() - (this.currentFrame.GetWidthFactor() + this.currentFrame.GetLeftOffset());
    }

    protected float ViewWidth()
    {
        return this.currentFrame.GetSize().Width;
    }

    //////--------------------------------------------------------------------------

    public bool GetAntiAlias()
    {
        return this.antiAlias;
    }

    public void SetAntiAlias(bool value)
    {
        this.antiAlias = value;
    }

    //////--------------------------------------------------------------------------

    public bool IsClipped()
    {
        return this.clipped;
    }

    public void SetClipped(bool value)
    {
        this.clipped = value;
    }

    //////--------------------------------------------------------------------------

    protected PdfObject Format()
    {
        return this.style;
    }

    protected void Format(PdfObject value)
    {
        if (!ReferenceEquals(this.style, value))
            this.style = value;
    }

    //////--------------------------------------------------------------------------

    protected StringBuilder Output()
    {
        return this.output;
    }

    protected void Output(StringBuilder value)
    {
        if (!ReferenceEquals(this.output, value))
            this.output = value;
    }

    protected StringBuilder Buffer()
    {
        return this.buffer;
    }

    protected void Buffer(StringBuilder value)
    {
        if (!ReferenceEquals(this.buffer, value))
            this.buffer = value;
    }

    //////--------------------------------------------------------------------------

    internal BackingItemList Target()
    {
        return this.target;
    }

    internal void Target(BackingItemList value)
    {
        if (!ReferenceEquals(this.target, value))
            this.target = value;
    }

    /// <summary>
    /// True only after Target has been given a non-null list.
    /// </summary>
    private bool HasTarget()
    {
        return this.target != null;
    }

    //////--------------------------------------------------------------------------

    public ILayoutMetrics Host()
    {
        return this.currentFrame;
    }

    //////--------------------------------------------------------------------------

    internal void AddChangedHandler(ChangedEventHandler handler)
    {
        // Lock-free subscribe: it reads the current delegate, combines the handler into it, and
        // publishes the result with CompareExchange. If another thread replaced the field in
        // between, the returned value differs from the snapshot and the loop retries with the
        // newer list. Adding the same handler twice leaves it in the list twice.
        ChangedEventHandler current = this.changed;
        ChangedEventHandler previous;
        do
        {
            previous = current;
            ChangedEventHandler combined = (ChangedEventHandler)Delegate.Combine(previous, handler);
            current = Interlocked.CompareExchange(ref this.changed, combined, previous);
        }
        while (!ReferenceEquals(current, previous));
    }

    internal void RemoveChangedHandler(ChangedEventHandler handler)
    {
        // Mirrors AddChangedHandler with Delegate.Remove. Removing a handler that is absent leaves
        // the list unchanged. Removing the last one sets the field to null.
        ChangedEventHandler current = this.changed;
        ChangedEventHandler previous;
        do
        {
            previous = current;
            ChangedEventHandler remaining = (ChangedEventHandler)Delegate.Remove(previous, handler);
            current = Interlocked.CompareExchange(ref this.changed, remaining, previous);
        }
        while (!ReferenceEquals(current, previous));
    }

    #endregion

    //--------------------------------------------------------------------------

    #region Measure Methods

    //--------------------------------------------------------------------------

    public SizeF MeasureStringSize(string path, TextAlignment2 alignment)
    {
        // Null and empty paths are rejected with separate messages before anything touches the
        // file system.
        if (path == null)
            throw new Exception(StringResolver.Decode(-75894641));
        if (path == string.Empty)
            throw new Exception(StringResolver.Decode(-75894613));

        // Image.FromFile loads the picture from disk and then hands it to the image overload,
        // which clones it again before measuring.
        using (Image image = Image.FromFile(path))
            return this.MeasureImageSize(image, alignment);
    }

    //--------------------------------------------------------------------------

    public SizeF MeasureImageSize(Image image, TextAlignment2 alignment)
    {
        if (image == null)
            throw new Exception(StringResolver.Decode(-75894604));

        // Wraps a clone, so the ImageSource never shares the caller's Image object.
        ImageSource source = ImageSourceFactory.FromImage(image.Clone() as Image);

        return this.MeasureImage(source, alignment);
    }

    //--------------------------------------------------------------------------

    public SizeF MeasureImage(ImageSource source, TextAlignment2 alignment)
    {
        if (source == null)
            throw new Exception(StringResolver.Decode(-75894604));

        SizeF size = SizeF.Empty;
        // Only the three listed alignments are measured. Any other value falls through and returns
        // SizeF.Empty.
        switch (alignment)
        {
            case TextAlignment2.Normal:
                size = this.MeasureTiledSize(source);
                break;

            case TextAlignment2.Centered:
                size = this.CenterTile(source);
                break;

            case TextAlignment2.Stretched:
                size = this.FillArea(source);
                break;
        }

        return size;
    }

    //--------------------------------------------------------------------------

    public SizeF MeasureString(string text, Font2 font)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        PointF origin = new PointF(0f, 0f);
        // Changes the caller's Font2 in place, so the font stays at 24 after this call.
        font.SetSize(24f);
        // The text is measured at the size it is drawn at, so the scale comes from this
        // measurement.
        SizeF textSize = this.MeasureStringStyled(text, font, null);
        float width = this.AvailableWidth();
        float height = this.AvailableHeight();

        // The diagonal of the available area sets how far the text must stretch. Example: 540 wide
        // and 692 high gives sqrt(291600 + 478864) ≈ 877.8.
        float diagonal = (float)Math.Sqrt(width * width + height * height);
        // Horizontal stretch factor. For example, a measured text width of 200 with that diagonal
        // gives a scale of about 4.39. A zero text width would give an infinite scale.
        float scale = diagonal / textSize.Width;
        // Negative angle worked out from the ratio of view width to diagonal through the shown
        // helper conversions. It is then used as the rotation of the stamp.
        float angle = (float)(-DrawingHelpers.RadiansToDegrees((float)Math.Acos(this.ViewWidth() / diagonal)));

        // A fresh graphics state from the document carries gray colour, the rotation and the
        // horizontal scale (vertical scale 1). The text is then drawn from the origin (0, 0).
        RenderContext2 context = this.document.CreateGraphicsState();
        context.Apply((ColorValue)Color.Gray);
        context.SetRotation(angle);
        context.Apply(scale, 1f);
        this.DrawStringAtPointStyled(origin, text, font, context);

        // Returns the available area, not the text size, whatever the text measured.
        return new SizeF(width, height);
    }

    #endregion

    //--------------------------------------------------------------------------

    #region Rounded Rectangle Methods

    //////--------------------------------------------------------------------------

    public void DrawHexagonLikeStyled(float x, float y, float width, float height, float radiusX, float radiusY, RenderContext2 context)
    {
        this.DrawRoundRectStyled(new RectangleF(x, y, width, height), radiusX, radiusY, context);
    }

    //////--------------------------------------------------------------------------

    public void DrawHexagonLike(float x, float y, float width, float height, float radiusX, float radiusY)
    {
        // Like the other unstyled overloads, this passes a null context, and DrawRectSpan then
        // skips every context-dependent step.
        this.DrawHexagonLikeStyled(x, y, width, height, radiusX, radiusY, null);
    }

    //////--------------------------------------------------------------------------

    public void DrawRoundRect(RectangleF rect, float radiusX, float radiusY)
    {
        this.DrawRoundRectStyled(rect, radiusX, radiusY, null);
    }

    //////--------------------------------------------------------------------------

    public void DrawRoundRectStyled(RectangleF rect, float radiusX, float radiusY, RenderContext2 context)
    {
        // RectangleF.Empty as the clip lets ContainsOrHasElement decide whether any clipping is
        // written.
        this.DrawRectSpan(rect, radiusX, radiusY, context, RectangleF.Empty);
    }

    //////--------------------------------------------------------------------------

    public void DrawRectSpan(RectangleF rect, float radiusX, float radiusY, RenderContext2 context, RectangleF clip)
    {
        // If PaintRectangle reports true, the outline is treated as handled and nothing below
        // runs.
        if (this.PaintRectangle(rect, radiusX, radiusY, context, clip))
            return;

        if (context != null)
        {
            // The state's bounds keep the rectangle's position and width. The height is capped by
            // GetScaleFactor at the top edge. For example, a height of 100 with a factor of 60
            // gives 60.
            context.SetBounds(new RectangleF(rect.X, rect.Y, rect.Width, Math.Min(rect.Height, this.GetScaleFactor(rect.Y))));
            // The page-tree entry is applied only when the host frame is a PdfPage2. Other hosts
            // skip this step.
            PdfPage2 page = this.Host() as PdfPage2;
            if (page != null)
                context.Apply(this.document.GetPageTree().GetEntry(page));
        }

        // The order matters: PaintImage gets the caller's rectangle, and only afterwards is it
        // rounded and then transformed into the coordinates used for the path.
        this.PaintImage(context, rect);
        rect = this.RoundRectangle(rect);
        rect = this.TransformRectangle(rect);

        // The arguments are left, bottom (Y plus height), right and top. An empty segment list
        // ends the call before any operator is written.
        ArrayList segments = this.BuildArcBeziers(rect.X, rect.Y + rect.Height, rect.X + rect.Width, rect.Y, radiusX, radiusY);
        if (segments.Count == 0)
            return;

        // Each segment is a float array. Entries 0 and 1 are its start point, and entries 2 to 7
        // are the six operands written per segment.
        float[] segment = (float[])segments[0];
        // Clipping is opened before the path and closed after it, using the same
        // ContainsOrHasElement test both times so the two steps stay paired.
        if (this.ContainsOrHasElement(clip, context))
        {
            this.ClipToRectangle(context, clip);
            this.DrawBoxEdges(context, clip);
        }

        if (context != null)
            this.WriteNameToken(context.GetStateName());

        // The path starts with the cell bounds, moves to the first segment's start, and then
        // writes every segment's six operands, including the first segment's own.
        this.WriteCellBounds(context);
        this.WriteLineTo(segment[0], segment[1]);
        for (int index = 0; index < segments.Count; index++)
        {
            segment = (float[])segments[index];
            this.WriteSixOperands(segment[2], segment[3], segment[4], segment[5], segment[6], segment[7]);
        }

        // For an outline, the end-path operator is written only when the state has a non-empty
        // fill colour or a fill pattern. A null context never gets it.
        if (context != null)
        {
            if (!context.GetFillColor().IsEmpty() || context.GetFillPattern() != null)
                this.WriteEndPath();
        }

        // The closing cell-bounds path and the clip end come before Emit, so the output flushed by
        // Emit holds the complete shape.
        this.WriteCellBoundsPath(context);
        if (this.ContainsOrHasElement(clip, context))
            this.EndClipIfNeeded(context);

        this.Emit();
    }

    //////--------------------------------------------------------------------------

    public void FillHexagonLikeStyled(float x, float y, float width, float height, float radiusX, float radiusY, RenderContext2 context)
    {
        this.FillRoundRectStyled(new RectangleF(x, y, width, height), radiusX, radiusY, context);
    }

    //////--------------------------------------------------------------------------

    public void FillHexagonLike(float x, float y, float width, float height, float radiusX, float radiusY)
    {
        this.FillHexagonLikeStyled(x, y, width, height, radiusX, radiusY, null);
    }

    //////--------------------------------------------------------------------------

    public void FillRoundRect(RectangleF rect, float radiusX, float radiusY)
    {
        this.FillRoundRectStyled(rect, radiusX, radiusY, null);
    }

    //////--------------------------------------------------------------------------

    public void FillRoundRectStyled(RectangleF rect, float radiusX, float radiusY, RenderContext2 context)
    {
        this.FillRectSpan(rect, radiusX, radiusY, context, RectangleF.Empty);
    }

    //////--------------------------------------------------------------------------

    public void FillRectSpan(RectangleF rect, float radiusX, float radiusY, RenderContext2 context, RectangleF clip)
    {
        // Same sequence as DrawRectSpan, except no bounds or page entry are set on the context
        // before painting.
        if (this.PaintRectangle(rect, radiusX, radiusY, context, clip))
            return;

        this.PaintImage(context, rect);
        rect = this.RoundRectangle(rect);
        rect = this.TransformRectangle(rect);

        ArrayList segments = this.BuildArcBeziers(rect.X, rect.Y + rect.Height, rect.X + rect.Width, rect.Y, radiusX, radiusY);
        if (segments.Count == 0)
            return;

        float[] segment = (float[])segments[0];
        if (this.ContainsOrHasElement(clip, context))
        {
            this.ClipToRectangle(context, clip);
            this.DrawBoxEdges(context, clip);
        }

        if (context != null)
            this.WriteNameToken(context.GetStateName());

        this.WriteCellBounds(context);
        // The fill path first moves to the rectangle's centre. Example: (10, 20, 100, 40) gives
        // (60, 40). It then writes the first segment's start point with WriteCoordinates before
        // the curves.
        this.WriteLineTo(rect.X + rect.Width / 2f, rect.Y + rect.Height / 2f);
        this.WriteCoordinates(segment[0], segment[1]);
        for (int index = 0; index < segments.Count; index++)
        {
            segment = (float[])segments[index];
            this.WriteSixOperands(segment[2], segment[3], segment[4], segment[5], segment[6], segment[7]);
        }

        // Unlike the outline, the fill always writes the end-path operator, whatever the context
        // holds.
        this.WriteEndPath();
        this.WriteCellBoundsPath(context);
        if (this.ContainsOrHasElement(clip, context))
            this.EndClipIfNeeded(context);

        this.Emit();
    }

    #endregion

    //--------------------------------------------------------------------------

    #region DrawText() Methods

    //////--------------------------------------------------------------------------

    public string DrawStringInBoxStyled(float x, float y, float width, float height, string text, Font2 font, RenderContext2 context)
    {
        // Text and font are checked here, before the rectangle is built, so a missing argument
        // fails with its own message.
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        RectangleF rectangle = new RectangleF(x, y, width, height);
        // Returns whatever MeasureTextInRect returns for the box, the style and an empty clip.
        string returnString = this.MeasureTextInRect(rectangle, text, font, context, RectangleF.Empty);

        return returnString;
    }

    //////--------------------------------------------------------------------------

    public string DrawStringInBox(float x, float y, float width, float height, string text, Font2 font)
    {
        // This overload does no argument checks of its own, so null text or font goes straight to
        // MeasureTextInRect.
        RectangleF rectangle = new RectangleF(x, y, width, height);
        string returnString = this.MeasureTextInRect(rectangle, text, font, null, RectangleF.Empty);

        return returnString;
    }

    //////--------------------------------------------------------------------------

    public string DrawStringInBoxClipped(float x, float y, float width, float height, string text, Font2 font, RectangleF clip)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        RectangleF rectangle = new RectangleF(x, y, width, height);
        string returnString = this.MeasureTextInRect(rectangle, text, font, null, clip);

        return returnString;
    }

    //////--------------------------------------------------------------------------

    public string DrawStringInBoxClippedStyled(float x, float y, float width, float height, string text, Font2 font, RenderContext2 context, RectangleF clip)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        RectangleF layoutRectangle = new RectangleF(x, y, width, height);
        string returnString = this.MeasureTextInRect(layoutRectangle, text, font, context, clip);

        return returnString;
    }

    //////--------------------------------------------------------------------------

    public string DrawStringAtXYClipped(float x, float y, float layoutWidth, string text, Font2 font, RenderContext2 context, RectangleF clip)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        // The height is measured first against layoutWidth, so the box built next is exactly as
        // tall as the wrapped text needs.
        SizeF returnContentSize = this.MeasureStringScaled(text, font, layoutWidth, context);
        RectangleF layoutRectangle = new RectangleF(x, y, layoutWidth, returnContentSize.Height);

        return this.MeasureTextInRect(layoutRectangle, text, font, context, clip);
    }

    //////--------------------------------------------------------------------------

    public string DrawStringAtSize(PointF location, SizeF size, string text, Font2 font)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        RectangleF layoutRectangle = new RectangleF(location, size);
        string returnString = this.MeasureTextInRect(layoutRectangle, text, font, null, RectangleF.Empty);

        return returnString;
    }

    //////--------------------------------------------------------------------------

    public string FormatTextLine(PointF location, float width, float height, string text, Font2 font)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        RectangleF rectangle = new RectangleF(location.X, location.Y, width, height);
        string returnString = this.MeasureTextInRect(rectangle, text, font, null, RectangleF.Empty);

        return returnString;
    }

    //////--------------------------------------------------------------------------

    public string DrawStringAtSizeStyled(PointF location, SizeF size, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        RectangleF layoutRectangle = new RectangleF(location, size);
        string returnString = this.MeasureTextInRect(layoutRectangle, text, font, context, RectangleF.Empty);

        return returnString;
    }

    //////--------------------------------------------------------------------------

    public string DrawStringAtSizeClipped(PointF location, SizeF size, string text, Font2 font, RectangleF clip)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        RectangleF layoutRectangle = new RectangleF(location, size);
        string returnString = this.MeasureTextInRect(layoutRectangle, text, font, null, clip);

        return returnString;
    }

    //////--------------------------------------------------------------------------

    public string DrawStringAtPointScaled(PointF location, float layoutWidth, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        SizeF returnContentSize = this.MeasureStringScaled(text, font, layoutWidth, context);
        RectangleF layoutRectangle = new RectangleF(location, new SizeF(layoutWidth, returnContentSize.Height));

        // Same height-first sizing as DrawStringAtXYClipped, but with no clip.
        return this.MeasureTextInRect(layoutRectangle, text, font, context, RectangleF.Empty);
    }

    //////--------------------------------------------------------------------------

    public string DrawStringAtSizeClippedStyled(PointF location, SizeF size, string text, Font2 font, RectangleF clip, RenderContext2 context)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        RectangleF layoutRectangle = new RectangleF(location, size);
        string returnString = this.MeasureTextInRect(layoutRectangle, text, font, context, clip);

        return returnString;
    }

    //////--------------------------------------------------------------------------

    public string DrawStringInRect(RectangleF layoutRectangle, string text, Font2 font)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        return this.MeasureTextInRect(layoutRectangle, text, font, null, RectangleF.Empty);
    }

    //////--------------------------------------------------------------------------

    public string DrawStringInRectStyled(RectangleF layoutRectangle, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75894697));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75903086));

        // A null style is replaced with GetTransform's state, so MeasureTextInRect always receives
        // a context from this overload.
        if (context == null)
            context = this.GetTransform();

        return this.MeasureTextInRect(layoutRectangle, text, font, context, RectangleF.Empty);
    }

    #endregion
}
