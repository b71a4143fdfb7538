/*
 * Turns each drawing call into a recorded AnchoredShape instead of painting it. Every overload
 * family funnels into one recording method, which appends a new shape to the backing item list
 * through CreateShape, tags it with a DrawOperation2 kind, stores the call's arguments as an
 * ordered operand array and, for most kinds, sets Bounds from the geometry. Measuring calls go the
 * other way: they forward to the layout of the document's last page, which is looked up again on
 * every call. Clip bounds, fill style, unit and the two flags are plain stored values that callers
 * can read back. Shapes land in the list in call order, and each shape is appended before its
 * operands and bounds are set.
 */
using System;
using System.Drawing;

/// <summary>
/// Drawing surface that records drawing operations as shapes appended to a backing item list.
/// </summary>
internal sealed class DrawingSurface : IGraphicsContext, ITextRenderer2
{
    #region[fields]

    /// <summary>
    /// Items that receive the recorded shapes
    /// </summary>
    private BackingItemList _items;

    /// <summary>
    /// Current clip bounds
    /// </summary>
    private RectangleF _clipBounds;

    /// <summary>
    /// Current measure unit
    /// </summary>
    private MeasureUnit _unit;

    /// <summary>
    /// Current fill style
    /// </summary>
    private FillStyle _fillStyle;

    /// <summary>
    /// Document the surface belongs to
    /// </summary>
    private Document2 _document;

    /// <summary>
    /// Anti-alias flag
    /// </summary>
    private bool _antiAlias;

    /// <summary>
    /// Clipped flag
    /// </summary>
    private bool _clipped;

    /// <summary>
    /// Handlers are added by SetPaintOptions and removed by SetFillOptions; the event is private,
    /// so those two methods are the only way to change its subscriber list from outside the class.
    /// </summary>
    private event InvalidatedHandler Invalidated;

    /// <summary>
    /// Rendered follows the same pattern: SetRenderOptions subscribes a handler and
    /// SetFillRenderOptions unsubscribes it.
    /// </summary>
    private event RenderedHandler Rendered;
    #endregion

    #region[constructor]
    /// <summary>
    /// Initializes a new instance of the DrawingSurface class.
    /// </summary>
    /// <param name="document">Document the surface belongs to</param>
    /// <param name="items">Items that receive the recorded shapes</param>
    public DrawingSurface(Document2 document, BackingItemList items)
    {
        // Both arguments are required because every measuring call goes through the document's
        // last page and every drawing call appends to the item list; each null is rejected before
        // anything is stored.
        if (document == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (items == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // Nothing else is initialised here, so clip bounds start as RectangleF.Empty, the
        // anti-alias and clipped flags start false, and the unit and fill style hold their type's
        // default until set.
        _document = document;
        _items = items;
    }
    #endregion

    #region[public methods]

    /// <summary>
    /// Returns the area covered by the recorded items.
    /// </summary>
    public RectangleF GetVisibleBounds()
    {
        // The rectangle is anchored at the origin, so its size is the full extent of everything
        // recorded so far rather than a tight box around the items; DrawStringAtXYClipped uses its
        // height as the height of a text box.
        return new RectangleF(PointF.Empty, _items.GetExtent());
    }

    public int GetStringLength(string text)
    {
        return -1;
    }

    public void Save()
    {
    }

    public void Restore()
    {
    }

    public void ResetState()
    {
    }

    public bool IsDisposedState()
    {
        return true;
    }

    public RectangleF GetClipBounds()
    {
        return _clipBounds;
    }

    public void SetClipBounds(RectangleF clipBounds)
    {
        // For a RectangleF value this comparison only skips an assignment that would change
        // nothing, so the effect is the same as assigning unconditionally; GetClipBounds hands the
        // value back unchanged.
        if (_clipBounds != clipBounds)
        {
            _clipBounds = clipBounds;
        }
    }

    public FillStyle GetPen()
    {
        return _fillStyle;
    }

    public void QualityMode(FillStyle fillStyle)
    {
        // Stores the fill style that GetPen returns; as with the clip bounds, the comparison only
        // avoids rewriting an equal value.
        if (_fillStyle != fillStyle)
        {
            _fillStyle = fillStyle;
        }
    }

    public MeasureUnit GetBrush()
    {
        return _unit;
    }

    public void SetBrush(MeasureUnit unit)
    {
        // The unit kept here is what GetBrush returns; BlendBrushes takes its source and target
        // units as arguments and does not read this field.
        if (_unit != unit)
        {
            _unit = unit;
        }
    }

    public ImageFrameCollection GetImageFrames()
    {
        return null;
    }

    public bool GetAntiAlias()
    {
        return _antiAlias;
    }

    public void SetAntiAlias(bool antiAlias)
    {
        // A plain flag with no validation; GetAntiAlias returns the last value written, or false
        // before any call.
        _antiAlias = antiAlias;
    }

    public bool IsClipped()
    {
        return _clipped;
    }

    public void SetClipped(bool clipped)
    {
        // Like the anti-alias flag, this is stored without checks, and IsClipped returns false
        // until it is set.
        _clipped = clipped;
    }

    public RenderContext2 GetTransform()
    {
        // A new DefaultPen is made on every call, so callers never share one instance; DrawLayout
        // and DrawLayoutSized use it as their context instead of null.
        return new DefaultPen();
    }

    public IBuffer GetSettings()
    {
        // Each call builds a fresh GraphicsState2, and the surface keeps no reference to it, so
        // repeated calls return distinct objects.
        return new GraphicsState2();
    }

    public IBuffer GetStateAt(int index)
    {
        // The index, and in the next overload the blend mode, are passed straight to the
        // GraphicsState2 constructor without any range check here.
        return new GraphicsState2(index);
    }

    public IBuffer GetStateAtWithOptions(int index, BlendMode mode)
    {
        return new GraphicsState2(index, mode);
    }

    /// <summary>
    /// Creates an image source from the specified image.
    /// </summary>
    public ImageSource DrawImageAsIs(Image image)
    {
        // Only wraps the image through ImageSourceFactory.FromImage; unlike DrawImageAt it appends
        // no shape, so nothing is recorded for the page.
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return ImageSourceFactory.FromImage(image);
    }

    public RankedItem FillString(float x, float y, string text, Font2 font)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return null;
    }

    public RankedItem FillStringStyled(float x, float y, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (context == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return null;
    }

    public float GetScaleFactor(float value)
    {
        return 0f;
    }

    public float GetScaleFactorStyled(float value, RenderContext2 context)
    {
        if (context == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return 0f;
    }

    public SizeF MeasureStringAs(string text, Font2 font)
    {
        // Forwards with a null context; MeasureStringStyled checks only text and font, so the null
        // context reaches the layout unchanged.
        return MeasureStringStyled(text, font, (RenderContext2)null);
    }

    public int GetCharWidthStyled(float size, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (context == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // All three arguments are checked before delegating, and the count then comes entirely
        // from the layout of the document's last page as found by GetCurrentLayout.
        return GetCurrentLayout().GetCharWidthStyled(size, text, font, context);
    }

    public int GetCharWidth(float size, string text, Font2 font)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // The same delegation without a context, so only text and font are checked.
        return GetCurrentLayout().GetCharWidth(size, text, font);
    }

    public int GetCharWidthScaled(float size, Font2 font, RenderContext2 context)
    {
        if (context == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Context and font are checked, but no text is passed; the layout works from the size and
        // font alone.
        return GetCurrentLayout().GetCharWidthScaled(size, font, context);
    }

    public int GetCharWidthScaledBase(float size, Font2 font)
    {
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Only the font is required; the size goes to the layout as given.
        return GetCurrentLayout().GetCharWidthScaledBase(size, font);
    }

    public SizeF MeasureStringStyled(string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // The context is not checked here, which is what lets MeasureStringAs pass null; the size
        // returned is whatever the last page's layout reports.
        return GetCurrentLayout().MeasureStringStyled(text, font, context);
    }

    public SizeF MeasureStringScaled(string text, Font2 font, float size, RenderContext2 context)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Text and font are checked, while the size and context are passed to the layout
        // unchanged.
        return GetCurrentLayout().MeasureStringScaled(text, font, size, context);
    }

    /// <summary>
    /// Converts a value from one measure unit to another.
    /// </summary>
    public float BlendBrushes(float value, MeasureUnit fromUnit, MeasureUnit toUnit)
    {
        // The conversion runs entirely in DrawingHelpers.ConvertUnits with the two units given, so
        // the surface's stored unit plays no part in the result.
        return DrawingHelpers.ConvertUnits(value, fromUnit, toUnit);
    }

    /// <summary>
    /// Draws RTF text at the specified location.
    /// </summary>
    public void DrawRtfText(float x, float y, string rtfText)
    {
        // This overload rejects null with a different resolver code from its siblings, then
        // forwards with a null context to the overload that derives width and height from the
        // page.
        if (rtfText == null)
        {
            throw new Exception(StringResolver.Decode(-75897413));
        }
        DrawRtfText(new PointF(x, y), rtfText, (RenderContext2)null);
    }

    public void DrawRtfText(float x, float y, string rtfText, RenderContext2 context)
    {
        if (rtfText == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // All coordinate overloads build a PointF and join the PointF-based chain, so the null
        // check repeats at each step.
        DrawRtfText(new PointF(x, y), rtfText, context);
    }

    public void DrawRtfText(PointF location, string rtfText)
    {
        if (rtfText == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        DrawRtfText(location, rtfText, (RenderContext2)null);
    }

    /// <summary>
    /// Draws RTF text at the specified location, using the space left on the current page.
    /// </summary>
    public void DrawRtfText(PointF location, string rtfText, RenderContext2 context)
    {
        if (rtfText == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Width and height are whatever remains of the last page's available area after the
        // location offset. For example, an available width of 500 with X at 50 gives 450, and an
        // available height of 700 with Y at 100 gives 600. A location past the available area
        // yields a negative size, which is passed on as it is.
        float width = GetCurrentLayout().AvailableWidth() - location.X;
        float height = GetCurrentLayout().AvailableHeight() - location.Y;
        DrawRtfText(location, rtfText, width, height, context);
    }

    public void DrawRtfText(float x, float y, string rtfText, float width, float height)
    {
        if (rtfText == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        DrawRtfText(new PointF(x, y), rtfText, width, height, (RenderContext2)null);
    }

    public void DrawRtfText(float x, float y, string rtfText, float width, float height, RenderContext2 context)
    {
        if (rtfText == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        DrawRtfText(new PointF(x, y), rtfText, width, height, context);
    }

    public void DrawRtfText(PointF location, string rtfText, float width, float height)
    {
        if (rtfText == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        DrawRtfText(location, rtfText, width, height, (RenderContext2)null);
    }

    /// <summary>
    /// Records RTF text drawn in the specified area.
    /// </summary>
    public void DrawRtfText(PointF location, string rtfText, float width, float height, RenderContext2 context)
    {
        if (rtfText == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // The RTF record stores location, text, width, height and context in that order, and
        // unlike the geometric records it assigns no Bounds.
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawRTFText);
        shape.SetValues(ValidateOperands(new object[] { location, rtfText, width, height, context }));
    }

    /// <summary>
    /// Records an image watermark loaded from the specified file.
    /// </summary>
    public SizeF MeasureStringSize(string imagePath, TextAlignment2 alignment)
    {
        // Null and empty paths are rejected with separate messages before Image.FromFile runs; a
        // missing or unreadable file then fails inside Image.FromFile rather than here.
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75897514));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75897479));
        }
        // Loads the file into a System.Drawing Image, then follows the same path as a
        // caller-supplied image.
        return MeasureImageSize(Image.FromFile(imagePath), alignment);
    }

    public SizeF MeasureImageSize(Image image, TextAlignment2 alignment)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Wrapping through ImageSourceFactory.FromImage means the watermark record always holds an
        // ImageSource, whichever overload was called.
        ImageSource source = ImageSourceFactory.FromImage(image);
        return MeasureImage(source, alignment);
    }

    /// <summary>
    /// Records an image watermark.
    /// </summary>
    public SizeF MeasureImage(ImageSource image, TextAlignment2 alignment)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Records the image and alignment only, with no Bounds. The returned size is always
        // SizeF.Empty, so none of the three image-watermark overloads gives the caller a
        // measurement.
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawImageWatermark);
        shape.SetValues(ValidateOperands(new object[] { image, alignment }));
        return SizeF.Empty;
    }

    /// <summary>
    /// Records a text watermark.
    /// </summary>
    public SizeF MeasureString(string text, Font2 font)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Records text and font for a text watermark. The font is not locked here, unlike in
        // DrawTextAtPoint and MeasureTextInRect, and the returned size is always SizeF.Empty.
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawTextWatermark);
        shape.SetValues(ValidateOperands(new object[] { text, font }));
        return SizeF.Empty;
    }

    /// <summary>
    /// Draws an arc on the page.
    /// </summary>
    public void DrawHexagonLikeStyled(float x, float y, float width, float height, float startAngle, float sweepAngle, RenderContext2 context)
    {
        // Builds the rectangle from the four numbers and joins the rectangle-based chain, which
        // ends in DrawRectSpan with an empty part to draw.
        DrawRoundRectStyled(new RectangleF(x, y, width, height), startAngle, sweepAngle, context);
    }

    public void DrawHexagonLike(float x, float y, float width, float height, float startAngle, float sweepAngle)
    {
        DrawHexagonLikeStyled(x, y, width, height, startAngle, sweepAngle, (RenderContext2)null);
    }

    public void DrawRoundRect(RectangleF rect, float startAngle, float sweepAngle)
    {
        DrawRoundRectStyled(rect, startAngle, sweepAngle, (RenderContext2)null);
    }

    public void DrawRoundRectStyled(RectangleF rect, float startAngle, float sweepAngle, RenderContext2 context)
    {
        // Passes RectangleF.Empty as the part to draw; only callers that use DrawRectSpan directly
        // supply their own.
        DrawRectSpan(rect, startAngle, sweepAngle, context, RectangleF.Empty);
    }

    /// <summary>
    /// Records an arc.
    /// </summary>
    public void DrawRectSpan(RectangleF rect, float startAngle, float sweepAngle, RenderContext2 context, RectangleF partToDraw)
    {
        // The operands are the rectangle, start angle, sweep angle, context and part to draw, in
        // that order.
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawArc);
        shape.SetValues(ValidateOperands(new object[] { rect, startAngle, sweepAngle, context, partToDraw }));
        // Bounds take the whole ellipse rectangle whatever the angles are: rect (10, 20, 100, 50)
        // with a start of 0 and a sweep of 90 still gets bounds (10, 20, 100, 50), so the extent
        // can be larger than the drawn arc.
        shape.Bounds = rect;
    }

    /// <summary>
    /// Draws a pie on the page.
    /// </summary>
    public void FillHexagonLikeStyled(float x, float y, float width, float height, float startAngle, float sweepAngle, RenderContext2 context)
    {
        // This chain mirrors the arc chain step for step but ends in FillRectSpan, which records a
        // DrawPie kind instead.
        FillRoundRectStyled(new RectangleF(x, y, width, height), startAngle, sweepAngle, context);
    }

    public void FillHexagonLike(float x, float y, float width, float height, float startAngle, float sweepAngle)
    {
        FillHexagonLikeStyled(x, y, width, height, startAngle, sweepAngle, (RenderContext2)null);
    }

    public void FillRoundRect(RectangleF rect, float startAngle, float sweepAngle)
    {
        FillRoundRectStyled(rect, startAngle, sweepAngle, (RenderContext2)null);
    }

    public void FillRoundRectStyled(RectangleF rect, float startAngle, float sweepAngle, RenderContext2 context)
    {
        FillRectSpan(rect, startAngle, sweepAngle, context, RectangleF.Empty);
    }

    /// <summary>
    /// Records a pie.
    /// </summary>
    public void FillRectSpan(RectangleF rect, float startAngle, float sweepAngle, RenderContext2 context, RectangleF partToDraw)
    {
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawPie);
        shape.SetValues(ValidateOperands(new object[] { rect, startAngle, sweepAngle, context, partToDraw }));
        // As with arcs, the bounds are the full rectangle and are never narrowed to the slice the
        // angles select.
        shape.Bounds = rect;
    }

    /// <summary>
    /// Draws a multi-line text in the specified area.
    /// </summary>
    public string DrawStringInBoxStyled(float x, float y, float width, float height, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Text and font are checked here and again in MeasureTextInRect; the string handed back is
        // always that method's result.
        RectangleF rect = new RectangleF(x, y, width, height);
        return MeasureTextInRect(rect, text, font, context, RectangleF.Empty);
    }

    public string DrawStringInBox(float x, float y, float width, float height, string text, Font2 font)
    {
        RectangleF rect = new RectangleF(x, y, width, height);
        // This overload has no null checks of its own; DrawStringInRectStyled performs them before
        // anything is recorded.
        return DrawStringInRectStyled(rect, text, font, (RenderContext2)null);
    }

    public string DrawStringInBoxClipped(float x, float y, float width, float height, string text, Font2 font, RectangleF partToDraw)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF rect = new RectangleF(x, y, width, height);
        return MeasureTextInRect(rect, text, font, (RenderContext2)null, partToDraw);
    }

    public string DrawStringInBoxClippedStyled(float x, float y, float width, float height, string text, Font2 font, RenderContext2 context, RectangleF partToDraw)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF rect = new RectangleF(x, y, width, height);
        return MeasureTextInRect(rect, text, font, context, partToDraw);
    }

    public string DrawStringAtSize(PointF location, SizeF size, string text, Font2 font)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF rect = new RectangleF(location, size);
        return MeasureTextInRect(rect, text, font, (RenderContext2)null, RectangleF.Empty);
    }

    public string DrawStringInArea(PointF location, float width, float height, string text, Font2 font)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF rect = new RectangleF(location.X, location.Y, width, height);
        // Goes through DrawStringInRectStyled, which ends in MeasureTextInRect with
        // RectangleF.Empty as the part to draw and a null context.
        return DrawStringInRectStyled(rect, text, font, (RenderContext2)null);
    }

    public string DrawStringAtSizeStyled(PointF location, SizeF size, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF rect = new RectangleF(location, size);
        return MeasureTextInRect(rect, text, font, context, RectangleF.Empty);
    }

    public string DrawStringAtSizeClipped(PointF location, SizeF size, string text, Font2 font, RectangleF partToDraw)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF rect = new RectangleF(location, size);
        return MeasureTextInRect(rect, text, font, (RenderContext2)null, partToDraw);
    }

    public string DrawStringAtSizeClippedStyled(PointF location, SizeF size, string text, Font2 font, RectangleF partToDraw, RenderContext2 context)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF rect = new RectangleF(location, size);
        return MeasureTextInRect(rect, text, font, context, partToDraw);
    }

    public string DrawStringInRect(RectangleF rect, string text, Font2 font)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return DrawStringInRectStyled(rect, text, font, (RenderContext2)null);
    }

    public string DrawStringInRectStyled(RectangleF rect, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return MeasureTextInRect(rect, text, font, context, RectangleF.Empty);
    }

    public string DrawStringInRectClipped(RectangleF rect, string text, Font2 font, RectangleF partToDraw)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return MeasureTextInRect(rect, text, font, (RenderContext2)null, partToDraw);
    }

    /// <summary>
    /// Records a multi-line text drawn in the specified area.
    /// </summary>
    public string MeasureTextInRect(RectangleF rect, string text, Font2 font, RenderContext2 context, RectangleF partToDraw)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // The DrawMultiText shape is appended first, then it stores rect, text, font, context and
        // part to draw; its bounds are exactly the layout rectangle, not a measured text size.
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawMultiText);
        shape.SetValues(ValidateOperands(new object[] { rect, text, font, context, partToDraw }));
        shape.Bounds = rect;

        // When the font is a TextMetricsProxy it is marked locked only after the shape holds it;
        // other fonts are left untouched.
        TextMetricsProxy metrics = (object)font as TextMetricsProxy;
        if (metrics != null)
        {
            metrics.SetLocked(true);
        }

        // Every multi-line text overload that ends here returns string.Empty.
        return string.Empty;
    }

    public string DrawStringAtXYClipped(float x, float y, float width, string text, Font2 font, RenderContext2 context, RectangleF partToDraw)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // The box height is the full height of the recorded extent, measured from the origin
        // rather than from y. With an extent 300 high and y at 100, the box is still 300 high and
        // reaches down to 400.
        RectangleF visibleBounds = GetVisibleBounds();
        return DrawStringInBoxClippedStyled(x, y, width, visibleBounds.Height, text, font, context, partToDraw);
    }

    public string DrawStringAtPointScaled(PointF location, float width, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Passes RectangleF.Empty as the part to draw, together with the width and the given
        // context.
        return DrawStringAtXYClipped(location.X, location.Y, width, text, font, context, RectangleF.Empty);
    }

    /// <summary>
    /// Draws a text string at a specified location with a specified font.
    /// </summary>
    public void DrawStringAtPoint(PointF location, string text, Font2 font)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        DrawStringAtStyledClipped(location.X, location.Y, text, font, (RenderContext2)null, RectangleF.Empty);
    }

    public void DrawStringAtPointStyled(PointF location, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Goes straight to DrawTextAtPoint, with RectangleF.Empty as the part to draw.
        DrawTextAtPoint(location, text, font, context, RectangleF.Empty);
    }

    /// <summary>
    /// Records a text string drawn at a specified location.
    /// </summary>
    public void DrawTextAtPoint(PointF location, string text, Font2 font, RenderContext2 context, RectangleF partToDraw)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawText);
        shape.SetValues(ValidateOperands(new object[] { location, text, font, context, partToDraw }));
        // Bounds are sized by the font's own MeasureString rather than by the page layout that the
        // measuring methods use.
        shape.Bounds = new RectangleF(location, font.MeasureString(text));

        TextMetricsProxy metrics = (object)font as TextMetricsProxy;
        // The same locking step as in MeasureTextInRect, applied only after the shape is recorded.
        if (metrics != null)
        {
            metrics.SetLocked(true);
        }
    }

    public void DrawStringAt(float x, float y, string text, Font2 font)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Forwards to DrawStringAtStyled with a null context, which then reaches DrawTextAtPoint
        // with an empty part to draw.
        DrawStringAtStyled(x, y, text, font, (RenderContext2)null);
    }

    public void DrawStringAtStyled(float x, float y, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        PointF location = new PointF(x, y);
        // The point is built from x and y and recorded with an empty part to draw.
        DrawTextAtPoint(location, text, font, context, RectangleF.Empty);
    }

    public void DrawStringAtStyledClipped(float x, float y, string text, Font2 font, RenderContext2 context, RectangleF partToDraw)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        PointF location = new PointF(x, y);
        DrawTextAtPoint(location, text, font, context, partToDraw);
    }

    /// <summary>
    /// Draws a set of points as a polygon.
    /// </summary>
    public void DrawPolygon(PointF[] polygonPoints)
    {
        if (polygonPoints == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Checks the array, then reaches DrawPolyline through DrawPolygonStyled with a null
        // context and an empty part to draw.
        DrawPolygonStyled(polygonPoints, (RenderContext2)null);
    }

    public void DrawPolygonStyled(PointF[] polygonPoints, RenderContext2 context)
    {
        // There is no null check here; DrawPolyline rejects a null array.
        DrawPolyline(polygonPoints, context, RectangleF.Empty);
    }

    /// <summary>
    /// Records a polygon.
    /// </summary>
    public void DrawPolyline(PointF[] polygonPoints, RenderContext2 context, RectangleF partToDraw)
    {
        if (polygonPoints == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // The shape is appended before the points are examined, so an empty array makes
        // GetMinPoint throw after the shape is already in the list.
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawPolygon);
        shape.SetValues(ValidateOperands(new object[] { polygonPoints, context, partToDraw }));
        // Bounds come from the smallest X and Y and the furthest distance from them. Points (10,
        // 40), (30, 5) and (20, 25) give a minimum of (10, 5) and an extent of 20 by 35, so the
        // bounds are (10, 5, 20, 35).
        PointF minPoint = GetMinPoint(polygonPoints);
        SizeF size = MeasureExtent(minPoint, polygonPoints);
        shape.Bounds = new RectangleF(minPoint, size);
    }

    /// <summary>
    /// Draws a set of path segments.
    /// </summary>
    public void DrawGlyphsAtPoint(PointF location, PathSegment2[] segments)
    {
        if (segments == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Each of these overloads checks the segment array, then supplies a null context, an empty
        // part to draw, or both, before calling DrawGlyphs.
        DrawGlyphs(location, segments, (RenderContext2)null, RectangleF.Empty);
    }

    public void DrawGlyphsAtPointStyled(PointF location, PathSegment2[] segments, RenderContext2 context)
    {
        if (segments == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        DrawGlyphs(location, segments, context, RectangleF.Empty);
    }

    public void DrawGlyphsAtPointClipped(PointF location, PathSegment2[] segments, RectangleF partToDraw)
    {
        if (segments == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        DrawGlyphs(location, segments, (RenderContext2)null, partToDraw);
    }

    /// <summary>
    /// Records a path.
    /// </summary>
    public void DrawGlyphs(PointF location, PathSegment2[] segments, RenderContext2 context, RectangleF partToDraw)
    {
        // DrawGlyphs itself does not check the segments; it records location, segments, context
        // and part to draw.
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawPath);
        shape.SetValues(ValidateOperands(new object[] { location, segments, context, partToDraw }));
        float top, left;
        // The vertical helper returns the height and writes the top edge to its out argument, and
        // the horizontal helper returns the width and writes the left edge; both work from the
        // location and segments, and the bounds combine the two spans.
        float height = DrawingHelpers.CurveSpanYFromPoint(location, segments, out top);
        float width = DrawingHelpers.CurveSpanXFromPoint(location, segments, out left);
        shape.Bounds = new RectangleF(left, top, width, height);
    }

    public void DrawGlyphRun(float x, float y, PathSegment2[] segments)
    {
        if (segments == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Builds a point from x and y; the four DrawGlyphRun forms differ only in which context
        // and part to draw they pass.
        DrawGlyphs(new PointF(x, y), segments, (RenderContext2)null, RectangleF.Empty);
    }

    public void DrawGlyphRunStyled(float x, float y, PathSegment2[] segments, RenderContext2 context)
    {
        if (segments == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        DrawGlyphs(new PointF(x, y), segments, context, RectangleF.Empty);
    }

    public void DrawGlyphRunClipped(float x, float y, PathSegment2[] segments, RectangleF partToDraw)
    {
        if (segments == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        DrawGlyphs(new PointF(x, y), segments, (RenderContext2)null, partToDraw);
    }

    public void DrawGlyphRunStyledClipped(float x, float y, PathSegment2[] segments, RenderContext2 context, RectangleF partToDraw)
    {
        if (segments == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        DrawGlyphs(new PointF(x, y), segments, context, partToDraw);
    }

    /// <summary>
    /// Draws a line from one point to another.
    /// </summary>
    public void DrawLine(PointF p1, PointF p2)
    {
        // Both line overloads pass an empty part to draw, and DrawLineStyled keeps the caller's
        // context.
        DrawSegment(p1, p2, (RenderContext2)null, RectangleF.Empty);
    }

    public void DrawLineStyled(PointF p1, PointF p2, RenderContext2 context)
    {
        DrawSegment(p1, p2, context, RectangleF.Empty);
    }

    /// <summary>
    /// Records a line.
    /// </summary>
    public void DrawSegment(PointF p1, PointF p2, RenderContext2 context, RectangleF partToDraw)
    {
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawLine);
        // The operands keep p1 and p2 in the caller's order; only the bounds are normalised.
        shape.SetValues(ValidateOperands(new object[] { p1, p2, context, partToDraw }));

        // margins are the same because location of parent box are already included
        float minX = Math.Min(p1.X, p2.X);
        // Bounds always have a non-negative size whichever way the line runs. For p1 (50, 10) and
        // p2 (20, 40), the minimum is (20, 10) with width 30 and height 30, giving (20, 10, 30,
        // 30). A horizontal or vertical line gets zero height or width.
        float minY = Math.Min(p1.Y, p2.Y);
        float width = Math.Abs(Math.Max(p1.X, p2.X) - minX);
        float height = Math.Abs(Math.Max(p1.Y, p2.Y) - minY);
        shape.Bounds = new RectangleF(minX, minY, width, height);
    }

    public void DrawRectangleXYWH(float x1, float y1, float x2, float y2)
    {
        // The four numbers are taken as two end points, (x1, y1) and (x2, y2), and are recorded
        // through DrawSegment as a DrawLine shape.
        PointF p1 = new PointF(x1, y1);
        PointF p2 = new PointF(x2, y2);
        DrawSegment(p1, p2, (RenderContext2)null, RectangleF.Empty);
    }

    public void DrawRectangleXYWHStyled(float x1, float y1, float x2, float y2, RenderContext2 context)
    {
        PointF p1 = new PointF(x1, y1);
        PointF p2 = new PointF(x2, y2);
        DrawSegment(p1, p2, context, RectangleF.Empty);
    }

    public void DrawRectangleXYWHStyledClipped(float x1, float y1, float x2, float y2, RenderContext2 context, RectangleF partToDraw)
    {
        PointF p1 = new PointF(x1, y1);
        PointF p2 = new PointF(x2, y2);
        DrawSegment(p1, p2, context, partToDraw);
    }

    /// <summary>
    /// Draws a rectangle in the page.
    /// </summary>
    public void FillRectangleXYWH(float x, float y, float width, float height)
    {
        // Goes through DrawRectangleStyled and FillRectangleXYWHStyledClipped to DrawRect, so it
        // records the same DrawRectangle kind as the Draw overloads.
        DrawRectangleStyled(new RectangleF(x, y, width, height), (RenderContext2)null);
    }

    public void FillRectangleXYWHStyled(float x, float y, float width, float height, RenderContext2 context)
    {
        // Adds an empty part to draw; every rectangle overload, whether Fill or Draw, ends in
        // DrawRect.
        FillRectangleXYWHStyledClipped(x, y, width, height, context, RectangleF.Empty);
    }

    public void FillRectangleXYWHStyledClipped(float x, float y, float width, float height, RenderContext2 context, RectangleF partToDraw)
    {
        DrawRect(new RectangleF(x, y, width, height), context, partToDraw);
    }

    public void FillRectangle(RectangleF rect)
    {
        DrawRectangleStyled(rect, (RenderContext2)null);
    }

    public void DrawRectangleStyled(RectangleF rect, RenderContext2 context)
    {
        // Unpacks the rectangle into four values only to rebuild the same rectangle one step
        // later, with an empty part to draw.
        FillRectangleXYWHStyledClipped(rect.X, rect.Y, rect.Width, rect.Height, context, RectangleF.Empty);
    }

    /// <summary>
    /// Records a rectangle.
    /// </summary>
    public void DrawRect(RectangleF rect, RenderContext2 context, RectangleF partToDraw)
    {
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawRectangle);
        shape.SetValues(ValidateOperands(new object[] { rect, context, partToDraw }));
        // Bounds equal the given rectangle unchanged, including any negative width or height.
        shape.Bounds = rect;
    }

    public void DrawRectangleAt(PointF location, SizeF size)
    {
        DrawRectangleStyled(new RectangleF(location, size), (RenderContext2)null);
    }

    public void DrawRectangleAtStyled(PointF location, SizeF size, RenderContext2 context)
    {
        DrawRectangleAtStyledClipped(location, size, context, RectangleF.Empty);
    }

    public void DrawRectangleAtStyledClipped(PointF location, SizeF size, RenderContext2 context, RectangleF partToDraw)
    {
        DrawRect(new RectangleF(location, size), context, partToDraw);
    }

    /// <summary>
    /// Draws a circle on the specified location with the specified radius.
    /// </summary>
    public void DrawCircleAtPoint(PointF center, float radius)
    {
        // Goes through DrawCircle, which records with a null context and an empty part to draw.
        DrawCircle(center.X, center.Y, radius);
    }

    public void DrawCircleAtPointStyled(PointF center, float radius, RenderContext2 context)
    {
        DrawArcAt(center, radius, context, RectangleF.Empty);
    }

    /// <summary>
    /// Records a circle.
    /// </summary>
    public void DrawArcAt(PointF center, float radius, RenderContext2 context, RectangleF partToDraw)
    {
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawCircle);
        // The operands are center, radius, context and part to draw.
        shape.SetValues(ValidateOperands(new object[] { center, radius, context, partToDraw }));

        // margins are the same because location of parent box are already included
        float diameter = radius * 2f;
        // For center (50, 50) and radius 10, the bounds are (40, 40, 20, 20). A negative radius
        // gives a negative diameter, which is recorded as it is.
        shape.Bounds = new RectangleF(center.X - radius, center.Y - radius, diameter, diameter);
    }

    public void DrawCircle(float x, float y, float radius)
    {
        PointF center = new PointF(x, y);
        DrawArcAt(center, radius, (RenderContext2)null, RectangleF.Empty);
    }

    public void DrawCircleStyled(float x, float y, float radius, RenderContext2 context)
    {
        PointF center = new PointF(x, y);
        DrawArcAt(center, radius, context, RectangleF.Empty);
    }

    public void DrawCircleStyledClipped(float x, float y, float radius, RenderContext2 context, RectangleF partToDraw)
    {
        PointF center = new PointF(x, y);
        DrawArcAt(center, radius, context, partToDraw);
    }

    /// <summary>
    /// Draws an ellipse on the specified location.
    /// </summary>
    public void DrawArcSweep(PointF point, float radius, float width, float height)
    {
        // Both overloads forward to DrawBezierAt, and the styled one keeps the caller's context.
        DrawBezierAt(point, radius, width, height, (RenderContext2)null, RectangleF.Empty);
    }

    public void DrawArcSweepStyled(PointF point, float radius, float width, float height, RenderContext2 context)
    {
        DrawBezierAt(point, radius, width, height, context, RectangleF.Empty);
    }

    /// <summary>
    /// Records an ellipse.
    /// </summary>
    public void DrawBezierAt(PointF point, float radius, float width, float height, RenderContext2 context, RectangleF partToDraw)
    {
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawEllipse);
        // The operands are point, radius, width, height, context and part to draw.
        shape.SetValues(ValidateOperands(new object[] { point, radius, width, height, context, partToDraw }));
        float diameter = radius * 2f;
        // The box extends by radius plus width horizontally and by radius plus height vertically
        // on each side of the point: point (100, 100), radius 5, width 20 and height 10 give (75,
        // 85, 50, 30).
        RectangleF boundsToSet = new RectangleF(point.X - width - radius, point.Y - height - radius, diameter + width * 2f, diameter + height * 2f);
        shape.Bounds = boundsToSet;
    }

    public void DrawEllipse(float x, float y, float radius, float width, float height)
    {
        PointF point = new PointF(x, y);
        DrawBezierAt(point, radius, width, height, (RenderContext2)null, RectangleF.Empty);
    }

    public void DrawEllipseStyled(float x, float y, float radius, float width, float height, RenderContext2 context)
    {
        PointF point = new PointF(x, y);
        DrawBezierAt(point, radius, width, height, context, RectangleF.Empty);
    }

    public void DrawEllipseStyledClipped(float x, float y, float radius, float width, float height, RenderContext2 context, RectangleF partToDraw)
    {
        PointF point = new PointF(x, y);
        DrawBezierAt(point, radius, width, height, context, partToDraw);
    }

    /// <summary>
    /// Draws the image from the specified file on the page.
    /// </summary>
    public ImageSource DrawImageNamed(PointF point, string imagePath)
    {
        // Every path-based image overload rejects null and empty paths with its own pair of
        // messages, then reaches DrawImageNamedSizedStyledClipped.
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        // Using SizeF.Empty as the size means the recorded bounds have zero width and height at
        // the point.
        return DrawImageNamedSizedStyledClipped(point, imagePath, SizeF.Empty, (RenderContext2)null, RectangleF.Empty);
    }

    public ImageSource DrawImageNamedSized(PointF point, string imagePath, SizeF size)
    {
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        return DrawImageNamedSizedStyledClipped(point, imagePath, size, (RenderContext2)null, RectangleF.Empty);
    }

    public ImageSource DrawImageNamedSizedClipped(PointF point, string imagePath, SizeF size, RectangleF partToDraw)
    {
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        return DrawImageNamedSizedStyledClipped(point, imagePath, size, (RenderContext2)null, partToDraw);
    }

    public ImageSource DrawImageNamedSizedStyled(PointF point, string imagePath, SizeF size, RenderContext2 context)
    {
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        return DrawImageNamedSizedStyledClipped(point, imagePath, size, context, RectangleF.Empty);
    }

    public ImageSource DrawImageNamedSizedStyledClipped(PointF point, string imagePath, SizeF size, RenderContext2 context, RectangleF partToDraw)
    {
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        // If loading throws or returns null, no shape is appended, because Render checks the image
        // before DrawImageAt runs.
        Image image = DrawingHelpers.LoadImageFromFile(imagePath);
        return Render(point, image, size, context, partToDraw);
    }

    public ImageSource DrawImageNamedStyled(PointF point, string imagePath, RenderContext2 context)
    {
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        return DrawImageNamedSizedStyledClipped(point, imagePath, SizeF.Empty, context, RectangleF.Empty);
    }

    public ImageSource DrawImageNamedStyledClipped(PointF point, string imagePath, RenderContext2 context, RectangleF partToDraw)
    {
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        return DrawImageNamedSizedStyledClipped(point, imagePath, SizeF.Empty, context, partToDraw);
    }

    /// <summary>
    /// Draws the specified image on the page.
    /// </summary>
    public ImageSource PlaceImage(PointF point, Image image)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        // These Image-based overloads fill in an empty size, a null context or an empty part to
        // draw, and converge on the five-argument Render.
        return Render(point, image, SizeF.Empty, (RenderContext2)null, RectangleF.Empty);
    }

    public ImageSource PlaceImage(PointF point, Image image, SizeF size)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return Render(point, image, size, (RenderContext2)null, RectangleF.Empty);
    }

    public ImageSource Render(PointF point, Image image, SizeF size, RectangleF partToDraw)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return Render(point, image, size, (RenderContext2)null, partToDraw);
    }

    public ImageSource Render(PointF point, Image image, SizeF size, RenderContext2 context)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return Render(point, image, size, context, RectangleF.Empty);
    }

    public ImageSource Render(PointF point, Image image, SizeF size, RenderContext2 context, RectangleF partToDraw)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        // Converting to an ImageSource here means Image-based and ImageSource-based overloads
        // record the same operand type.
        ImageSource source = ImageSourceFactory.FromImage(image);
        return DrawImageAt(point, source, size, context, partToDraw);
    }

    public ImageSource PlaceImage(PointF point, Image image, RenderContext2 context)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return Render(point, image, SizeF.Empty, context, RectangleF.Empty);
    }

    public ImageSource DrawBitmap(PointF point, ImageSource image)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        // The ImageSource overloads skip conversion and go straight to DrawImageAt.
        return DrawImageAt(point, image, SizeF.Empty, (RenderContext2)null, RectangleF.Empty);
    }

    public ImageSource DrawBitmapAtSized(PointF point, ImageSource image, SizeF size)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return DrawImageAt(point, image, size, (RenderContext2)null, RectangleF.Empty);
    }

    public ImageSource DrawBitmapAtSizedClipped(PointF point, ImageSource image, SizeF size, RectangleF partToDraw)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return DrawImageAt(point, image, size, (RenderContext2)null, partToDraw);
    }

    public ImageSource DrawBitmapAtSizedStyled(PointF point, ImageSource image, SizeF size, RenderContext2 context)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return DrawImageAt(point, image, size, context, RectangleF.Empty);
    }

    /// <summary>
    /// Records an image.
    /// </summary>
    public ImageSource DrawImageAt(PointF point, ImageSource image, SizeF size, RenderContext2 context, RectangleF partToDraw)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawImage);
        // The operands are point, image, size, context and part to draw. The bounds are the point
        // and the given size, so an empty size records a zero-area box.
        shape.SetValues(ValidateOperands(new object[] { point, image, size, context, partToDraw }));
        shape.Bounds = new RectangleF(point, size);
        // The result is always null, so every image overload that returns this call's value also
        // returns null.
        return null;
    }

    public ImageSource DrawBitmapAtStyled(PointF point, ImageSource image, RenderContext2 context)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return DrawImageAt(point, image, SizeF.Empty, context, RectangleF.Empty);
    }

    public ImageSource Render(PointF point, Image image, RenderContext2 context, RectangleF partToDraw)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return Render(point, image, SizeF.Empty, context, partToDraw);
    }

    public ImageSource DrawBitmapAtStyledClipped(PointF point, ImageSource image, RenderContext2 context, RectangleF partToDraw)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return DrawImageAt(point, image, SizeF.Empty, context, partToDraw);
    }

    public ImageSource DrawImageScaledClipped(PointF point, Image image, SizeF size, float scaleX, float scaleY, RenderContext2 context, RectangleF partToDraw)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        // The image is cloned before wrapping, so the ImageSource is built from the copy; Clone
        // returns object, hence the cast back to Image.
        ImageSource source = ImageSourceFactory.FromImage(image.Clone() as Image);
        return DrawBitmapScaledClipped(point, source, size, scaleX, scaleY, context, partToDraw);
    }

    public ImageSource DrawBitmapScaledClipped(PointF point, ImageSource image, SizeF size, float scaleX, float scaleY, RenderContext2 context, RectangleF partToDraw)
    {
        return DrawImageAt(point, image, size, context, partToDraw);
    }

    public ImageSource DrawImageSequence(PointF point, Image[] images, float width, float height, float spacing, RenderContext2 context, RectangleF partToDraw, out int drawnCount, out RectangleF lastBounds, out RectangleF[] drawnBounds)
    {
        throw new Exception(StringResolver.Decode(-75896313));
    }

    /// <summary>
    /// Draws a content block on the page.
    /// </summary>
    public void DrawLayout(PointF location, ContentBlock content)
    {
        if (content == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // With no context given, a new DefaultPen from GetTransform is used, so template records
        // from these overloads carry a non-null context.
        RenderContext2 context = GetTransform();
        DrawLayoutStyled(location, content, context);
    }

    public void DrawLayoutStyled(PointF location, ContentBlock content, RenderContext2 context)
    {
        if (content == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF partToDraw = RectangleF.Empty;
        DrawLayoutStyledClipped(location, content, context, partToDraw);
    }

    public void DrawLayoutStyledClipped(PointF location, ContentBlock content, RenderContext2 context, RectangleF partToDraw)
    {
        if (content == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // The size comes from content.GetSize(), so the bounds follow the block's own size; the
        // sized overloads use the caller's size instead.
        DrawLayoutAt(location, content.GetSize(), content, context, partToDraw);
    }

    public void DrawLayoutSized(PointF location, SizeF size, ContentBlock content)
    {
        if (content == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RenderContext2 context = GetTransform();
        DrawLayoutSizedStyled(location, size, content, context);
    }

    public void DrawLayoutSizedStyled(PointF location, SizeF size, ContentBlock content, RenderContext2 context)
    {
        if (content == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF partToDraw = RectangleF.Empty;
        DrawLayoutAt(location, size, content, context, partToDraw);
    }

    /// <summary>
    /// Records a content block (template).
    /// </summary>
    public void DrawLayoutAt(PointF location, SizeF size, ContentBlock content, RenderContext2 context, RectangleF partToDraw)
    {
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawPDFTemplate);
        // The size is not among the operands; it appears only in Bounds, as location plus size.
        shape.SetValues(ValidateOperands(new object[] { location, content, context, partToDraw }));
        shape.Bounds = new RectangleF(location, size);
    }

    /// <summary>
    /// Draws an image with a mask, both loaded from files.
    /// </summary>
    public ImageSource DrawTextPair(PointF point, string imagePath, string maskPath)
    {
        // Both paths must be non-null and non-empty. All null checks run before the empty checks,
        // so a null mask path is reported even when the image path is empty.
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (maskPath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        if (maskPath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        return DrawTextPairSizedStyled(point, SizeF.Empty, imagePath, maskPath, (RenderContext2)null);
    }

    public ImageSource DrawTextPairStyled(PointF point, string imagePath, string maskPath, RenderContext2 context)
    {
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (maskPath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        if (maskPath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        return DrawTextPairSizedStyled(point, SizeF.Empty, imagePath, maskPath, context);
    }

    public ImageSource DrawTextPairSized(PointF point, SizeF size, string imagePath, string maskPath)
    {
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (maskPath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        if (maskPath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        return DrawTextPairSizedStyled(point, size, imagePath, maskPath, (RenderContext2)null);
    }

    public ImageSource DrawTextPairSizedStyled(PointF point, SizeF size, string imagePath, string maskPath, RenderContext2 context)
    {
        if (imagePath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (maskPath == null)
        {
            throw new Exception(StringResolver.Decode(-75894287));
        }
        if (imagePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        if (maskPath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894371));
        }
        // The image is loaded first and then the mask, so if the image load throws, the mask file
        // is never read.
        Image image = DrawingHelpers.LoadImageFromFile(imagePath);
        Image mask = DrawingHelpers.LoadImageFromFile(maskPath);
        return DrawImagePairSizedStyled(point, size, image, mask, context);
    }

    public ImageSource DrawImagePairAt(PointF point, Image image, Image mask)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        if (mask == null)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        // The Image-based pair overloads check both images, then fill in an empty size or a null
        // context before reaching DrawImagePairSizedClipped.
        return DrawImagePairSizedStyled(point, SizeF.Empty, image, mask, (RenderContext2)null);
    }

    public ImageSource DrawImagePairAtStyled(PointF point, Image image, Image mask, RenderContext2 context)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        if (mask == null)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        return DrawImagePairSizedStyled(point, SizeF.Empty, image, mask, context);
    }

    public ImageSource DrawImagePairSized(PointF point, SizeF size, Image image, Image mask)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        if (mask == null)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        return DrawImagePairSizedStyled(point, size, image, mask, (RenderContext2)null);
    }

    public ImageSource DrawBitmapPair(PointF point, ImageSource image, ImageSource mask)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        if (mask == null)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        // The ImageSource pair overloads need no wrapping and reach DrawImagePair with an empty
        // part to draw.
        return DrawBitmapPairSizedStyled(point, SizeF.Empty, image, mask, (RenderContext2)null);
    }

    public ImageSource DrawBitmapPairSized(PointF point, SizeF size, ImageSource image, ImageSource mask)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        if (mask == null)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        return DrawBitmapPairSizedStyled(point, size, image, mask, (RenderContext2)null);
    }

    public ImageSource DrawImagePairSizedStyled(PointF point, SizeF size, Image image, Image mask, RenderContext2 context)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        if (mask == null)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        return DrawImagePairSizedClipped(point, size, image, mask, context, RectangleF.Empty);
    }

    public ImageSource DrawImagePairSizedClipped(PointF point, SizeF size, Image image, Image mask, RenderContext2 context, RectangleF partToDraw)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        if (mask == null)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        // Both images are wrapped through ImageSourceFactory.FromImage, so the record always holds
        // two ImageSource values.
        ImageSource imageSource = ImageSourceFactory.FromImage(image);
        ImageSource maskSource = ImageSourceFactory.FromImage(mask);
        return DrawImagePair(point, size, imageSource, maskSource, context, partToDraw);
    }

    public ImageSource DrawBitmapPairSizedStyled(PointF point, SizeF size, ImageSource image, ImageSource mask, RenderContext2 context)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        if (mask == null)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        return DrawImagePair(point, size, image, mask, context, RectangleF.Empty);
    }

    /// <summary>
    /// Records an image with a soft mask.
    /// </summary>
    public ImageSource DrawImagePair(PointF point, SizeF size, ImageSource image, ImageSource mask, RenderContext2 context, RectangleF partToDraw)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        if (mask == null)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        AnchoredShape shape = CreateShape();
        // The operand order here is point, size, image, mask, context and part to draw, with size
        // before image, unlike DrawImageAt; the bounds are again point plus size.
        shape.ApplyKind(DrawOperation2.DrawImageWithImageSoftMask);
        shape.SetValues(ValidateOperands(new object[] { point, size, image, mask, context, partToDraw }));
        shape.Bounds = new RectangleF(point, size);
        // Returns null, like DrawImageAt.
        return null;
    }

    public ImageSource DrawImagePairSizedStyledClippedFlag(PointF point, SizeF size, Image image, Image mask, RenderContext2 context, RectangleF partToDraw, bool flag)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        if (mask == null)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        // Wraps both images, then hands them to the ImageSource form, which records the image-mask
        // kind instead of the soft-mask kind.
        ImageSource imageSource = ImageSourceFactory.FromImage(image);
        ImageSource maskSource = ImageSourceFactory.FromImage(mask);
        return DrawBitmapPairSizedStyledClippedFlag(point, size, imageSource, maskSource, context, partToDraw, flag);
    }

    /// <summary>
    /// Records an image with an image mask.
    /// </summary>
    public ImageSource DrawBitmapPairSizedStyledClippedFlag(PointF point, SizeF size, ImageSource image, ImageSource mask, RenderContext2 context, RectangleF partToDraw, bool flag)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        if (mask == null)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        AnchoredShape shape = CreateShape();
        // Same operands and bounds as DrawImagePair, but tagged DrawImageWithImageMask.
        shape.ApplyKind(DrawOperation2.DrawImageWithImageMask);
        shape.SetValues(ValidateOperands(new object[] { point, size, image, mask, context, partToDraw }));
        shape.Bounds = new RectangleF(point, size);
        return null;
    }

    /// <summary>
    /// Draws a bezier curve.
    /// </summary>
    public void DrawQuadPoints(PointF p1, PointF p2, PointF p3, PointF p4)
    {
        // Both point overloads forward to DrawCurve with an empty part to draw.
        DrawCurve(p1, p2, p3, p4, (RenderContext2)null, RectangleF.Empty);
    }

    public void DrawQuadPointsStyled(PointF p1, PointF p2, PointF p3, PointF p4, RenderContext2 context)
    {
        DrawCurve(p1, p2, p3, p4, context, RectangleF.Empty);
    }

    /// <summary>
    /// Records a bezier curve.
    /// </summary>
    public void DrawCurve(PointF p1, PointF p2, PointF p3, PointF p4, RenderContext2 context, RectangleF partToDraw)
    {
        AnchoredShape shape = CreateShape();
        shape.ApplyKind(DrawOperation2.DrawCurveBezier);
        // The operands keep p1 to p4 in order, followed by context and part to draw.
        shape.SetValues(ValidateOperands(new object[] { p1, p2, p3, p4, context, partToDraw }));
        // Bounds enclose all four points, which for a cubic Bezier also contain the curve: p1 (0,
        // 0), p2 (10, 30), p3 (40, -10) and p4 (50, 20) give (0, -10, 50, 40). The box can be
        // larger than the drawn curve.
        shape.Bounds = GetBounds(p1, p2, p3, p4);
    }

    public void DrawQuad(float p1x, float p1y, float p2x, float p2y, float p3x, float p3y, float p4x, float p4y)
    {
        // The eight numbers are paired in order into four points, so any coordinate's position in
        // the argument list decides which point it belongs to.
        PointF p1 = new PointF(p1x, p1y);
        PointF p2 = new PointF(p2x, p2y);
        PointF p3 = new PointF(p3x, p3y);
        PointF p4 = new PointF(p4x, p4y);
        DrawCurve(p1, p2, p3, p4, (RenderContext2)null, RectangleF.Empty);
    }

    public void DrawQuadStyled(float p1x, float p1y, float p2x, float p2y, float p3x, float p3y, float p4x, float p4y, RenderContext2 context)
    {
        PointF p1 = new PointF(p1x, p1y);
        PointF p2 = new PointF(p2x, p2y);
        PointF p3 = new PointF(p3x, p3y);
        PointF p4 = new PointF(p4x, p4y);
        DrawCurve(p1, p2, p3, p4, context, RectangleF.Empty);
    }

    public void DrawQuadStyledClipped(float p1x, float p1y, float p2x, float p2y, float p3x, float p3y, float p4x, float p4y, RenderContext2 context, RectangleF partToDraw)
    {
        PointF p1 = new PointF(p1x, p1y);
        PointF p2 = new PointF(p2x, p2y);
        PointF p3 = new PointF(p3x, p3y);
        PointF p4 = new PointF(p4x, p4y);
        DrawCurve(p1, p2, p3, p4, context, partToDraw);
    }

    public void SetPaintOptions(InvalidatedHandler handler)
    {
        // Adds the handler to Invalidated; a handler added twice is invoked twice, as delegate
        // combination keeps duplicates.
        Invalidated += handler;
    }

    public void SetFillOptions(InvalidatedHandler handler)
    {
        // Removes one occurrence of the handler; removing a handler that was never added leaves
        // the list unchanged.
        Invalidated -= handler;
    }

    public void SetRenderOptions(RenderedHandler handler)
    {
        // Rendered uses the same add and remove pairing as Invalidated, with the same duplicate
        // behaviour.
        Rendered += handler;
    }

    public void SetFillRenderOptions(RenderedHandler handler)
    {
        Rendered -= handler;
    }
    #endregion

    #region[private methods]

    /// <summary>
    /// Layout of the last page of the document
    /// </summary>
    private DocumentLayout GetCurrentLayout()
    {
        // The layout is looked up again on each call, so measurements always use whichever page is
        // last at that moment. The as-cast yields null when the layout is not a DocumentLayout,
        // and a measuring call through it then throws.
        return (object)_document.GetLastPage().GetLayout() as DocumentLayout;
    }

    /// <summary>
    /// Creates a new shape and appends it to the backing items.
    /// </summary>
    private AnchoredShape CreateShape()
    {
        // The shape is given the backing list, then added to that list's child group; the cast to
        // ItemGroup throws if the list is not one. Shapes keep call order, and callers set kind,
        // operands and bounds only after this append.
        AnchoredShape shape = new AnchoredShape(_items);
        ((ItemGroup)(object)_items).GetChildGroup().Add((CollectionItem)shape);
        return shape;
    }

    private object[] ValidateOperands(object[] operands)
    {
        // Every caller builds a fresh array, and that same array comes back unchanged.
        if (operands == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return operands;
    }

    /// <summary>
    /// Returns the rectangle containing the points of the bezier curve
    /// </summary>
    private RectangleF GetBounds(PointF p1, PointF p2, PointF p3, PointF p4)
    {
        return GetBounds(p1.X, p1.Y, p2.X, p2.Y, p3.X, p3.Y, p4.X, p4.Y);
    }

    private RectangleF GetBounds(float p1x, float p1y, float p2x, float p2y, float p3x, float p3y, float p4x, float p4y)
    {
        // Packs the eight coordinates into four points so the minimum and extent helpers can scan
        // them.
        PointF[] points = new PointF[] { new PointF(p1x, p1y), new PointF(p2x, p2y), new PointF(p3x, p3y), new PointF(p4x, p4y) };
        GetBounds(points);
        PointF minPoint = GetMinPoint(points);
        SizeF size = MeasureExtent(minPoint, points);
        return new RectangleF(minPoint, size);
    }

    private RectangleF GetBounds(PointF[] points)
    {
        if (points == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Uses the same minimum-plus-extent method that DrawPolyline applies inline.
        PointF minPoint = GetMinPoint(points);
        SizeF size = MeasureExtent(minPoint, points);
        return new RectangleF(minPoint, size);
    }

    /// <summary>
    /// Finds the top-left point of the rectangle containing all of the given points
    /// </summary>
    private PointF GetMinPoint(PointF[] points)
    {
        if (points == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // An empty array has no first point to seed from, so it is rejected with its own message
        // instead of failing on element 0.
        if (points.Length == 0)
        {
            throw new Exception(StringResolver.Decode(-75891585));
        }

        // Seeds the minimum from the first point and compares from index 1 onward, so a single
        // point is its own minimum.
        PointF minPoint = new PointF(points[0].X, points[0].Y);

        for (int i = 1; i < points.Length; i++)
        {
            minPoint.X = Math.Min(minPoint.X, points[i].X);
            minPoint.Y = Math.Min(minPoint.Y, points[i].Y);
        }

        return minPoint;
    }

    /// <summary>
    /// Measures the area the points cover starting from the given location
    /// </summary>
    private SizeF MeasureExtent(PointF loc, PointF[] points)
    {
        if (points == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (points.Length == 0)
        {
            throw new Exception(StringResolver.Decode(-75891585));
        }

        // Starting from zero means width and height are never negative, and points left of or
        // above loc add nothing. With loc (10, 5) and points (10, 40) and (30, 5), the extent is
        // 20 by 35.
        SizeF maxMeasure = SizeF.Empty;

        for (int i = 0; i < points.Length; i++)
        {
            // Each axis keeps its largest distance from loc on its own, so the width and the
            // height may come from different points.
            maxMeasure.Width = Math.Max(maxMeasure.Width, points[i].X - loc.X);
            maxMeasure.Height = Math.Max(maxMeasure.Height, points[i].Y - loc.Y);
        }

        return maxMeasure;
    }
    #endregion
}
