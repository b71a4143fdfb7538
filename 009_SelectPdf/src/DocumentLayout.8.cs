/*
 * Turns layout elements into page drawing commands, and sends elements that run past the page
 * limit to the root container's renderer. The Paint* methods share one gate. With a non-cropping
 * context they test the element against the limit. In full-break mode they then switch the context
 * to RenderMode.Cropping, shift the geometry, forward the call and restore the mode. A true result
 * tells the caller to draw nothing itself. Writers such as RenderBox, RenderPath, PaintPoints and
 * WriteTextAt append tokens to shared buffers and end with Emit, which packs the buffers into an
 * Annotation on HostSnapshot and clears them, while DrawText and WrapText lay out lines from font
 * metrics.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;
using System.Threading;

internal sealed partial class DocumentLayout : IGraphicsContext, ITextRenderer2
{
    /// <summary>
    /// Hands a rounded rectangle that crosses the page limit to the root renderer.
    /// </summary>
    /// <returns>Returns true if the element was handled as crossing the limit.</returns>
    protected bool PaintRectangle(RectangleF rect, float radiusX, float radiusY, RenderContext2 context, RectangleF clip)
    {
        // The result stays false, leaving the caller to draw the rectangle itself, unless the
        // limit test below sets it.
        bool handled = false;

        // A null context is never forwarded and always gives false.
        if (context == null)
            return false;

        // When IsCropping reports true the whole gate is skipped and false is returned.
        if (!IsCropping(context))
        {
            bool beyondLimit = IsRectBeyondLimit(rect);

            // In full-break mode a crossing element is redrawn by the root renderer. Otherwise it
            // is only reported as handled.
            if (IsFullBreak(context))
            {
                if (beyondLimit)
                {
                    ILayoutMetrics root = GetRootContainer();
                    // The prior mode is saved so the switch to Cropping lasts only for the
                    // forwarded call.
                    RenderMode previousMode = context.GetRenderMode();

                    context.SetRenderMode(RenderMode.Cropping);
                    // ZeroRectTop adjusts the top before forwarding; the change stays local
                    // because rect is a value parameter.
                    rect = ZeroRectTop(rect);
                    ((ITextRenderer2)root.GetRenderer()).DrawRectSpan(rect, radiusX, radiusY, context, clip);
                    handled = true;
                    context.SetRenderMode(previousMode);
                }
            }
            else if (beyondLimit)
            {
                // Outside full-break mode a crossing element is still reported as handled, so the
                // caller skips it and neither renderer draws it.
                handled = true;
            }
        }

        return handled;
    }

    /// <summary>
    /// Same gate as PaintRectangle, for four points forwarded to DrawCurve.
    /// </summary>
    protected bool PaintQuadClipped(PointF a, PointF b, PointF c, PointF d, RenderContext2 context, RectangleF clip)
    {
        bool handled = false;

        if (context == null)
            return false;

        if (!IsCropping(context))
        {
            bool beyondLimit = IsQuadBeyondLimit(a, b, c, d);

            if (IsFullBreak(context))
            {
                if (beyondLimit)
                {
                    ILayoutMetrics root = GetRootContainer();
                    RenderMode previousMode = context.GetRenderMode();

                    context.SetRenderMode(RenderMode.Cropping);
                    // NormalizeTopYQuad rewrites all four points by ref before they are forwarded.
                    NormalizeTopYQuad(ref a, ref b, ref c, ref d);
                    ((ITextRenderer2)root.GetRenderer()).DrawCurve(a, b, c, d, context, clip);
                    handled = true;
                    context.SetRenderMode(previousMode);
                }
            }
            else if (beyondLimit)
            {
                handled = true;
            }
        }

        return handled;
    }

    protected bool PaintImage(PointF origin, SizeF size, ImageSource image, ImageSource mask, RenderContext2 context, RectangleF clip)
    {
        // Image and mask are both required, and the null checks come before the context check, so
        // a null context with a null image still throws.
        if (image == null)
            throw new Exception(StringResolver.Decode(-75901179));

        if (mask == null)
            throw new Exception(StringResolver.Decode(-75901179));

        if (context == null)
            return false;

        bool handled = false;

        if (!IsCropping(context))
        {
            bool beyondLimit = IsSizeBeyondLimit(origin, size);

            if (IsFullBreak(context))
            {
                if (beyondLimit)
                {
                    ILayoutMetrics root = GetRootContainer();
                    RenderMode previousMode = context.GetRenderMode();

                    context.SetRenderMode(RenderMode.Cropping);
                    // ZeroPointTop moves only the origin; size is forwarded unchanged.
                    origin = ZeroPointTop(origin);
                    ((ITextRenderer2)root.GetRenderer()).DrawImagePair(origin, size, image, mask, context, clip);
                    handled = true;
                    context.SetRenderMode(previousMode);
                }
            }
            else if (beyondLimit)
            {
                handled = true;
            }
        }

        return handled;
    }

    protected bool PaintImageAt(PointF origin, ImageSource image, SizeF size, RenderContext2 context, RectangleF clip)
    {
        if (image == null)
            throw new Exception(StringResolver.Decode(-75901179));

        // Unlike the other gates, an invisible context also gives false here.
        if (context == null || context.IsInvisible())
            return false;

        bool handled = false;

        if (!IsCropping(context))
        {
            bool beyondLimit = IsSizeBeyondLimit(origin, size);

            if (IsFullBreak(context))
            {
                if (beyondLimit)
                {
                    ILayoutMetrics root = GetRootContainer();
                    RenderMode previousMode = context.GetRenderMode();

                    context.SetRenderMode(RenderMode.Cropping);
                    origin = ZeroPointTop(origin);
                    ((ITextRenderer2)root.GetRenderer()).DrawImageAt(origin, image, size, context, clip);
                    handled = true;
                    context.SetRenderMode(previousMode);
                }
            }
            else if (beyondLimit)
            {
                handled = true;
            }
        }

        return handled;
    }

    /// <summary>
    /// The limit test uses only origin, width and height; angle is just passed on to DrawBezierAt.
    /// </summary>
    protected bool PaintCornerRect(PointF origin, float width, float angle, float height, RenderContext2 context, RectangleF clip)
    {
        bool handled = false;

        if (context == null)
            return false;

        if (!IsCropping(context))
        {
            bool beyondLimit = IsSpanBeyondLimit(origin, width, height);

            if (IsFullBreak(context))
            {
                if (beyondLimit)
                {
                    ILayoutMetrics root = GetRootContainer();
                    RenderMode previousMode = context.GetRenderMode();

                    context.SetRenderMode(RenderMode.Cropping);
                    // CenterVertically uses width and height to move the origin that is forwarded.
                    origin = CenterVertically(origin, width, height);
                    ((ITextRenderer2)root.GetRenderer()).DrawBezierAt(origin, width, angle, height, context, clip);
                    handled = true;
                    context.SetRenderMode(previousMode);
                }
            }
            else if (beyondLimit)
            {
                handled = true;
            }
        }

        return handled;
    }

    /// <summary>
    /// Plain-rectangle form of the gate, forwarded to DrawRect after ZeroRectTop.
    /// </summary>
    protected bool PaintBounds(RectangleF rect, RenderContext2 context, RectangleF clip)
    {
        bool handled = false;

        if (context == null)
            return false;

        if (!IsCropping(context))
        {
            bool beyondLimit = IsRectBeyondLimit(rect);

            if (IsFullBreak(context))
            {
                if (beyondLimit)
                {
                    ILayoutMetrics root = GetRootContainer();
                    RenderMode previousMode = context.GetRenderMode();

                    context.SetRenderMode(RenderMode.Cropping);
                    rect = ZeroRectTop(rect);
                    ((ITextRenderer2)root.GetRenderer()).DrawRect(rect, context, clip);
                    handled = true;
                    context.SetRenderMode(previousMode);
                }
            }
            else if (beyondLimit)
            {
                handled = true;
            }
        }

        return handled;
    }

    protected bool PaintLine(PointF start, PointF end, RenderContext2 context, RectangleF clip)
    {
        if (context == null)
            return false;

        bool handled = false;

        if (!IsCropping(context))
        {
            // Both endpoints are tested together by IsBeyondLimitPair.
            bool beyondLimit = IsBeyondLimitPair(start, end);

            if (IsFullBreak(context))
            {
                if (beyondLimit)
                {
                    ILayoutMetrics root = GetRootContainer();
                    RenderMode previousMode = context.GetRenderMode();

                    context.SetRenderMode(RenderMode.Cropping);
                    // NormalizeTopY rewrites start and end by ref before forwarding.
                    NormalizeTopY(ref start, ref end);
                    ((ITextRenderer2)root.GetRenderer()).DrawSegment(start, end, context, clip);
                    handled = true;
                    context.SetRenderMode(previousMode);
                }
            }
            else if (beyondLimit)
            {
                handled = true;
            }
        }

        return handled;
    }

    protected bool PaintCommands(PointF origin, PathSegment2[] segments, RenderContext2 context, RectangleF clip)
    {
        // Segments are required even when the context is null, because this check runs first.
        if (segments == null)
            throw new Exception(StringResolver.Decode(-75901179));

        if (context == null)
            return false;

        bool handled = false;

        if (!IsCropping(context))
        {
            bool beyondLimit = IsBeyondPageLimit(origin, segments);

            if (IsFullBreak(context))
            {
                if (beyondLimit)
                {
                    ILayoutMetrics root = GetRootContainer();
                    RenderMode previousMode = context.GetRenderMode();

                    context.SetRenderMode(RenderMode.Cropping);
                    // ApplyRunOffsets derives the forwarded origin from the segments; the segment
                    // array itself is passed on as given.
                    origin = ApplyRunOffsets(origin, segments);
                    ((ITextRenderer2)root.GetRenderer()).DrawGlyphs(origin, segments, context, clip);
                    handled = true;
                    context.SetRenderMode(previousMode);
                }
            }
            else if (beyondLimit)
            {
                handled = true;
            }
        }

        return handled;
    }

    protected bool PaintPolygon(PointF[] points, RenderContext2 context, RectangleF clip)
    {
        if (points == null)
            throw new Exception(StringResolver.Decode(-75901179));

        if (context == null)
            return false;

        bool handled = false;

        if (!IsCropping(context))
        {
            // The whole polygon is tested at once with AnyPointBeyondLimit. PaintPoints relies on
            // this gate before writing anything.
            bool beyondLimit = AnyPointBeyondLimit(points);

            if (IsFullBreak(context))
            {
                if (beyondLimit)
                {
                    ILayoutMetrics root = GetRootContainer();
                    RenderMode previousMode = context.GetRenderMode();

                    context.SetRenderMode(RenderMode.Cropping);
                    // The array returned by NormalizePoints is what DrawPolyline receives.
                    points = NormalizePoints(points);
                    ((ITextRenderer2)root.GetRenderer()).DrawPolyline(points, context, clip);
                    handled = true;
                    context.SetRenderMode(previousMode);
                }
            }
            else if (beyondLimit)
            {
                handled = true;
            }
        }

        return handled;
    }

    internal void DrawRectangle(RectangleF rect)
    {
        // A freshly created DefaultPen serves as the context.
        RenderBox(rect, new DefaultPen());
    }

    internal void RenderBox(RectangleF rect, RenderContext2 context)
    {
        // Clamping comes first; a rectangle that clamps to RectangleF.Empty writes nothing and
        // emits nothing.
        rect = ClampRectangle(rect);

        if (rect == RectangleF.Empty)
            return;

        // Rounding precedes the transform, so the transform sees rounded coordinates.
        rect = RoundRectangle(rect);
        rect = TransformRectangle(rect);

        // The rectangle operator is followed by four fixed tokens, and Emit then packs everything
        // into one Annotation.
        WriteRectangleOperator(rect);
        WriteRaw(StringResolver.Decode(-75685414));
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(StringResolver.Decode(-75682949));
        WriteRaw(StringResolver.Decode(-75751888));
        Emit();
    }

    internal void RenderPath(PointF[] points, PathPointType[] types, RenderContext2 context)
    {
        if (points == null)
            throw new Exception(StringResolver.Decode(-75901179));

        if (types == null)
            throw new Exception(StringResolver.Decode(-75901179));

        // AppendPath writes the geometry before the painting tokens below.
        AppendPath(points, types);

        // A null context is treated as fill mode 0 and chooses the first token; any other fill
        // mode value picks the second.
        if (context == null || (int)context.GetFillMode() == 0)
            WriteRaw(StringResolver.Decode(-75685414));
        else
            WriteRaw(StringResolver.Decode(-75525814));

        WriteRaw(StringResolver.Decode(-75751888));
        WriteRaw(StringResolver.Decode(-75682949));
        WriteRaw(StringResolver.Decode(-75751888));
        Emit();
    }

    internal void WriteFill()
    {
        // Goes through WriteRaw, while WriteStroke uses WriteStyled. DrawText writes this before
        // rotated lines and WriteStroke after them.
        WriteRaw(StringResolver.Decode(-75892227));
    }

    internal void WriteStroke()
    {
        WriteStyled(StringResolver.Decode(-75892307));
    }

    internal void WriteStringLiteral(ObjectUri literal)
    {
        if (literal == null)
            throw new Exception(StringResolver.Decode(-75901179));

        // The literal's ToString output comes first, then three fixed tokens. Nothing is emitted
        // here, so the caller must call Emit, as WriteTextAt does.
        WriteStyled(literal.ToString());
        WriteStyled(StringResolver.Decode(-75665965));
        WriteStyled(StringResolver.Decode(-75525979));
        WriteStyled(StringResolver.Decode(-75751888));
    }

    /// <summary>
    /// Moves the collected buffer into a new content object and resets the buffers.
    /// </summary>
    internal void Emit()
    {
        // All three parts are read before ResetBuffers. The Annotation therefore holds exactly
        // what was written since the last Emit, and anything written afterwards starts a new one.
        Annotation annotation = new Annotation(Buffer().ToString(), Format(), Output().ToString());
        HostSnapshot().Add(annotation);
        ResetBuffers();
    }

    public int GetStringLength(string name)
    {
        // A null or empty name is replaced by a fixed default.
        if (string.IsNullOrEmpty(name))
            name = StringResolver.Decode(-75759387);

        // The current offsetX becomes the returned id and the field advances by one. With offsetX
        // at 3 this call returns 3 and the next returns 4. The counter is kept separately from any
        // parameter of the same name elsewhere.
        int id = offsetX;
        offsetX = id + 1;

        // Name and id are spliced between fixed tokens and emitted as their own Annotation.
        WriteStyled(StringResolver.Decode(-75671065) + name + StringResolver.Decode(-75895638) + id.ToString() + StringResolver.Decode(-75895622));
        Emit();

        return id;
    }

    public void Save()
    {
        WriteStyled(StringResolver.Decode(-75895677));
        Emit();
    }

    public void Restore()
    {
        // asvy counts Restore calls not yet matched by PopState.
        asvy++;
        WriteStyled(StringResolver.Decode(-75895627));
        Emit();
    }

    public void PopState()
    {
        // Writes the same token as Save.
        WriteStyled(StringResolver.Decode(-75895677));
        Emit();

        // The count never drops below zero, so extra PopState calls only write the token. Two
        // Restore calls and one PopState leave asvy at 1, so IsDisposedState is still true.
        if (asvy > 0)
            asvy--;
    }

    public bool IsDisposedState
    {
        get
        {
            return asvy > 0;
        }
    }

    private void DrawText(float x, float y, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75901179));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75901179));

        // font must be a TextMetricsProxy. Any other Font2 leaves metrics null, and the next line
        // throws NullReferenceException.
        TextMetricsProxy metrics = font as TextMetricsProxy;

        // For right-to-left text in a CidFont, the start moves left by the first character's
        // width.
        if (metrics.GetSource() is CidFont && text.Length > 0 && context != null && context.IsRightToLeft())
            x -= metrics.MeasureChar(text[0]);

        // Conversion to points happens before the rotation and line math, which all work in
        // points.
        x = ConvertToPoints(x);
        y = ConvertToPoints(y);

        float lineHeight = GetLineWidth(font, context);
        // A null context counts as using line spacing. AddLength from 0 gives the step added to y
        // before the first line.
        float ascent = context == null || context.UsesLineSpacing()
            ? AddLength(0f, metrics.GetLineSpacing())
            : AddLength(0f, metrics.GetBaseline());

        // After DrawDot writes a rotation about the text origin, later coordinates are relative to
        // that origin. x therefore resets to 0 and y to minus twice the ascent. Once the ascent is
        // added below, y is minus one ascent: ascent 10 gives −20, then −10.
        bool rotated = DrawDot(x, y, true, context);
        if (rotated)
        {
            WriteFill();
            x = 0f;
            y = -2f * ascent;
        }

        y += ascent;
        // Cap height is added as left padding, matching the padding WrapText uses.
        x += metrics.GetCapHeight();

        // The text is split on the characters of a fixed token.
        string[] lines = text.Split(StringResolver.Decode(-75751888).ToCharArray());
        foreach (string line in lines)
        {
            // Empty pieces are skipped and do not advance y, so consecutive separators leave no
            // blank line.
            if (line.Length == 0)
                continue;

            // Unrotated lines step by adding lineHeight; in the rotated frame the step is
            // subtracted.
            if (!rotated)
            {
                DrawTextLines(x, y, line, font, context, true);
                y += lineHeight;
            }
            else
            {
                DrawTextLines(x, y, line, font, context, false);
                y -= lineHeight;
            }
        }

        // Only the rotated path writes WriteStroke, pairing the WriteFill written above.
        if (rotated)
            WriteStroke();
    }

    private bool DrawDot(float x, float y, bool toPage, RenderContext2 context)
    {
        bool rotated = false;

        // A null context or a zero rotation writes nothing and returns false.
        if (context != null && context.GetRotation() != 0f)
        {
            // With toPage the center is mapped through TransformToPagePoint; otherwise x and y are
            // used as given.
            PointF center = toPage ? TransformToPagePoint(x, y) : new PointF(x, y);

            Transform2D transform = new Transform2D();
            // Translation is set before rotation, so the rotation turns about the center point.
            transform.Translate(center.X, center.Y);
            transform.Rotate(context.GetRotation());
            WriteNameOperator(transform);

            rotated = true;
        }

        return rotated;
    }

    private void ApplyTranslation(float shearX, float shearY, float offsetX, float offsetY)
    {
        Transform2D transform = new Transform2D();
        transform.Translate(offsetX, offsetY);
        // Both shear values are negated before use; the translation is set first.
        transform.Shear(-shearX, -shearY);
        WriteNameToken(transform);
    }

    /// <summary>
    /// Writes the text wrapped into the box and returns the part which did not fit.
    /// </summary>
    private string WrapText(float x, float y, float width, float height, string text, Font2 font, RenderContext2 context)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75901179));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75901179));

        // The offset from ComputeVerticalOffset moves the whole block before any line is placed.
        y += ComputeVerticalOffset(width, height, text, font, context);

        TextMetricsProxy metrics = font as TextMetricsProxy;
        // Cap height is used as horizontal padding on each side. A 100-wide box with padding 4
        // leaves 92 for text, and AlignLine later receives width + 2 * padding to restore the full
        // box.
        float padding = metrics.GetCapHeight();

        width -= 2f * padding;
        width = DrawingHelpers.RoundToThousandth(width);
        height = DrawingHelpers.RoundToThousandth(height);

        if (metrics.GetSource() is CidFont && text.Length > 0 && context != null && context.IsRightToLeft())
            x -= metrics.MeasureChar(text[0]);

        // If no room is left after padding, nothing is written and the whole text comes back as
        // remainder. For example, width 6 with padding 4 becomes −2.
        if (width <= 0f || height <= 0f)
            return text;

        float lineHeight = GetLineWidth(font, context);
        bool useLineSpacing = context == null || context.UsesLineSpacing();
        float ascent = useLineSpacing ? metrics.GetLineSpacing() : metrics.GetBaseline();

        // The first line's start is mapped to page space once; lineX stays fixed and only y moves.
        PointF origin = TransformToPagePoint(x + padding, y + ascent);
        float lineX = origin.X;
        int position = 0;
        // spaceWidth only discounts leading characters trimmed from a word that wraps.
        float spaceWidth = (float)font.MeasureChar(' ');
        spaceWidth = DrawingHelpers.RoundToThousandth(spaceWidth);
        StringBuilder line = new StringBuilder(100);
        float lineWidth = 0f;
        int lineCount = 0;
        y = origin.Y;
        bool allFit = true;
        // nextFits asks whether one more line fits. With lineHeight 12 and height 30 it is true at
        // 0 and 1 lines (12, 24) and false at 2 (36 > 30), so at most two lines are laid out.
        bool nextFits = DrawingHelpers.RoundToThousandth((lineCount + 1) * lineHeight) <= height;

        // The loop runs while text remains and either another line fits or no line has yet failed
        // to fit. allFit turns false for good once nextFits does.
        while (position < text.Length && (nextFits || allFit))
        {
            // NextToken yields one word as a LayerStyle: Label is its text, Opacity its width,
            // IsEnabled marks a forced break, and Priority and Rank are the counts added to
            // position.
            LayerStyle token = NextToken(position, text, font, width, context);
            string word = token.Label;
            float candidateWidth = DrawingHelpers.RoundToThousandth(lineWidth + token.Opacity);
            string candidate = string.Concat(line.ToString(), word);
            bool overflow = false;

            // At width 2.1474836E+09f nothing is measured and overflow stays false, so only forced
            // breaks end lines.
            if (width != 2.1474836E+09f)
            {
                candidateWidth = MeasureTextWidth(candidate, candidateWidth, font, context);
                overflow = candidateWidth > width;
            }

            // A forced break or an overflowing word ends the pending line before the word is
            // placed.
            if (token.IsEnabled || overflow)
            {
                // An overflowing word with no room for another line stops the loop before the
                // pending line is written.
                if (overflow && (!nextFits || !allFit))
                    break;

                // The pending line is written without the current word. A forced break also flags
                // the block and skips Priority characters.
                TextBlock2 block = new TextBlock2(line.ToString(), lineWidth);
                if (token.IsEnabled)
                {
                    block.IsEnabled = true;
                    position += token.Priority;
                }

                AlignLine(lineX, y, width + 2f * padding, block, font, context);
                lineCount++;
                nextFits = DrawingHelpers.RoundToThousandth((lineCount + 1) * lineHeight) <= height;
                // y moves to the next line through SubtractLength, and the line buffer and width
                // restart at zero.
                y = SubtractLength(y, lineHeight);
                line.Length = 0;
                lineWidth = 0f;
                allFit &= nextFits;

                if (overflow && (!nextFits || !allFit))
                    break;
            }

            // After a wrap, leading characters from a fixed set are trimmed from the word, and
            // each one removed is charged as spaceWidth. Token width 30 with two trimmed
            // characters and spaceWidth 3 becomes 24.
            if (!token.IsEnabled)
            {
                if (overflow)
                {
                    int lengthBefore = word.Length;
                    word = word.TrimStart(StringResolver.Decode(-75665965).ToCharArray());
                    int trimmed = lengthBefore - word.Length;
                    token.SetOpacity(token.Opacity - trimmed * spaceWidth);
                }

                if (width != 2.1474836E+09f)
                {
                    candidateWidth = DrawingHelpers.RoundToThousandth(lineWidth + token.Opacity);
                    candidate = string.Concat(line.ToString(), word);
                    candidateWidth = MeasureTextWidth(candidate, candidateWidth, font, context);
                    overflow = candidateWidth > width;
                }

                // The word is appended only if it fits the line; position then moves past it by
                // Rank plus Priority. Otherwise position stays and the next pass restarts from the
                // same place.
                if (!overflow)
                {
                    lineWidth += token.Opacity;
                    line.Append(word);
                    lineWidth = DrawingHelpers.RoundToThousandth(lineWidth);
                    position += token.Rank + token.Priority;
                }

                // Once the last word is consumed, the pending line is written as a forced-break
                // block and the loop ends.
                if (position >= text.Length)
                {
                    TextBlock2 lastBlock = new TextBlock2(line.ToString(), lineWidth);
                    lastBlock.IsEnabled = true;
                    AlignLine(lineX, y, width + 2f * padding, lastBlock, font, context);
                    lineCount++;
                    line.Length = 0;
                    lineWidth = 0f;
                    break;
                }
            }
        }

        // The unconsumed tail is returned for the caller to place elsewhere; an empty string means
        // everything was laid out.
        if (position < text.Length)
            return text.Substring(position, text.Length - position);

        return string.Empty;
    }

    private string WrapGlyphs(float x, float y, float width, float height, string text, ushort[] glyphs, bool useGlyphs, Font2 font, RenderContext2 context)
    {
        // text is required only when glyphs are not used, and glyphs only when they are.
        if (!useGlyphs && text == null)
            throw new Exception(StringResolver.Decode(-75901179));

        if (useGlyphs && glyphs == null)
            throw new Exception(StringResolver.Decode(-75901179));

        if (font == null)
            throw new Exception(StringResolver.Decode(-75901179));

        y += ComputeBlockOffset(width, height, text, glyphs, useGlyphs, font, context);

        TextMetricsProxy metrics = font as TextMetricsProxy;
        float padding = metrics.GetCapHeight();

        width -= 2f * padding;
        width = DrawingHelpers.RoundToThousandth(width);
        height = DrawingHelpers.RoundToThousandth(height);

        // With a CidFont source, text is read here even when useGlyphs is set, so it must be
        // non-null for that font.
        if (metrics.GetSource() is CidFont)
        {
            if (text.Length > 0 && context != null && context.IsRightToLeft())
                x -= metrics.MeasureChar(text[0]);
        }

        // If there is no room, text is returned unchanged, and that value is null when only glyphs
        // were supplied.
        if (width <= 0f || height <= 0f)
            return text;

        GetLineWidth(font, context);
        bool useLineSpacing = context == null || context.UsesLineSpacing();

        PointF origin = TransformToPagePoint(x + padding, y + (useLineSpacing ? metrics.GetLineSpacing() : metrics.GetBaseline()));
        float lineX = origin.X;
        y = origin.Y;

        // Nothing is wrapped: the whole text or glyph run is measured and written as one
        // forced-break block, so an empty remainder is always returned from here.
        float textWidth = useGlyphs ? metrics.MeasureGlyphs(glyphs) : metrics.MeasureText(text);
        TextBlock2 block = new TextBlock2(text, textWidth);
        block.IsEnabled = true;
        AlignCellLine(lineX, y, width + 2f * padding, block, glyphs, useGlyphs, font, context);

        return string.Empty;
    }

    internal void WriteTextAt(PointF point, string text)
    {
        if (text == null)
            throw new Exception(StringResolver.Decode(-75901179));

        // Clip and transform are set up without a context, the literal is written, the clip is
        // closed, and the result is emitted as one Annotation.
        BeginClipPath(null);
        PushFlippedTransform(point);
        WriteStringLiteral(new ObjectUri(text));
        EndClipIfNeeded(null);
        Emit();
    }

    protected internal PointF ConvertCoordinates(float x, float y)
    {
        // Units become points before the page mapping; ConvertPoint is the PointF form of this.
        x = ConvertToPoints(x);
        y = ConvertToPoints(y);

        return TransformToPagePoint(x, y);
    }

    protected internal PointF ConvertPoint(PointF point)
    {
        return ConvertCoordinates(point.X, point.Y);
    }

    protected internal void FlipRectangleY(ref RectangleF rect)
    {
        // Y moves by the height only when GetPen() is 0, changing the caller's rectangle through
        // ref. For example, Y 100 with height 20 becomes 120.
        if ((int)GetPen() == 0)
            rect.Y += rect.Height;
    }

    protected internal Annotation CreateClipRectangle(float x, float y, float width, float height)
    {
        // Builds x, y, width and height, a fixed token, and then the PDF operators W and n. W sets
        // the clipping path by the nonzero winding rule, and n ends the path without painting it.
        StringBuilder builder = new StringBuilder();

        builder.Append(DrawingHelpers.FloatToInvariantString(x));
        builder.Append(' ');
        builder.Append(DrawingHelpers.FloatToInvariantString(y));
        builder.Append(' ');
        builder.Append(DrawingHelpers.FloatToInvariantString(width));
        builder.Append(' ');
        builder.Append(DrawingHelpers.FloatToInvariantString(height));
        builder.Append(' ');
        builder.Append(StringResolver.Decode(-75526144));
        builder.Append(' ');
        builder.Append('W');
        builder.Append(' ');
        builder.Append('n');
        builder.Append(StringResolver.Decode(-75751888));

        // The Annotation is returned rather than added to HostSnapshot, and the shared buffers are
        // untouched, so no Emit is involved.
        return new Annotation(builder.ToString(), (PdfObject)null, (string)null);
    }

    private void AppendPath(PointF[] points, PathPointType[] types)
    {
        if (points == null)
            throw new Exception(StringResolver.Decode(-75901179));

        if (types == null)
            throw new Exception(StringResolver.Decode(-75901179));

        PointF point;
        PathPointType type = PathPointType.Start;
        ArrayList curvePoints = new ArrayList();

        for (int i = 0, n = points.Length; i < n; i++)
        {
            // Each point is rounded, then transformed, the same order RenderBox uses.
            point = points[i];
            point = RoundPoint(point);
            point = TransformPoint(point);
            // types must be at least as long as points, or indexing throws.
            type = types[i];

            if (type == PathPointType.Start)
            {
                WritePoint(point);
            }
            else if ((type & PathPointType.CloseSubpath) != 0)
            {
                if ((type & PathPointType.PathTypeMask) == PathPointType.Line)
                    WritePointOperator(point);
                else if ((type & PathPointType.PathTypeMask) == PathPointType.Bezier)
                    CollectCurvePoints(point, curvePoints);

                WriteEndPath();
            }
            else if (type == PathPointType.Line)
            {
                WritePointOperator(point);
            }
            else if (type == PathPointType.Bezier)
            {
                // Bezier points go through CollectCurvePoints into curvePoints, one list shared
                // across the whole path.
                CollectCurvePoints(point, curvePoints);
            }
        }
    }

    /// <summary>
    /// Draws the border of the rectangle, either as one stroked rectangle or as four filled sides.
    /// </summary>
    internal void DrawBorder(RectangleF rect, RenderContext2 context)
    {
        // context must be non-null; widths and colors both come from it.
        Margins2 widths = context.GetBorderWidths();
        ColorScheme colors = context.GetBorderColors();

        // When every side has the same width and color, the border is drawn as one stroked
        // rectangle.
        if (widths.IsUniform && colors.IsUniform)
        {
            float thickness = widths.GetUniformValue();

            // The rectangle is inset by half the thickness on each side, since a stroke is
            // centered on its path. A 100×50 rectangle at 0,0 with thickness 4 becomes 2,2 at
            // 96×46, and the stroke still spans 0 to 100 and 0 to 50.
            rect.X += thickness / 2f;
            rect.Y += thickness / 2f;
            rect.Width -= thickness;
            rect.Height -= thickness;

            // ResetBorder is called on the caller's context before drawing.
            context.ResetBorder();

            // The stroke uses a separate context from GetTransform. It carries the caller's render
            // mode, the thickness, the Primary color and an empty fill color.
            RenderContext2 strokeContext = GetTransform();
            strokeContext.SetRenderMode(context.GetRenderMode());
            strokeContext.SetLineWidth(thickness);
            strokeContext.SetStrokeColor((ColorValue)colors.Primary);
            strokeContext.SetFillColor(ColorValue.GetEmpty());
            DrawRectangleStyled(rect, strokeContext);
            return;
        }

        // Otherwise each side is a filled quadrilateral built from eight vertices.
        // RectangleFrameVertices takes the widths in the order Top, Left, Right, Bottom.
        PointF[] vertices = DrawingHelpers.RectangleFrameVertices(rect, context.GetBorderWidths().Top, context.GetBorderWidths().Left, context.GetBorderWidths().Right, context.GetBorderWidths().Bottom);

        // Sides are filled with no stroke color and zero line width, so each quadrilateral shows
        // only its fill.
        RenderContext2 fillContext = GetTransform();
        fillContext.SetStrokeColor(ColorValue.GetEmpty());
        fillContext.SetLineWidth(0f);

        // Zero-width sides are skipped. Top uses Primary, Left uses Accent, Right uses Secondary
        // and Bottom uses Tertiary.
        if (context.GetBorderWidths().Top > 0f)
        {
            fillContext.SetFillColor((ColorValue)context.GetBorderColors().Primary);
            PaintQuadrilateral(fillContext, vertices[3], vertices[0], vertices[4], vertices[7]);
        }

        if (context.GetBorderWidths().Left > 0f)
        {
            fillContext.SetFillColor((ColorValue)context.GetBorderColors().Accent);
            PaintQuadrilateral(fillContext, vertices[0], vertices[1], vertices[5], vertices[4]);
        }

        if (context.GetBorderWidths().Right > 0f)
        {
            fillContext.SetFillColor((ColorValue)context.GetBorderColors().Secondary);
            PaintQuadrilateral(fillContext, vertices[1], vertices[2], vertices[6], vertices[5]);
        }

        if (context.GetBorderWidths().Bottom > 0f)
        {
            fillContext.SetFillColor((ColorValue)context.GetBorderColors().Tertiary);
            PaintQuadrilateral(fillContext, vertices[2], vertices[6], vertices[7], vertices[3]);
        }
    }

    public void PaintQuadrilateral(RenderContext2 context, PointF a, PointF b, PointF c, PointF d)
    {
        if (context == null)
            throw new Exception(StringResolver.Decode(-75901179));

        // The quadrilateral goes through PaintPoints with an empty clip rectangle.
        PointF[] points = new PointF[] { a, b, c, d };
        PaintPoints(points, context, RectangleF.Empty);
    }

    private void PaintPoints(PointF[] points, RenderContext2 context, RectangleF clip)
    {
        if (points == null)
            throw new Exception(StringResolver.Decode(-75901179));

        // When the polygon gate handled the points, whether forwarded or dropped, nothing is
        // written here.
        if (PaintPolygon(points, context, clip))
            return;

        // Clip, edges, fill color and stroke color are written before the path so they apply to
        // it.
        ClipToRectangle(context, clip);
        DrawBoxEdges(context, clip);
        WriteCellValue(context, context.GetFillColor());
        WriteCellContent(context, context.GetStrokeColor());

        // points needs at least one element, since an empty array throws at points[0]. Each point
        // is converted to points, then transformed.
        PointF first = points[0];
        first.X = ConvertToPoints(first.X);
        first.Y = ConvertToPoints(first.Y);
        first = TransformPoint(first);
        WritePoint(first);

        // The remaining points become line segments in order.
        for (int i = 1, n = points.Length; i < n; i++)
        {
            PointF point = points[i];
            point.X = ConvertToPoints(point.X);
            point.Y = ConvertToPoints(point.Y);
            point = TransformPoint(point);
            WritePointOperator(point);
        }

        WriteEndPath();
        // The painting operator chosen from the context follows the path; then the clip is closed
        // and everything is emitted.
        WriteEvenOddOperator(context);
        EndClipIfNeeded(context);
        Emit();
    }

    private double MeasureWidth(float width, Font2 font, RenderContext2 context)
    {
        Margins2 outer = GetPenBrush(context);
        Margins2 inner = GetFillBrush(context);

        width = ConvertToPoints(width);

        // The width in points loses outer Right, outer Left, inner Left and inner Right. Width
        // 100 with each at 2 points gives 92.
        return width - (ConvertToPoints(outer.Right) + ConvertToPoints(outer.Left) + ConvertToPoints(inner.Left) + ConvertToPoints(inner.Right));
    }

    private RectangleF GetBoundingBox(PointF[] points)
    {
        // One slot is added for the repeated first point. Types are 0 for the first point and 1
        // for the rest, which are the GDI+ Start and Line values.
        byte[] types = new byte[points.Length + 1];
        types[0] = 0;

        for (int i = 1, n = types.Length; i < n; i++)
            types[i] = 1;

        PointF[] closedPoints = new PointF[points.Length + 1];
        points.CopyTo(closedPoints, 0);
        // The last point repeats the first so the figure is closed.
        closedPoints[closedPoints.Length - 1] = closedPoints[0];

        using (GraphicsPath path = new GraphicsPath(closedPoints, types))
        {
            path.CloseFigure();

            // GetBounds gives the axis-aligned box. The triangle (0,0), (10,0), (5,8) yields X 0, Y 0,
            // width 10, height 8.
            return path.GetBounds();
        }
    }

    internal void RaisePaint(InvocationContext invocation)
    {
        // With no subscriber nothing happens; this object is passed as the sender.
        if (aswi != null)
            aswi(this, invocation);
    }

    public void SetPaintOptions(InvalidatedHandler handler)
    {
        // Adds without a lock. The combined list is swapped in only if cache still holds what was
        // read; otherwise CompareExchange returns the newer value and the loop retries with it, so
        // concurrent adds are not lost.
        InvalidatedHandler current = cache;
        InvalidatedHandler expected;

        do
        {
            expected = current;
            // Combining with a null handler returns the existing list unchanged.
            InvalidatedHandler combined = (InvalidatedHandler)Delegate.Combine(expected, handler);
            current = Interlocked.CompareExchange(ref cache, combined, expected);
        }
        while (!ReferenceEquals(current, expected));
    }

    public void SetFillOptions(InvalidatedHandler handler)
    {
        // Same retry loop, using Delegate.Remove, which drops the last matching occurrence.
        // Removing a handler that is not present leaves the list unchanged.
        InvalidatedHandler current = cache;
        InvalidatedHandler expected;

        do
        {
            expected = current;
            InvalidatedHandler remaining = (InvalidatedHandler)Delegate.Remove(expected, handler);
            current = Interlocked.CompareExchange(ref cache, remaining, expected);
        }
        while (!ReferenceEquals(current, expected));
    }

    public void SetRenderOptions(RenderedHandler handler)
    {
        // Same lock-free adding loop as SetPaintOptions, applied to fragmentHandler.
        RenderedHandler current = fragmentHandler;
        RenderedHandler expected;

        do
        {
            expected = current;
            RenderedHandler combined = (RenderedHandler)Delegate.Combine(expected, handler);
            current = Interlocked.CompareExchange(ref fragmentHandler, combined, expected);
        }
        while (!ReferenceEquals(current, expected));
    }

    public void SetFillRenderOptions(RenderedHandler handler)
    {
        // Same lock-free removal loop as SetFillOptions, applied to fragmentHandler.
        RenderedHandler current = fragmentHandler;
        RenderedHandler expected;

        do
        {
            expected = current;
            RenderedHandler remaining = (RenderedHandler)Delegate.Remove(expected, handler);
            current = Interlocked.CompareExchange(ref fragmentHandler, remaining, expected);
        }
        while (!ReferenceEquals(current, expected));
    }
}
