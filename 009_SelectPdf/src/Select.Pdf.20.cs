/*
 * Lays out and writes text and path drawing instructions for a page. Wrapping runs from
 * MeasureWrappedLines through WrapTextBlock, which asks NextToken for one word or break at a time
 * and counts lines against the available width. AlignLine and AlignCellLine shift or justify a
 * finished line, then hand it to DrawTextLines or DrawTextRuns. Those two draw each wrapped piece
 * and then add underline or strike-out strokes. The small Write* helpers append operand/operator
 * text to the shared Buffer() builder, and each skips output when its value is at a default
 * sentinel. The Paint* and fill-rule helpers pick which closing operator a path receives.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Text;

internal sealed partial class DocumentLayout : IGraphicsContext, ITextRenderer2 {
    /// <summary>
    /// Shrinks the requested width by the pen and fill margins before wrapping. Example with pen
    /// Top 1, Right 1 and fill Top 2, Right 2: an inside border removes 6, while any other border
    /// removes 1+1+1+1=4 because the fill margins count only half. With a null context no margin is
    /// applied. Results are converted to points and passed to WrapTextBlock, which returns the line
    /// count and sets maxWidth.
    /// </summary>
    private int MeasureWrappedLines(float width, string text, Font2 font, RenderContext2 context, out float maxWidth) {
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75894697));
        }
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        maxWidth = 0f;
        Margins2 penMargins = GetPenBrush(context);
        Margins2 fillMargins = GetFillBrush(context);
        float left = 0f;
        float top = 0f;
        if (context != null) {
            if (context.IsBorderInside()) {
                left += penMargins.Top() + fillMargins.Top();
                top += penMargins.Left() + fillMargins.Left();
                width -= penMargins.Top() + penMargins.Right() + fillMargins.Top() + fillMargins.Right();
            }
            else {
                left += penMargins.Top() + fillMargins.Top() / 2f;
                top += penMargins.Left() + fillMargins.Left() / 2f;
                width -= penMargins.Top() + penMargins.Right() + fillMargins.Right() / 2f + fillMargins.Top() / 2f;
            }
        }

        // All three values are converted here because WrapTextBlock and NextToken compare against
        // font measurements in points.
        left = ConvertToPoints(left);
        top = ConvertToPoints(top);
        width = ConvertToPoints(width);
        return WrapTextBlock(left, top, width, text, font, context, out maxWidth);
    }

    /// <summary>
    /// Counts the lines the text needs when wrapped at width, starting from (left, top), and
    /// reports in maxWidth the widest line including padding. Empty text returns 0 with maxWidth
    /// equal to the padding alone. It reads cap height and line metrics through a cast to
    /// TextMetricsProxy, so font is expected to be that type.
    /// </summary>
    private int WrapTextBlock(float left, float top, float width, string text, Font2 font, RenderContext2 context, out float maxWidth) {
        TextMetricsProxy metrics;
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75894697));
        }
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        maxWidth = 0f;
        metrics = font as TextMetricsProxy;

        float capHeight = metrics.GetCapHeight();
        // A cap-height pad is kept on each side. For example, width 100 with capHeight 5 leaves 90
        // for text; a non-positive result returns 0 lines.
        width -= (2f * capHeight);
        width = DrawingHelpers.RoundToThousandth(width);
        if (width <= 0) {
            return 0;
        }

        float lineWidth = GetLineWidth(font, context);
        // The first baseline is placed one line spacing down when the context asks for line
        // spacing or is null, and at the font baseline otherwise.
        PointF origin = context == null || context.UseLineSpacing() ? TransformToPagePoint(left + capHeight, top + metrics.GetLineSpacing()) : TransformToPagePoint(left + capHeight, top + metrics.GetBaseline());
        int position = 0;
        // The raw space advance is adjusted for the context's spacing. It is used below to take
        // back the width of leading characters that are trimmed from a wrapped word.
        float spaceWidth = font.MeasureChar(' ');
        spaceWidth = MeasureTextWidth(' '.ToString(), spaceWidth, font, context);
        float lineLength = 0f;
        int lineCount = 0;
        top = origin.Y;
        while (position < text.Length) {
            // Each token is either a forced break or a word carrying its leading spaces. Rank() is
            // the number of characters taken from the text, Priority() is the extra count skipped
            // past them, and Opacity() is used as the token's width.
            LayerStyle token = NextToken(position, text, font, width, context);
            string word = text.Substring(position, token.Rank());
            // A forced break ends the current line: one more line is counted, the y position moves
            // down by one line width, and the running length restarts at zero.
            if (token.IsEnabled()) {
                lineCount++;
                top = SubtractLength(top, lineWidth);
                position = position + word.Length + token.Priority();
                lineLength = 0f;
            }
            else {
                // Rounding both sides avoids a wrap from float noise. Example: at width 90, a
                // running length of 70 plus a token of 25 gives 95 > 90, so the word starts a new
                // line.
                bool wraps = DrawingHelpers.RoundToThousandth(lineLength + token.Opacity()) > width;
                if (wraps) {
                    lineCount++;
                    lineLength = 0f;
                    top = SubtractLength(top, lineWidth);
                }

                position = position + word.Length + token.Priority();
                if (wraps) {
                    int length = word.Length;
                    // A word moved to a new line loses its leading characters from the decoded
                    // set. Its width is reduced by one space width per removed character, so the
                    // new line does not start with the old gap.
                    word = word.TrimStart(StringResolver.Decode(-75665965).ToCharArray());
                    int trimmed = length - word.Length;
                    token.SetOpacity(token.Opacity() - trimmed * spaceWidth);
                }

                lineLength += token.Opacity();
                lineLength = DrawingHelpers.RoundToThousandth(lineLength);
                maxWidth = Math.Max(maxWidth, lineLength);
                // Text that ends without a break still counts its last line here. For "ab\n", by
                // contrast, the break token counts the single line and the loop ends with 1.
                if (position >= text.Length) {
                    lineCount++;
                    break;
                }
            }
        }

        // The padding removed at the start is added back, so maxWidth is comparable to the width
        // the caller passed in.
        maxWidth = maxWidth + 2f * capHeight;
        return lineCount;
    }
    /// <summary>
    /// Writes line width, cap, join and dash settings from the context in that order, and each
    /// helper skips a value left at its default. Nothing is written for a null context.
    /// </summary>
    private void DrawBoxEdges(RenderContext2 context, RectangleF bounds) {
        if (context != null) {
            WriteMiterOperand(context.LineWidth());
            WriteLineCap(context.GetLineCap());
            WriteLineJoin(context.GetLineJoin());
            WriteDashPattern(context.GetDashPattern());
        }
    }

    /// <summary>
    /// Every operator helper in this class writes through here into Buffer(), which is the page
    /// content being built.
    /// </summary>
    private void WriteRaw(string text) {
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        Buffer().Append(text);
    }

    /// <summary>
    /// Same as WriteRaw but targets a caller-supplied builder, so the point and transform helpers
    /// can build text outside the page buffer.
    /// </summary>
    private void AppendSegment(string text, StringBuilder builder) {
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (builder == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        builder.Append(text);
    }

    /// <summary>
    /// Appends to Output(), a second builder that is separate from the Buffer() used by WriteRaw.
    /// </summary>
    private void WriteStyled(string text) {
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        Output().Append(text);
    }

    /// <summary>
    /// Empties both builders and clears the current object through Format(null), so the next
    /// content starts from nothing.
    /// </summary>
    private void ResetBuffers() {
        Buffer().Length = 0;
        Output().Length = 0;
        Format((PdfObject)null);
    }

    /// <summary>
    /// Scans from start and returns one token. A token is a forced break of length 0, or leading
    /// spaces followed by a word up to the next space or break, or as many characters as fit in
    /// maxWidth. maxWidth equal to int.MaxValue as a float means no limit: the token is then
    /// measured once at the end instead of per character.
    /// </summary>
    private LayerStyle NextToken(int start, string text, Font2 font, float maxWidth, RenderContext2 context) {
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        int index, length;
        float tokenWidth;
        int offset;
        bool isLineBreak;
        char current;
        bool isSpace;
        float measured;
        int breakLength = 0;
        isLineBreak = false;
        tokenWidth = 0f;
        length = text.Length - start;
        bool seenText = false;
        string token;
        for (index = start; index < text.Length; index++) {
            offset = index - start;
            current = text[index];
            // A break found after some characters ends the token before it. A break at start
            // becomes its own zero-length token.
            if (DrawingHelpers.IsLineBreakChar(current)) {
                length = offset;
                isLineBreak = index == start;
                if (!isLineBreak) {
                    break;
                }

                // CR followed by LF counts as one break 2 characters long, so both are skipped
                // together; any other break character counts 1.
                breakLength = current == '\r' && index < text.Length - 1 && text[index + 1] == '\n' ? 2 : 1;
                break;
            }

            isSpace = DrawingHelpers.IsSpaceChar(current);
            // Spaces before the first non-space character stay in the token. The first space after
            // text ends the word, so the next token begins with that space.
            if (isSpace && seenText) {
                length = offset;
                break;
            }

            if (!isSpace) {
                seenText = true;
            }

            int nextLength = offset + 1;
            string candidate = text.Substring(start, nextLength);
            if (maxWidth != 2147483647f) {
                measured = font.MeasureString(candidate);
                // A non-space character may exceed the limit by up to 0.0001 before it counts as
                // overflow, which absorbs measurement rounding; spaces get no such tolerance.
                if ((isSpace ? measured : measured - 0.0001f) > maxWidth) {
                    // If even the first character is too wide it is still taken, so the caller
                    // always advances at least one character and cannot loop forever.
                    length = offset == 0 ? 1 : offset;
                    break;
                }

                tokenWidth = measured;
            }

            length = nextLength;
        }

        token = text.Substring(start, length);
        if (maxWidth == 2147483647f) {
            tokenWidth = font.MeasureString(token);
        }

        // The width is rounded to thousandths so WrapTextBlock's rounded comparisons see
        // consistent values.
        tokenWidth = DrawingHelpers.RoundToThousandth(tokenWidth);
        return new LayerStyle(isLineBreak, breakLength, tokenWidth, length, token);
    }

    /// <summary>
    /// Positions one wrapped line inside width according to the context's horizontal alignment,
    /// then draws it. The line's weight is re-measured with the context's spacing and stored back
    /// into line before offsets are computed. Lines already as wide as width, or wider, are drawn
    /// at x unchanged.
    /// </summary>
    internal void AlignLine(float x, float y, float width, TextBlock2 line, Font2 font, RenderContext2 context) {
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        HorizontalAlign2 alignment;
        alignment = GetAlignment(context);
        float lineWeight = line.Weight();
        // The word spacing is captured before any justification change and restored after drawing,
        // so extra spacing added for this line does not carry into later lines. When context was
        // null, GetTransform() is used and the restore writes 0 onto it.
        float wordSpacing = context != null ? context.WordSpacing() : 0f;
        lineWeight = MeasureTextWidth(line.Text(), lineWeight, font, context);
        line.Weight(lineWeight);
        bool rightToLeft = context != null && context.IsRightToLeft();
        if (lineWeight < width) {
            switch (alignment) {
                case HorizontalAlign2.Center: {
                        // Example: width 100 and weight 60 give x + 20 for center and x + 40 for
                        // right.
                        x += (width - lineWeight) / 2;
                        break;
                    }

                case HorizontalAlign2.Right: {
                        x += width - lineWeight;
                        break;
                    }

                case HorizontalAlign2.Justify: {
                        // Only lines that report IsEnabled() false are stretched, by raising word
                        // spacing. Other lines are left-placed, or right-placed when the context
                        // is right-to-left.
                        if (!line.IsEnabled()) {
                            float spacing = ComputeJustifySpacing(line, width);
                            context = context != null ? context : GetTransform();
                            context.SetWordSpacing(context.WordSpacing() + spacing);
                        }
                        else {
                            if (rightToLeft)
                                x += width - lineWeight;
                        }

                        break;
                    }
            }
        }

        DrawTextLines(x, y, line.Text(), font, context, false);
        if (context != null) {
            context.SetWordSpacing(wordSpacing);
        }
    }

    /// <summary>
    /// Aligns a cell line using the weight already stored in line, without re-measuring it. It
    /// supports only center and right; any other alignment, justify included, draws at x. Glyph ids
    /// and useGlyphs are passed through to DrawTextRuns.
    /// </summary>
    internal void AlignCellLine(float x, float y, float width, TextBlock2 line, ushort[] glyphs, bool useGlyphs, Font2 font, RenderContext2 context) {
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        HorizontalAlign2 alignment;
        alignment = GetAlignment(context);
        float lineWeight = line.Weight();
        if (lineWeight < width) {
            switch (alignment) {
                case HorizontalAlign2.Center: {
                        x += (width - lineWeight) / 2;
                        break;
                    }

                case HorizontalAlign2.Right: {
                        x += width - lineWeight;
                        break;
                    }
            }
        }

        DrawTextRuns(x, y, line.Text(), glyphs, useGlyphs, font, context, false);
    }

    /// <summary>
    /// Spreads the unused width evenly over the gaps between words. Example: width 200, weight 170
    /// and 4 words give 30/3 = 10 per gap. One word, or a line already full, gives 0.
    /// </summary>
    private float ComputeJustifySpacing(TextBlock2 line, float width) {
        float spacing = 0f;
        if (line.Weight() < width) {
            if (line.WordCount() > 1) {
                spacing = (width - line.Weight()) / (line.WordCount() - 1);
            }
        }

        return spacing;
    }
    /// <summary>
    /// Returns how far down to start text so it sits at the context's vertical alignment within
    /// height. Text taller than height gets 0 and starts at the top. Example: height 100 and text
    /// height 40 give 30 for middle and 60 for bottom; any other alignment gives 0.
    /// </summary>
    private float ComputeVerticalOffset(float width, float height, string text, Font2 font, RenderContext2 context) {
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        float offset = 0f;
        EditMode alignment = GetVerticalAlignment(context);
        float textHeight = MeasureStringScaled(text, font, width, context).Height;
        if (textHeight > height) {
            return offset;
        }

        switch (alignment) {
            case EditMode.Middle: {
                    offset = (height - textHeight) / 2;
                    break;
                }

            case EditMode.Bottom: {
                    offset = height - textHeight;
                    break;
                }
        }

        return offset;
    }

    /// <summary>
    /// Same vertical placement rule as ComputeVerticalOffset, but the height comes from
    /// MeasureGlyphRunWithHeight. It requires text when useGlyphs is false and glyphs when it is
    /// true.
    /// </summary>
    private float ComputeBlockOffset(float width, float height, string text, ushort[] glyphs, bool useGlyphs, Font2 font, RenderContext2 context) {
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (!useGlyphs && text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (useGlyphs && glyphs == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        float offset = 0f;
        EditMode alignment = GetVerticalAlignment(context);
        float textHeight = MeasureGlyphRunWithHeight(text, glyphs, useGlyphs, font, width, context).Height;
        if (textHeight > height) {
            return offset;
        }

        switch (alignment) {
            case EditMode.Middle: {
                    offset = (height - textHeight) / 2;
                    break;
                }

            case EditMode.Bottom: {
                    offset = height - textHeight;
                    break;
                }
        }

        return offset;
    }

    private void WriteSeparator() {
        WriteRaw(StringResolver.Decode(-75895014));
    }

    /// <summary>
    /// Writes the style's integer value followed by an operator, skipped for PaintStyle.Fill.
    /// </summary>
    private void WriteIntegerOperand(PaintStyle style) {
        if (style != PaintStyle.Fill) {
            StringBuilder builder = new StringBuilder();
            builder.Append((int)style);
            builder.Append(' ');
            builder.Append(StringResolver.Decode(-75525738));
            builder.Append(StringResolver.Decode(-75751888));
            WriteRaw(builder.ToString());
        }
    }

    /// <summary>
    /// Values equal to DefaultPen.NotSet() are skipped in this and the following helpers. This one
    /// writes the value as given, whereas the next helpers convert to points first.
    /// </summary>
    private void WriteScalarOperand(float value) {
        if (value != DefaultPen.NotSet()) {
            StringBuilder builder = new StringBuilder();
            builder.Append(DrawingHelpers.FloatToInvariantString(value));
            builder.Append(' ');
            builder.Append(StringResolver.Decode(-75525699));
            builder.Append(StringResolver.Decode(-75751888));
            WriteRaw(builder.ToString());
        }
    }

    private void WriteFloatOperand(float value) {
        if (value != DefaultPen.NotSet()) {
            StringBuilder builder = new StringBuilder();
            float converted = ConvertToPoints(value);
            builder.Append(DrawingHelpers.FloatToInvariantString(converted));
            builder.Append(' ');
            builder.Append(StringResolver.Decode(-75525713));
            builder.Append(StringResolver.Decode(-75751888));
            WriteRaw(builder.ToString());
        }
    }

    private void WriteRoundedOperand(float value) {
        if (value != DefaultPen.NotSet()) {
            StringBuilder builder = new StringBuilder();
            builder.Append(DrawingHelpers.FloatToInvariantString(ConvertToPoints(value)));
            builder.Append(' ');
            builder.Append(StringResolver.Decode(-75525760));
            builder.Append(StringResolver.Decode(-75751888));
            WriteRaw(builder.ToString());
        }
    }

    /// <summary>
    /// Zero is the skip value here rather than the NotSet sentinel, so a zero spacing is never
    /// written.
    /// </summary>
    private void WriteWidthOperand(float value) {
        if (value != 0f) {
            float converted = ConvertToPoints(value);
            WriteRaw(DrawingHelpers.FloatToInvariantString(converted));
            WriteRaw(StringResolver.Decode(-75665965));
            WriteRaw(StringResolver.Decode(-75525724));
            WriteRaw(StringResolver.Decode(-75751888));
        }
    }

    private void WriteHeightOperand(float value) {
        if (value != 0f) {
            float converted = ConvertToPoints(value);
            WriteRaw(DrawingHelpers.FloatToInvariantString(converted));
            WriteRaw(StringResolver.Decode(-75665965));
            WriteRaw(StringResolver.Decode(-75525659));
            WriteRaw(StringResolver.Decode(-75751888));
        }
    }

    /// <summary>
    /// The int is compared with the NotSet sentinel and then converted to points as a float.
    /// </summary>
    private void WriteCountOperand(int value) {
        if (value != DefaultPen.NotSet()) {
            float converted = ConvertToPoints(value);
            WriteRaw(DrawingHelpers.FloatToInvariantString(converted));
            WriteRaw(StringResolver.Decode(-75665965));
            WriteRaw(StringResolver.Decode(-75685012));
            WriteRaw(StringResolver.Decode(-75751888));
        }
    }

    /// <summary>
    /// Builds the pattern from the style scaled by width; solid lines write nothing.
    /// </summary>
    private void WriteDashOperand(DashStyle style, float width) {
        if (style != DashStyle.Solid) {
            WriteRaw(DashPattern.CreateFromStyle(style, width).ToString());
            WriteRaw(StringResolver.Decode(-75665965));
            WriteRaw(StringResolver.Decode(-75684907));
            WriteRaw(StringResolver.Decode(-75751888));
        }
    }

    private void WriteDashPattern(DashPattern pattern) {
        if (pattern != null) {
            WriteRaw(pattern.ToString());
            WriteRaw(StringResolver.Decode(-75665965));
            WriteRaw(StringResolver.Decode(-75684907));
            WriteRaw(StringResolver.Decode(-75751888));
        }
    }

    private void WriteLineJoin(LocalLineJoinStyle style) {
        if (style != LocalLineJoinStyle.Default) {
            WriteRaw(((int)style).ToString());
            WriteRaw(StringResolver.Decode(-75665965));
            WriteRaw(StringResolver.Decode(-75661736));
            WriteRaw(StringResolver.Decode(-75751888));
        }
    }

    private void WriteLineCap(LocalLineCapStyle style) {
        if (style != LocalLineCapStyle.Default) {
            WriteRaw(((int)style).ToString());
            WriteRaw(StringResolver.Decode(-75665965));
            WriteRaw(StringResolver.Decode(-75661744));
            WriteRaw(StringResolver.Decode(-75751888));
        }
    }

    private void WriteMiterOperand(float value) {
        if (value != DefaultPen.NotSet()) {
            float converted = ConvertToPoints(value);
            WriteRaw(DrawingHelpers.FloatToInvariantString(converted));
            WriteRaw(StringResolver.Decode(-75665965));
            WriteRaw(StringResolver.Decode(-75685438));
            WriteRaw(StringResolver.Decode(-75751888));
        }
    }

    /// <summary>
    /// Returns the index of the first ' ' at or after start, or -1 when there is none or start is
    /// at or past the end.
    /// </summary>
    private int FindSpace(string text, int start) {
        int found = -1;
        for (int index = start, length = text.Length; index < length; index++) {
            if (text[index] == ' ') {
                found = index;
                break;
            }
        }

        return found;
    }

    /// <summary>
    /// Emits six text-state values from the context in a fixed order: character spacing, word
    /// spacing, horizontal scaling, leading, render mode, rise. Each is skipped at its default.
    /// Nothing is written for a null context.
    /// </summary>
    private void WriteBorderOperators(RenderContext2 context) {
        if (context != null) {
            WriteHeightOperand(context.CharacterSpacing());
            WriteWidthOperand(context.WordSpacing());
            WriteScalarOperand(context.HorizontalScaling());
            WriteRoundedOperand(context.Leading());
            WriteIntegerOperand(context.TextRenderMode());
            WriteFloatOperand(context.TextRise());
        }
    }

    /// <summary>
    /// Draws text that may wrap into several pieces on one text object and then adds underline and
    /// strike-out. Each piece after the first is moved right by the previous whitespace-split
    /// word's width plus a gap. With transformed true, x and y are mapped through
    /// TransformToPagePoint; otherwise they are used as page coordinates.
    /// </summary>
    private void DrawTextLines(float x, float y, string text, Font2 font, RenderContext2 context, bool transformed) {
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        int index;
        string[] words;
        float gap;
        string[] lines;
        float spaceWidth, cursorX;
        string originalText = text;
        lines = TextShaper.WrapLines(text, font, context);
        words = null;
        spaceWidth = font.MeasureChar(' ');
        spaceWidth = DrawingHelpers.RoundToThousandth(spaceWidth);
        float scale;
        bool rightToLeft = context != null && context.IsRightToLeft();
        PointF origin = transformed ? TransformToPagePoint(x, y) : new PointF(x, y);
        if (context != null) {
            WriteFill();
        }

        if (lines.Length > 1) {
            // Split(null) splits on whitespace. The word list is only needed to step between
            // pieces, so it is built only when there are several lines.
            words = text.Split(null);
            if (rightToLeft) {
                words = TextShaper.ReorderRuns(words);
            }
        }

        WriteEndPath2();
        DrawElement(font);
        DrawAtPosition(origin.X, origin.Y, context);
        cursorX = origin.X;
        float cursorY = origin.Y;
        TextMetricsProxy metrics = font as TextMetricsProxy;
        bool isEmbedded = metrics.GetSource() is EmbeddedFont;
        bool isCid = metrics.GetSource() is CidFont;
        scale = GetOpacityScale(context);
        for (index = 0; index < lines.Length; index++) {
            if (index > 0) {
                string word = words[index - 1];
                SizeF wordSize = MeasureStringStyled(word, font, context);
                float wordSpacing = context != null ? context.WordSpacing() : 0;
                float characterSpacing = context != null ? context.CharacterSpacing() : 0;
                // Example: space 2.5, word spacing 1 and character spacing 0 give a gap of 3.5. A
                // set scale of 0.5 turns that into 1.75.
                gap = spaceWidth + wordSpacing + characterSpacing;
                if (scale != DefaultPen.NotSet()) {
                    gap *= scale;
                }

                WritePointPair(wordSize.Width + gap, 0f);
                cursorX = cursorX + wordSize.Width + gap;
            }

            string line = lines[index];
            DrawTextRun(line, context, isEmbedded, isCid, font.IsBold(), font.IsItalic(), font.FontSize(), cursorX, cursorY);
            Emit();
        }

        WriteBreakOperator();
        if (context != null) {
            WriteStroke();
        }

        Emit();
        // The decoration strokes are drawn in coordinates taken from InvertPoint when the caller's
        // point was not already transformed.
        if (!transformed) {
            origin = InvertPoint(x, y);
            x = origin.X;
            y = origin.Y;
        }

        context = context != null ? context : GetTransform();
        float savedLineWidth = context.LineWidth();
        // The decoration stroke width follows the font size, for example 12/20 = 0.6. The caller's
        // line width is restored right after, so later drawing is unaffected.
        context.SetLineWidth(font.FontSize() / 20f);
        DrawUnderline(x, y, originalText, font, context);
        DrawCenteredLine(x, y, originalText, font, context);
        context.SetLineWidth(savedLineWidth);
        Emit();
    }

    /// <summary>
    /// Glyph-aware counterpart of DrawTextLines. With useGlyphs the glyph ids are turned into one
    /// string through the embedded font, and an empty glyph array draws nothing. Otherwise the text
    /// is wrapped as in DrawTextLines. The finally block writes the closing stroke, decorations and
    /// Emit even when drawing throws, so the content is not left half-open.
    /// </summary>
    private void DrawTextRuns(float x, float y, string text, ushort[] glyphs, bool useGlyphs, Font2 font, RenderContext2 context, bool transformed) {
        if (!useGlyphs && text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (useGlyphs && glyphs == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (useGlyphs && glyphs.Length == 0) {
            return;
        }
        string[] lines = null;
        int index, count;
        string[] words;
        float spaceWidth, cursorX, cursorY, scale;
        float wordSpacing, characterSpacing, gap, savedLineWidth;
        string originalText = null;
        bool isEmbedded, isCid;
        bool rightToLeft;
        PointF origin;
        string word;
        if (useGlyphs) {
            if (glyphs.Length != 0) {
                // Glyph ids only make sense with an embedded drawing source; any other source
                // throws.
                EmbeddedFont embeddedFont = (font as TextMetricsProxy).GetDrawingSource() as EmbeddedFont;
                if (embeddedFont == null) {
                    throw new Exception(StringResolver.Decode(-75891263));
                }

                string glyphText = TextShaper.GlyphsToString(embeddedFont, glyphs);
                string[] glyphLines = new string[1];
                word = glyphText;
                glyphLines[0] = word;
                lines = glyphLines;
            }
        }
        else {
            originalText = text;
            lines = TextShaper.WrapLines(text, font, context);
        }

        words = null;
        // The placeholder 3 is replaced whenever the gap between pieces is used, because that
        // happens only for several wrapped text lines, and then spaceWidth is measured.
        spaceWidth = 3;
        if (!useGlyphs) {
            if (lines.Length > 1) {
                spaceWidth = font.MeasureChar(' ');
                spaceWidth = DrawingHelpers.RoundToThousandth(spaceWidth);
            }
        }

        rightToLeft = context != null && context.IsRightToLeft();
        origin = transformed ? TransformToPagePoint(x, y) : new PointF(x, y);
        if (context != null) {
            WriteFill();
        }

        if (!useGlyphs && lines.Length > 1) {
            words = text.Split(null);
            if (rightToLeft) {
                words = TextShaper.ReorderRuns(words);
            }
        }

        try {
            WriteEndPath2();
            DrawElement(font);
            DrawAtPosition(origin.X, origin.Y, context);
            cursorX = origin.X;
            cursorY = origin.Y;
            TextMetricsProxy metrics = font as TextMetricsProxy;
            isEmbedded = metrics.GetSource() is EmbeddedFont;
            isCid = metrics.GetSource() is CidFont;
            scale = GetOpacityScale(context);
            for (index = 0, count = lines.Length; index < count; index++) {
                if (index > 0) {
                    word = words[index - 1];
                    SizeF wordSize = MeasureGlyphRun(word, null, false, font, context);
                    wordSpacing = context != null ? context.WordSpacing() : 0;
                    characterSpacing = context != null ? context.CharacterSpacing() : 0;
                    gap = spaceWidth + wordSpacing + characterSpacing;
                    if (scale != DefaultPen.NotSet()) {
                        gap = gap * scale;
                    }

                    WritePointPair(wordSize.Width + gap, 0f);
                    cursorX = cursorX + wordSize.Width + gap;
                }

                string line = lines[index];
                DrawTextRun(line, context, isEmbedded, isCid, font.IsBold(), font.IsItalic(), font.FontSize(), cursorX, cursorY);
                Emit();
            }

            WriteBreakOperator();
        }
        finally {
            if (context != null) {
                WriteStroke();
            }

            Emit();
            if (!transformed) {
                origin = InvertPoint(x, y);
                x = origin.X;
                y = origin.Y;
            }

            context = context != null ? context : GetTransform();
            savedLineWidth = context.LineWidth();
            context.SetLineWidth(font.FontSize() / 20f);
            DrawStrikeLine(x, y, originalText, glyphs, useGlyphs, font, context);
            DrawVerticalLine(x, y, originalText, glyphs, useGlyphs, font, context);
            context.SetLineWidth(savedLineWidth);
            Emit();
        }
    }

    /// <summary>
    /// Draws a horizontal stroke under the text when the font is underlined, offset from y by twice
    /// the current line width and as long as the styled text's width. Callers set the line width to
    /// FontSize/20 first.
    /// </summary>
    private void DrawUnderline(float x, float y, string text, Font2 font, RenderContext2 context) {
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        float lineY = y + context.LineWidth() * 2f;
        if (font.IsUnderline()) {
            SizeF size = MeasureStringStyled(text, font, context);
            DrawRectangleXYWHStyled(x, lineY, x + size.Width, lineY, context);
        }
    }

    /// <summary>
    /// Glyph-aware version that measures through MeasureGlyphRun and is drawn when the font's
    /// IsUnderline() is set; text may be null when useGlyphs is true.
    /// </summary>
    private void DrawStrikeLine(float x, float y, string text, ushort[] glyphs, bool useGlyphs, Font2 font, RenderContext2 context) {
        if (!useGlyphs && text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (useGlyphs && glyphs == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        float lineY = y + context.LineWidth() * 2f;
        if (font.IsUnderline()) {
            SizeF size = MeasureGlyphRun(text, glyphs, useGlyphs, font, context);
            DrawRectangleXYWHStyled(x, lineY, x + size.Width, lineY, context);
        }
    }

    /// <summary>
    /// Draws a stroke across the middle of the text for strikeout fonts. y is lifted by the line
    /// width plus baseline and then moved by half the measured text height.
    /// </summary>
    private void DrawCenteredLine(float x, float y, string text, Font2 font, RenderContext2 context) {
        TextMetricsProxy metrics;
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font.IsStrikeout()) {
            SizeF size = MeasureStringStyled(text, font, context);
            metrics = font as TextMetricsProxy;

            y = y - (GetLineWidth(font, context) + metrics.GetBaseline());
            y = y + (size.Height / 2f);
            DrawRectangleXYWHStyled(x, y, x + size.Width, y, context);
        }
    }

    /// <summary>
    /// Glyph-aware middle stroke with the same y arithmetic as DrawCenteredLine, measured through
    /// MeasureGlyphRun.
    /// </summary>
    private void DrawVerticalLine(float x, float y, string text, ushort[] glyphs, bool useGlyphs, Font2 font, RenderContext2 context) {
        TextMetricsProxy metrics;
        if (!useGlyphs && text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (useGlyphs && glyphs == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font.IsStrikeout()) {
            SizeF size = MeasureGlyphRun(text, glyphs, useGlyphs, font, context);
            metrics = font as TextMetricsProxy;

            y = y - (GetLineWidth(font, context) + metrics.GetBaseline());
            y = y + (size.Height / 2f);
            DrawRectangleXYWHStyled(x, y, x + size.Width, y, context);
        }
    }

    private void AddCurveSegment(PointF first, PointF second, PointF third) {
        WriteSixOperands(first.X, first.Y, second.X, second.Y, third.X, third.Y);
    }
    /// <summary>
    /// Collects points into a caller-owned list, and every third point writes one three-point
    /// segment and empties the list. One or two leftover points stay in the list until more arrive.
    /// </summary>
    private void CollectCurvePoints(PointF point, ArrayList points) {
        if (points == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        points.Add(point);
        if (points.Count >= 3) {
            PointF first = (PointF)points[0];
            PointF second = (PointF)points[1];
            PointF third = (PointF)points[2];
            AddCurveSegment(first, second, third);
            points.Clear();
        }
    }
    /// <summary>
    /// Writes six coordinates as given, without converting to points, each followed by the
    /// separator, then the operator and terminator.
    /// </summary>
    private void WriteSixOperands(float x1, float y1, float x2, float y2, float x3, float y3) {
        WriteRaw(DrawingHelpers.FloatToInvariantString(x1));
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(DrawingHelpers.FloatToInvariantString(y1));
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(DrawingHelpers.FloatToInvariantString(x2));
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(DrawingHelpers.FloatToInvariantString(y2));
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(DrawingHelpers.FloatToInvariantString(x3));
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(DrawingHelpers.FloatToInvariantString(y3));
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(StringResolver.Decode(-75684914));
        WriteRaw(StringResolver.Decode(-75751888));
    }

    private void WriteNameToken(Transform2D transform) {
        AppendNameToken(transform, Buffer());
    }

    /// <summary>
    /// Writes the transform's string form plus operator into the given builder; WriteNameToken uses
    /// Buffer() as the target.
    /// </summary>
    internal void AppendNameToken(Transform2D transform, StringBuilder builder) {
        AppendSegment(transform.ToString(), builder);
        AppendSegment(StringResolver.Decode(-75665965), builder);
        AppendSegment(StringResolver.Decode(-75525735), builder);
        AppendSegment(StringResolver.Decode(-75751888), builder);
    }

    private void WritePointPair(float x, float y) {
        AppendPointPair(x, y, Buffer());
    }

    /// <summary>
    /// Both numbers use a decoded format string and the invariant culture, so the decimal separator
    /// does not depend on the machine's locale.
    /// </summary>
    private void AppendPointPair(float x, float y, StringBuilder builder) {
        AppendSegment(x.ToString(StringResolver.Decode(-75895023), CultureInfo.InvariantCulture), builder);
        AppendSegment(StringResolver.Decode(-75665965), builder);
        AppendSegment(y.ToString(StringResolver.Decode(-75895023), CultureInfo.InvariantCulture), builder);
        AppendSegment(StringResolver.Decode(-75665965), builder);
        AppendSegment(StringResolver.Decode(-75525646), builder);
        AppendSegment(StringResolver.Decode(-75751888), builder);
    }

    private void WriteNameOperator(Transform2D transform) {
        WriteRaw(transform.ToString());
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(StringResolver.Decode(-75668017));
        WriteRaw(StringResolver.Decode(-75751888));
    }

    /// <summary>
    /// Uses the same condition as BeginClipPath and ClipToRectangle, so its WriteStroke pairs with
    /// their opening WriteFill.
    /// </summary>
    private void EndClipIfNeeded(RenderContext2 context) {
        if (context != null && !context.IsPlain()) {
            WriteStroke();
        }
    }

    /// <summary>
    /// For non-plain contexts, opens a state with WriteFill, writes the graphics-state reference,
    /// then any transform. ClipToRectangle adds a box between these last two steps.
    /// </summary>
    private void BeginClipPath(RenderContext2 context) {
        if (context != null && !context.IsPlain()) {
            WriteFill();
            WriteDashState(context);
            WriteTransformIfNeeded(context);
        }
    }

    private void ClipToRectangle(RenderContext2 context, RectangleF bounds) {
        if (context != null && !context.IsPlain()) {
            WriteFill();
            WriteDashState(context);
            RenderBox(bounds, context);
            WriteTransformIfNeeded(context);
        }
    }

    /// <summary>
    /// Makes sure the context's graphics state object has been saved before it is referenced. A
    /// saved state that has changed since is copied into a new object, the old one is restored, and
    /// the copy becomes the context's state and is saved. The state is then registered with the
    /// current frame and referenced by its prefixed export name.
    /// </summary>
    private void WriteDashState(RenderContext2 context) {
        GraphicsState2 state;
        if (context != null && context.GraphicsState() != null) {
            state = context.GraphicsState() as GraphicsState2;

            if (!state.IsStateSaved()) {
                state.SaveState();
            }
            else {
                if (state.HasStateChanged()) {
                    state = new GraphicsState2();
                    GraphicsState2 previous = context.GraphicsState() as GraphicsState2;
                    previous.CopyTo(state);
                    previous.RestoreState();
                    context.SetGraphicsState(state);
                    state.SaveState();
                }
            }

            currentFrame.GetMargins().Register(aswd, state);
            WriteRaw(DrawingHelpers.AddPrefix(state.GetExportName()));
            WriteRaw(StringResolver.Decode(-75665965));
            WriteRaw(StringResolver.Decode(-75526043));
            WriteRaw(StringResolver.Decode(-75751888));
        }
    }

    /// <summary>
    /// Writes X, Y, Width, Height exactly as given, without point conversion, each followed by the
    /// separator; WriteRectangleOperator then adds the operator.
    /// </summary>
    private void WriteRectangleValues(RectangleF rectangle) {
        WriteRaw(DrawingHelpers.FloatToInvariantString(rectangle.X));
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(DrawingHelpers.FloatToInvariantString(rectangle.Y));
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(DrawingHelpers.FloatToInvariantString(rectangle.Width));
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(DrawingHelpers.FloatToInvariantString(rectangle.Height));
        WriteRaw(StringResolver.Decode(-75665965));
    }

    private void WriteRectangleOperator(RectangleF rectangle) {
        WriteRectangleValues(rectangle);
        WriteRaw(StringResolver.Decode(-75526144));
        WriteRaw(StringResolver.Decode(-75751888));
    }

    private void PaintWithClip(ColorValue fill, ColorValue stroke, RenderContext2 context) {
        PaintFillOrStroke(fill, stroke, context);
    }

    private void PaintWithoutClip(ColorValue fill, ColorValue stroke, RenderContext2 context) {
        PaintPathOperator(fill, stroke, context);
    }

    /// <summary>
    /// Writes fill and/or stroke colour settings. Without shading it writes whichever colours are
    /// present, fill before stroke. With shading only the fill is written, and nothing at all when
    /// there is no fill.
    /// </summary>
    private void PaintFillOrStroke(ColorValue fill, ColorValue stroke, RenderContext2 context) {
        bool hasFill = !fill.IsEmpty();
        bool hasStroke = !stroke.IsEmpty();
        bool hasShading = context != null && context.Shading() != null;
        if (hasFill && hasStroke && !hasShading) {
            WriteCellContent(context, fill);
            WriteCellValue(context, stroke);
        }
        else {
            if (hasFill && hasShading) {
                WriteCellContent(context, fill);
            }
            else {
                if (!hasShading) {
                    if (hasFill) {
                        WriteCellContent(context, fill);
                    }
                    else {
                        if (hasStroke) {
                            WriteCellValue(context, stroke);
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Chooses the closing operator from the same three flags. Fill with stroke, or fill with
    /// shading, writes the fill-rule operator. Shading without fill, or stroke only, writes the
    /// even-odd helper's operator. Fill only, or neither colour, writes WriteStrokeOperator.
    /// </summary>
    private void PaintPathOperator(ColorValue fill, ColorValue stroke, RenderContext2 context) {
        bool hasFill = !fill.IsEmpty();
        bool hasStroke = !stroke.IsEmpty();
        bool hasShading = context != null && context.Shading() != null;
        if (hasFill && hasStroke && !hasShading) {
            WriteFillOperator(context);
        }
        else {
            if (hasFill && hasShading) {
                WriteFillOperator(context);
            }
            else {
                if (hasShading) {
                    WriteEvenOddOperator(context);
                }
                else {
                    if (hasFill) {
                        WriteStrokeOperator();
                    }
                    else {
                        if (hasStroke) {
                            WriteEvenOddOperator(context);
                        }
                        else {
                            WriteStrokeOperator();
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// A null context counts as winding. A fill rule that is neither winding nor even-odd writes
    /// nothing.
    /// </summary>
    private void WriteFillOperator(RenderContext2 context) {
        if (context == null || context.FillRule() == FillRule2.Winding) {
            WriteRaw(StringResolver.Decode(-75894985));
            return;
        }

        if (context.FillRule() == FillRule2.EvenOdd) {
            WriteRaw(StringResolver.Decode(-75895603));
        }
    }

    private void WriteEvenOddOperator(RenderContext2 context) {
        if (context == null || context.FillRule() == FillRule2.Winding) {
            WriteRaw(StringResolver.Decode(-75895592));
            return;
        }

        if (context.FillRule() == FillRule2.EvenOdd) {
            WriteRaw(StringResolver.Decode(-75895594));
        }
    }

    private void WriteEndPath() {
        WriteRaw(StringResolver.Decode(-75685055));
        WriteRaw(StringResolver.Decode(-75751888));
    }

    private void WriteStrokeOperator() {
        WriteRaw(StringResolver.Decode(-75895571));
    }

    private void WritePointOperator(PointF point) {
        WritePointPair(point.X, point.Y);
    }
}
