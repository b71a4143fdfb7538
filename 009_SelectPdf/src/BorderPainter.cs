/*
 * Paints form-field widgets onto a PageCanvas from a RenderState2, which carries the bounds, the
 * fill and shadow brushes, the text brush, the border pen, the border style, the border width and
 * the rotation. Most public methods first paint a background, a border and bevels for either the
 * pressed or the unpressed look. They then pass the text to the canvas's aonl call, sometimes
 * inside PushState/RestoreState after remapping the bounds for page or field rotation. Bevels are
 * pairs of six-point polygons, or pairs of half arcs for round buttons. Shared brushes, the
 * centred paragraph and pens are created lazily under a single lock on penCache and reused by
 * every call.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

/// <summary>
/// Holds no state apart from its static caches and the OffsetTextByBorder switch, so every method
/// is static and takes the canvas and the field state from the caller.
/// </summary>
internal sealed class BorderPainter
{
    /// <summary>
    /// Filled on first use by the Get...Brush accessors below and then kept for the life of the
    /// process. All callers share them, so they must not be changed.
    /// </summary>
    private static CloneableNode whiteBrush = null;
    private static CloneableNode blackBrush = null;
    private static CloneableNode silverBrush = null;
    private static CloneableNode grayBrush = null;
    /// <summary>
    /// Maps a formatted colour-and-width key to a shared Pen2. It is also the one lock object for
    /// every lazy cache in this class, so all brush, paragraph and pen setup is serialised on it.
    /// Entries are never removed.
    /// </summary>
    private static Dictionary<string, Pen2> penCache = new Dictionary<string, Pen2>();
    /// <summary>
    /// Static switch read only by DrawTextInRect. When it is true and the border width is nonzero,
    /// the Y of baseline-aligned text grows by 2.5 border widths, so width 2 adds 5. Because it is
    /// static, it affects every field drawn while it is set.
    /// </summary>
    internal static bool OffsetTextByBorder = false;
    /// <summary>
    /// Shared centre/middle paragraph used to place check marks. It is created once by
    /// GetCenteredParagraph and must not be altered by callers.
    /// </summary>
    private static Paragraph2 centeredParagraph = null;

    private static CloneableNode GetWhiteBrush()
    {
        // The null check and the assignment both run under the lock, so concurrent first calls get
        // the same instance. The other brush getters and GetCenteredParagraph follow the same
        // pattern.
        lock (penCache)
        {
            if (whiteBrush == null)
            {
                whiteBrush = ColorBrushCache.GetWhite();
            }
            return whiteBrush;
        }
    }

    private static CloneableNode GetBlackBrush()
    {
        lock (penCache)
        {
            if (blackBrush == null)
            {
                blackBrush = ColorBrushCache.GetBlack();
            }
            return blackBrush;
        }
    }

    private static CloneableNode GetGrayBrush()
    {
        lock (penCache)
        {
            if (grayBrush == null)
            {
                grayBrush = ColorBrushCache.GetGray();
            }
            return grayBrush;
        }
    }

    private static CloneableNode GetSilverBrush()
    {
        lock (penCache)
        {
            if (silverBrush == null)
            {
                silverBrush = ColorBrushCache.GetSilver();
            }
            return silverBrush;
        }
    }

    private static Paragraph2 GetCenteredParagraph()
    {
        lock (penCache)
        {
            if (centeredParagraph == null)
            {
                centeredParagraph = new Paragraph2(TextAlignment.Center, VerticalAlignment.Middle);
            }
            return centeredParagraph;
        }
    }

    /// <summary>
    /// Paints the background and border, then draws the text into the field bounds. It first
    /// compensates for the page rotation and then for the field's own angle from state.GetIndex().
    /// A null canvas, state, text or font throws ArgumentNullException before anything is drawn.
    /// </summary>
    public static void DrawRotatedString(PageCanvas canvas, RenderState2 state, string text, MeasuredText font, Paragraph2 paragraph)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609368));
        }
        if (state == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609369));
        }
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609358));
        }
        if (font == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609463));
        }
        // The background goes first so that the text painted afterwards lies on top of it.
        DrawBackgroundAndBorder(canvas, state);
        // This is a copied struct: the rotation branches replace it with a remapped rectangle and
        // never change the state's own bounds.
        RectangleF bounds = state.GetBounds();
        PropertyBag3 properties = null;
        if (canvas.GetDocumentContext() != null)
        {
            if (canvas.GetCurrentTarget() != null && !canvas.GetCurrentTarget().hyn().ContainsKey2(StringResolver.Decode(-75609468)))
            {
                properties = new PropertyBag3();
                properties = (canvas.GetCurrentTarget().hyn().GetValue(StringResolver.Decode(-75609455)) as ValueReference).GetValue() as PropertyBag3;
                if (properties != null)
                {
                    properties.ContainsKey2(StringResolver.Decode(-75609468));
                }
            }
        }
        // Rotation handling is entered when a document context exists and the page rotation from
        // hyo() is nonzero, or when the field angle is positive. Otherwise the text is drawn
        // straight into the unrotated bounds at the end.
        if (canvas.GetDocumentContext() != null && canvas.GetCurrentTarget().hyo() != RotationAngle.RotateAngle0 || state.GetIndex() > 0)
        {
            // The graphics state is saved so the origin move and angle below apply only to this
            // text. RestoreState must follow aonl on this path, which is why the method returns
            // right after it.
            RenderContext savedState = canvas.PushState();
            SizeF size;
            if (canvas.GetDocumentContext() != null)
            {
                // Page rotation is handled first. For each quarter turn the canvas origin is moved
                // with MoveTo, the angle is passed to SetLeading, and the field rectangle is
                // remapped, with width and height swapped for 90 and 270.
                RotationAngle pageRotation = canvas.GetCurrentTarget().hyo();
                if (pageRotation == RotationAngle.RotateAngle90)
                {
                    size = canvas.GetPageSize();
                    canvas.MoveTo(size.Height, 0f);
                    canvas.SetLeading(90f);
                    size = canvas.GetCurrentTarget().__n2233a72ebfd72adeb1235ea9();
                    // Example: bounds (10, 20, 100, 30) with a __n2233a72ebfd72adeb1235ea9 height
                    // of 800 become (20, 690, 30, 100), since 800 − (10 + 100) = 690.
                    bounds = new RectangleF(bounds.Y, size.Height - (bounds.X + bounds.Width), bounds.Height, bounds.Width);
                }
                else if (pageRotation == RotationAngle.RotateAngle180)
                {
                    size = canvas.GetCurrentTarget().__n2233a72ebfd72adeb1235ea9();
                    canvas.MoveTo(size.Width, size.Height);
                    canvas.SetLeading(-180f);
                    size = canvas.GetCurrentTarget().__n2233a72ebfd72adeb1235ea9();
                    // A half turn keeps width and height and mirrors both edges. Bounds (10, 20,
                    // 100, 30) in a 600 by 800 size become (490, 750, 100, 30).
                    bounds = new RectangleF(size.Width - (bounds.X + bounds.Width), size.Height - (bounds.Y + bounds.Height), bounds.Width, bounds.Height);
                }
                else if (pageRotation == RotationAngle.RotateAngle270)
                {
                    size = canvas.GetPageSize();
                    canvas.MoveTo(0f, size.Width);
                    canvas.SetLeading(270f);
                    size = canvas.GetCurrentTarget().__n2233a72ebfd72adeb1235ea9();
                    // Example: bounds (10, 20, 100, 30) with a size width of 600 become (600 − 50,
                    // 10, 30, 100) = (550, 10, 30, 100).
                    bounds = new RectangleF(size.Width - (bounds.Y + bounds.Height), bounds.X, bounds.Height, bounds.Width);
                }
            }
            // The field angle is applied after the page step and works on the bounds already
            // remapped there. Only 90, 180 and 270 change anything; any other positive value still
            // reaches the pushed-state draw with the bounds as they are.
            int angle = state.GetIndex();
            if (angle == 90)
            {
                size = canvas.GetPageSize();
                canvas.MoveTo(0f, size.Height);
                canvas.SetLeading(-90f);
                size = canvas.GetPageSize();
                // Example: with a page height of 800, bounds (10, 20, 100, 30) become (800 − 50,
                // 10, 30, 100) = (750, 10, 30, 100).
                bounds = new RectangleF(size.Height - (bounds.Y + bounds.Height), bounds.X, bounds.Height, bounds.Width);
            }
            else if (angle == 270)
            {
                size = canvas.GetPageSize();
                canvas.MoveTo(size.Width, 0f);
                canvas.SetLeading(-270f);
                size = canvas.GetPageSize();
                // Example: with a page width of 600, bounds (10, 20, 100, 30) become (20, 490, 30,
                // 100).
                bounds = new RectangleF(bounds.Y, size.Width - (bounds.X + bounds.Width), bounds.Height, bounds.Width);
            }
            else if (angle == 180)
            {
                size = canvas.GetCurrentTarget().__n2233a72ebfd72adeb1235ea9();
                canvas.MoveTo(size.Width, size.Height);
                canvas.SetLeading(-180f);
                size = canvas.GetPageSize();
                bounds = new RectangleF(size.Width - (bounds.X + bounds.Width), size.Height - (bounds.Y + bounds.Height), bounds.Width, bounds.Height);
            }
            // The text goes to aonl with the state's GetPrevious brush, the remapped bounds and
            // the caller's paragraph. The saved state is restored afterwards.
            canvas.aonl(text, font, state.GetPrevious(), bounds, paragraph);
            canvas.RestoreState(savedState);
            return;
        }
        canvas.aonl(text, font, state.GetPrevious(), bounds, paragraph);
    }

    /// <summary>
    /// Draws a field with a pressed look. The fill and bevel brushes are chosen by border style,
    /// and the text is laid out inside one border width. The bevels are painted after the text, so
    /// they cover any text that reaches into the border band.
    /// </summary>
    public static void DrawBorderedString(PageCanvas canvas, RenderState2 state, string text, MeasuredText font, Paragraph2 paragraph)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609438));
        }
        if (state == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609415));
        }
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609420));
        }
        if (font == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609533));
        }
        // Inset fields are filled with GetParent, the brush the unpressed look uses for its
        // bottom-right bevel. Every other style is filled with GetCurrent.
        if (state.GetFont() == BorderStyle2.Inset)
        {
            canvas.FillRectangle(state.GetParent(), state.GetBounds());
        }
        else
        {
            canvas.FillRectangle(state.GetCurrent(), state.GetBounds());
        }
        DrawBorder(canvas, state.GetBounds(), state.GetLayout(), state.GetFont(), state.GetDepth());
        int depth = state.GetDepth();
        RectangleF bounds = state.GetBounds();
        // The text rectangle is anchored at (depth, depth), not at the bounds' own X and Y, and is
        // one depth smaller in each size. With depth 2 and bounds 100 by 20 it is (2, 2, 98, 18).
        RectangleF textBounds = new RectangleF(depth, depth, bounds.Width - depth, bounds.Height - depth);
        canvas.aonl(text, font, state.GetPrevious(), textBounds, paragraph);
        BorderStyle2 style = state.GetFont();
        // Beveled puts GetParent on the top-left and white on the bottom-right, the reverse of
        // DrawBackgroundAndBorder, which gives the pressed appearance.
        if (style == BorderStyle2.Beveled)
        {
            FillTopLeftBevel(canvas, state.GetBounds(), state.GetDepth(), state.GetParent());
            FillBottomRightBevel(canvas, state.GetBounds(), state.GetDepth(), GetWhiteBrush());
            return;
        }
        if (style == BorderStyle2.Inset)
        {
            FillTopLeftBevel(canvas, state.GetBounds(), state.GetDepth(), GetGrayBrush());
            FillBottomRightBevel(canvas, state.GetBounds(), state.GetDepth(), GetSilverBrush());
            return;
        }
        // Every other style, Underline included, still gets a top-left bevel in GetParent but no
        // bottom-right bevel.
        FillTopLeftBevel(canvas, state.GetBounds(), state.GetDepth(), state.GetParent());
    }

    /// <summary>
    /// Splits the field into cellCount equal cells and draws one character per cell, each centred
    /// through DrawTextInRect, with vertical separators when the border width is nonzero. When
    /// state.IsVisible() is false, the whole text is drawn once through DrawTextInRect instead.
    /// </summary>
    internal static void DrawCharacterCells(PageCanvas canvas, RenderState2 state, string text, MeasuredText font, Paragraph2 paragraph, bool alignToBaseline, bool rotate, int cellCount)
    {
        if (state.IsVisible())
        {
            float cellWidth = 0f;
            char[] chars = text.ToCharArray();
            // With cellCount zero or negative the cell width stays 0 and the loop below never
            // runs, so only the outer rectangle is stroked.
            if (cellCount > 0)
            {
                cellWidth = state.GetBounds().Width / cellCount;
            }
            // Only the outer border is stroked here. DrawTextInRect is then reached with IsVisible
            // true, so it skips its own background and border, and each cell gets only its text.
            canvas.StrokeRectangle(state.GetLayout(), state.GetBounds());
            for (int cell = 0; cell < cellCount; cell++)
            {
                // Right alignment fills the last cells: with 5 cells and "ab" the offset is 3, so
                // cells 3 and 4 get a and b. When the text is longer than the cell count the
                // offset is negative and the tail shows, so 3 cells and "abcde" give c, d, e.
                if (paragraph.GetSource() == TextAlignment.Right)
                {
                    if (cellCount - chars.Length <= cell)
                    {
                        text = chars[cell - (cellCount - chars.Length)].ToString();
                    }
                    else
                    {
                        text = string.Empty;
                    }
                }
                else if (paragraph.GetSource() == TextAlignment.Center && chars.Length < cellCount)
                {
                    // The centre start is cellCount / 2 minus half the length rounded up. For 5
                    // cells and "ab" that is 2 − 1 = 1, so cells 1 and 2 hold a and b. This branch
                    // runs only when the text is shorter than the cell count.
                    int start = cellCount / 2 - (int)Math.Ceiling(chars.Length / 2d);
                    if (cell >= start && cell < start + chars.Length)
                    {
                        text = chars[cell - start].ToString();
                    }
                    else
                    {
                        text = string.Empty;
                    }
                }
                else if (chars.Length > cell)
                {
                    text = chars[cell].ToString();
                }
                else
                {
                    text = string.Empty;
                }
                // The state's bounds are narrowed to one cell before drawing and then moved one
                // cell right, so the state is changed in place. After the loop its X lies past the
                // last cell and its width is cellWidth, and the caller sees that.
                state.SetBounds(new RectangleF(state.GetBounds().X, state.GetBounds().Y, cellWidth, state.GetBounds().Height));
                // A clone is set to centre alignment so the caller's paragraph stays unchanged,
                // since the branches above read its alignment again on the next iteration.
                Paragraph2 cellParagraph = (Paragraph2)paragraph.Clone();
                cellParagraph.icv(TextAlignment.Center);
                DrawTextInRect(canvas, state, text, font, cellParagraph, alignToBaseline, rotate);
                state.SetBounds(new RectangleF(state.GetBounds().X + cellWidth, state.GetBounds().Y, cellWidth, state.GetBounds().Height));
                if (state.GetDepth() != 0)
                {
                    // The separator is drawn at the new X, which is the right edge of the cell
                    // just drawn, so one also lands on the outer right edge after the last cell.
                    canvas.DrawLine(state.GetLayout(), state.GetBounds().Location, new PointF(state.GetBounds().X, state.GetBounds().Y + state.GetBounds().Height));
                }
            }
            return;
        }
        DrawTextInRect(canvas, state, text, font, paragraph, alignToBaseline, rotate);
    }

    /// <summary>
    /// Draws text into the field rectangle after insetting it by the border, optionally placing it
    /// on the font's baseline. It rotates the text only when a field rotation or angle is set and
    /// state.IsLocked() is true. Background and border are painted only when IsVisible is false,
    /// which is never the case for DrawCharacterCells' per-cell calls.
    /// </summary>
    public static void DrawTextInRect(PageCanvas canvas, RenderState2 state, string text, MeasuredText font, Paragraph2 paragraph, bool alignToBaseline, bool rotate)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609506));
        }
        if (state == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609515));
        }
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609504));
        }
        if (font == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609473));
        }
        if (!state.IsVisible())
        {
            DrawBackgroundAndBorder(canvas, state);
        }
        SizeF size;
        PropertyBag3 properties;
        RectangleF bounds = state.GetBounds();
        // Beveled and Inset lose four border widths on the left and eight in total; other styles
        // lose two and four. With depth 1 and width 100, Beveled gives X + 4 and width 92, and the
        // other styles give X + 2 and width 96.
        if (state.GetFont() == BorderStyle2.Beveled || state.GetFont() == BorderStyle2.Inset)
        {
            bounds.X = bounds.X + 4 * state.GetDepth();
            bounds.Width = bounds.Width - 8 * state.GetDepth();
        }
        else
        {
            bounds.X = bounds.X + 2 * state.GetDepth();
            bounds.Width = bounds.Width - 4 * state.GetDepth();
        }
        // The line height is the paragraph's GetOpacity value when the paragraph is present and
        // that value is nonzero, else the font's measured height. The baseline is the line height
        // minus ascent from tny, or, for subscript, minus the measured height plus descent from
        // tnz. Line height 12 and ascent 9 give 3.
        if (alignToBaseline)
        {
            float lineHeight = paragraph == null || paragraph.GetOpacity() == 0f ? font.MeasureHeight() : paragraph.GetOpacity();
            bool subscript = paragraph != null && paragraph.GetEffect() == ScriptPosition.SubScript;
            float ascent = font.GetContainer().tny(paragraph);
            float descent = font.GetContainer().tnz(paragraph);
            float baseline = subscript ? lineHeight - (font.MeasureHeight() + descent) : lineHeight - ascent;
            // Y is replaced only when the rectangle sits exactly at the origin, and then it
            // becomes the baseline value: −(0 − 3) = 3 in the example. Any other location keeps
            // its Y.
            if (text.Contains(StringResolver.Decode(-75673153)))
            {
                if (bounds.Location == PointF.Empty)
                {
                    bounds.Y = -(bounds.Y - baseline);
                }
            }
            else if (bounds.Location == PointF.Empty)
            {
                bounds.Y = -(bounds.Y - baseline);
            }
            if (OffsetTextByBorder && state.GetDepth() != 0)
            {
                bounds.Y = bounds.Y + 2.5f * state.GetDepth();
            }
        }
        properties = null;
        if (canvas.GetDocumentContext() != null && canvas.GetCurrentTarget() != null && !canvas.GetCurrentTarget().hyn().ContainsKey2(StringResolver.Decode(-75609468)))
        {
            properties = new PropertyBag3();
            properties = (canvas.GetCurrentTarget().hyn().GetValue(StringResolver.Decode(-75609455)) as ValueReference).GetValue() as PropertyBag3;
            if (properties != null)
            {
                properties.ContainsKey2(StringResolver.Decode(-75609468));
            }
        }
        // Rotation applies when the field rotation from GetBrush is nonzero or the angle from
        // GetIndex is positive, but only if IsLocked is true. Otherwise the text falls through to
        // the plain draw at the end with the inset bounds.
        if (state.GetBrush() != RotationAngle.RotateAngle0 || state.GetIndex() > 0)
        {
            if (state.IsLocked())
            {
                RenderContext savedState = canvas.PushState();
                RotationAngle fieldRotation = state.GetBrush();
                // The field rotation is handled like the page rotation in DrawRotatedString,
                // except that every size here comes from GetPageSize.
                if (fieldRotation == RotationAngle.RotateAngle90)
                {
                    size = canvas.GetPageSize();
                    canvas.MoveTo(size.Height, 0f);
                    canvas.SetLeading(90f);
                    size = canvas.GetPageSize();
                    bounds = new RectangleF(bounds.Y, size.Height - (bounds.X + bounds.Width), bounds.Height, bounds.Width);
                }
                else if (fieldRotation == RotationAngle.RotateAngle180)
                {
                    size = canvas.GetPageSize();
                    canvas.MoveTo(size.Width, size.Height);
                    canvas.SetLeading(-180f);
                    size = canvas.GetPageSize();
                    bounds = new RectangleF(size.Width - (bounds.X + bounds.Width), size.Height - (bounds.Y + bounds.Height), bounds.Width, bounds.Height);
                }
                else if (fieldRotation == RotationAngle.RotateAngle270)
                {
                    size = canvas.GetPageSize();
                    canvas.MoveTo(0f, size.Width);
                    canvas.SetLeading(270f);
                    size = canvas.GetPageSize();
                    bounds = new RectangleF(size.Width - (bounds.Y + bounds.Height), bounds.X, bounds.Height, bounds.Width);
                }
                int angle = state.GetIndex();
                if (angle == 90)
                {
                    // For a 90 angle on a field already turned 90, the full remap is used.
                    // Otherwise a landscape rectangle goes back to the state's original bounds,
                    // dropping the border inset, and a portrait one is turned in place without a
                    // MoveTo.
                    if (state.GetBrush() == RotationAngle.RotateAngle90)
                    {
                        size = canvas.GetPageSize();
                        canvas.MoveTo(0f, size.Height);
                        canvas.SetLeading(-90f);
                        size = canvas.GetPageSize();
                        bounds = new RectangleF(size.Height - (bounds.Y + bounds.Height), bounds.X, bounds.Height, bounds.Width);
                    }
                    else if (bounds.Width > bounds.Height)
                    {
                        size = canvas.GetPageSize();
                        canvas.MoveTo(0f, size.Height);
                        canvas.SetLeading(-90f);
                        bounds = state.GetBounds();
                    }
                    else
                    {
                        // Portrait case: X becomes −(Y + Height) and Y takes the old X. Width and
                        // height swap, with the new height at least the font's measured height.
                        // Bounds (10, 20, 30, 100) with font height 12 become (−120, 10, 100, 30);
                        // a field 5 wide would get height 12.
                        float left = bounds.X;
                        bounds.X = -(bounds.Y + bounds.Height);
                        bounds.Y = left;
                        float height = bounds.Height;
                        bounds.Height = bounds.Width > font.MeasureHeight() ? bounds.Width : font.MeasureHeight();
                        bounds.Width = height;
                        canvas.SetLeading(-90f);
                    }
                }
                else if (angle == 270)
                {
                    size = canvas.GetPageSize();
                    canvas.MoveTo(size.Width, 0f);
                    canvas.SetLeading(-270f);
                    size = canvas.GetPageSize();
                    bounds = new RectangleF(bounds.Y, size.Width - (bounds.X + bounds.Width), bounds.Height, bounds.Width);
                }
                else if (angle == 180)
                {
                    size = canvas.GetPageSize();
                    canvas.MoveTo(size.Width, size.Height);
                    canvas.SetLeading(-180f);
                    size = canvas.GetPageSize();
                    bounds = new RectangleF(size.Width - (bounds.X + bounds.Width), size.Height - (bounds.Y + bounds.Height), bounds.Width, bounds.Height);
                }
                // The text is drawn and the state restored inside the pushed state. The method
                // then returns, so the unrotated draw below is skipped.
                canvas.aonl(text, font, state.GetPrevious(), bounds, paragraph);
                canvas.RestoreState(savedState);
                return;
            }
        }
        canvas.aonl(text, font, state.GetPrevious(), bounds, paragraph);
    }

    /// <summary>
    /// Draws a list box. Background and border are drawn once; then each item goes on its own line,
    /// clipped to the field, with a highlight band behind rows whose index appears in
    /// selectedIndexes.
    /// </summary>
    public static void DrawHighlightedRows(PageCanvas canvas, RenderState2 state, ItemStore items, int[] selectedIndexes, MeasuredText font, Paragraph2 paragraph)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609590));
        }
        if (state == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609599));
        }
        if (items == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609572));
        }
        if (font == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609557));
        }
        DrawBackgroundAndBorder(canvas, state);
        // Row spacing is font.GetBaseSize() plus one border width per row. Beveled and Inset start
        // one border width lower and sit four widths in from the left instead of two.
        int count = items.GetCount();
        for (int row = 0; row < count; row++)
        {
            TextPair item = items[row];
            PointF location = PointF.Empty;
            float borderWidth = state.GetDepth();
            float doubleBorder = 2f * borderWidth;
            bool thickBorder = state.GetFont() == BorderStyle2.Inset || state.GetFont() == BorderStyle2.Beveled;
            if (thickBorder)
            {
                location.X = 2f * doubleBorder;
                // Example with border 1 and base size 12: row 2 lies at Y = 3 + 24 = 27 for other
                // styles and 4 + 24 = 28 for Beveled or Inset, with X at 2 or 4.
                location.Y = (row + 2) * borderWidth + font.GetBaseSize() * row;
            }
            else
            {
                location.X = doubleBorder;
                location.Y = (row + 1) * borderWidth + font.GetBaseSize() * row;
            }
            CloneableNode brush = state.GetPrevious();
            RectangleF bounds = state.GetBounds();
            // The text width leaves out two border widths. The clip keeps the full bounds but cuts
            // the bottom by two widths for thick styles and one otherwise, so rows running past
            // the bottom border are cut off.
            float width = bounds.Width - doubleBorder;
            RectangleF clip = bounds;
            if (thickBorder)
            {
                clip.Height -= doubleBorder;
            }
            else
            {
                clip.Height -= borderWidth;
            }
            // The clip is set on every row without pushing the state, so it stays in force on the
            // canvas after the method returns.
            canvas.ClipRectangleWithRule(clip, FillMode2.Winding);
            bool selected = false;
            // selectedIndexes must not be null, since iterating null throws
            // NullReferenceException. Duplicates just set the flag again, and indexes that match
            // no row are ignored.
            foreach (int index in selectedIndexes)
            {
                if (index == row)
                {
                    selected = true;
                }
            }
            if (selected)
            {
                // The highlight starts one border width in, or two for thick styles, which also
                // narrow it by two more widths. It is one measured font height tall at the row's
                // Y.
                float left = bounds.X + borderWidth;
                if (thickBorder)
                {
                    left += borderWidth;
                    width -= doubleBorder;
                }
                // Fixed highlight and text colours replace the state's text brush for this row
                // only. brush is read again from GetPrevious at the top of each iteration.
                brush = new ColorStyle(new DeviceColor(255, 51, 153, 255));
                canvas.FillRectangleSegment(brush, left, location.Y, width, font.MeasureHeight());
                brush = new ColorStyle(new DeviceColor(255, 255, 255, 255));
            }
            // The item's first string is shown when it is present, otherwise the second.
            string itemText = item.GetFirst() != null ? item.GetFirst() : item.GetSecond();
            // The text starts at location.X and its width is the available width minus that X, so
            // on selected thick rows the extra narrowing above applies too.
            RectangleF textBounds = new RectangleF(location.X, location.Y, width - location.X, font.MeasureHeight());
            canvas.aonl(itemText, font, brush, textBounds, paragraph);
        }
    }

    /// <summary>
    /// Passes no font, so DrawButtonFrame sizes the mark from the bounds.
    /// </summary>
    public static void DrawButton(PageCanvas canvas, RenderState2 state, string text, ButtonState buttonState)
    {
        DrawButtonFrame(canvas, state, text, buttonState, null);
    }

    /// <summary>
    /// Draws a square button whose fill and bevel brushes depend on whether buttonState is a
    /// pressed state. For checked states the text is drawn as a ZapfDingbats mark centred in the
    /// bounds. text is required even when unchecked.
    /// </summary>
    public static void DrawButtonFrame(PageCanvas canvas, RenderState2 state, string text, ButtonState buttonState, MeasuredText font)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609562));
        }
        if (state == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609539));
        }
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609144));
        }
        // Unpressed states fill with GetCurrent; pressed states use GetCurrent for Beveled and
        // Underline and GetParent otherwise. Any other ButtonState value gets no fill.
        if (buttonState == ButtonState.Checked || buttonState == ButtonState.Unchecked)
        {
            canvas.FillRectangle(state.GetCurrent(), state.GetBounds());
        }
        else if (buttonState == ButtonState.PressedChecked || buttonState == ButtonState.PressedUnchecked)
        {
            if (state.GetFont() == BorderStyle2.Beveled || state.GetFont() == BorderStyle2.Underline)
            {
                canvas.FillRectangle(state.GetCurrent(), state.GetBounds());
            }
            else
            {
                canvas.FillRectangle(state.GetParent(), state.GetBounds());
            }
        }
        DrawBorder(canvas, state.GetBounds(), state.GetLayout(), state.GetFont(), state.GetDepth());
        BorderStyle2 style = state.GetFont();
        // Pressed bevels swap light and dark: Beveled puts GetParent top-left and white
        // bottom-right, and Inset uses black and white. Unpressed Beveled is white over GetParent,
        // and Inset is gray over silver. Other styles get no bevel.
        if (buttonState == ButtonState.PressedChecked || buttonState == ButtonState.PressedUnchecked)
        {
            if (style == BorderStyle2.Beveled)
            {
                FillTopLeftBevel(canvas, state.GetBounds(), state.GetDepth(), state.GetParent());
                FillBottomRightBevel(canvas, state.GetBounds(), state.GetDepth(), GetWhiteBrush());
            }
            else if (style == BorderStyle2.Inset)
            {
                FillTopLeftBevel(canvas, state.GetBounds(), state.GetDepth(), GetBlackBrush());
                FillBottomRightBevel(canvas, state.GetBounds(), state.GetDepth(), GetWhiteBrush());
            }
        }
        else
        {
            if (style == BorderStyle2.Beveled)
            {
                FillTopLeftBevel(canvas, state.GetBounds(), state.GetDepth(), GetWhiteBrush());
                FillBottomRightBevel(canvas, state.GetBounds(), state.GetDepth(), state.GetParent());
            }
            else if (style == BorderStyle2.Inset)
            {
                FillTopLeftBevel(canvas, state.GetBounds(), state.GetDepth(), GetGrayBrush());
                FillBottomRightBevel(canvas, state.GetBounds(), state.GetDepth(), GetSilverBrush());
            }
        }
        float offsetY = 0f;
        float markSize = 0f;
        if (buttonState == ButtonState.Checked || buttonState == ButtonState.PressedChecked)
        {
            RectangleF bounds = state.GetBounds();
            // Without a font, the margin works out to the border width, doubled for Beveled and
            // Inset. Example: Beveled, depth 1 and bounds 20 by 14 give margin 2, mark size 14 and
            // font size 14 − 4 = 10.
            if (font == null)
            {
                bool thickBorder = state.GetFont() == BorderStyle2.Beveled || state.GetFont() == BorderStyle2.Inset;
                float padding = state.GetDepth();
                if (thickBorder)
                {
                    padding *= 2f;
                }
                float inner = thickBorder ? 2 * state.GetDepth() : state.GetDepth();
                inner = Math.Max(inner, 1f);
                float margin = Math.Min(padding, inner);
                markSize = bounds.Width > bounds.Height ? bounds.Height : bounds.Width;
                float fontSize = markSize - 2f * margin;
                font = new StandardFontMetrics(Standard14Font.ZapfDingbats, fontSize);
                // A field wider than it is tall centres the glyph vertically. offsetY is half the
                // gap between the height and the font's measured height, and the draw rectangle's
                // Y is reduced by it.
                if (bounds.Width > bounds.Height)
                {
                    offsetY = (bounds.Height - font.MeasureHeight()) / 2f;
                }
            }
            else
            {
                // A font from the caller contributes only its base size; the glyphs are always
                // drawn in ZapfDingbats.
                font = new StandardFontMetrics(Standard14Font.ZapfDingbats, font.GetBaseSize());
            }
            // markSize is still zero when a font was given, so the height is used, and a base size
            // larger than that height throws. With the computed font this cannot happen for
            // non-negative margins, since the font size is the mark size minus twice the margin.
            if (markSize == 0f)
            {
                markSize = bounds.Height;
            }
            if (markSize < font.GetBaseSize())
            {
                throw new Exception(StringResolver.Decode(-75609145));
            }
            // The shared centred paragraph places the mark in the full bounds, drawn with the
            // state's GetPrevious brush.
            canvas.aonl(text, font, state.GetPrevious(), new RectangleF(bounds.X, bounds.Y - offsetY, bounds.Width, bounds.Height), GetCenteredParagraph());
        }
    }

    /// <summary>
    /// Draws background, border and bevels only. DrawInnerFrame does the same.
    /// </summary>
    public static void DrawFrame(PageCanvas canvas, RenderState2 state)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609202));
        }
        if (state == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609211));
        }
        DrawBackgroundAndBorder(canvas, state);
    }

    /// <summary>
    /// Uses the same background, rotation and text steps as DrawRotatedString, but only canvas and
    /// state are checked for null.
    /// </summary>
    public static void DrawContentFrame(PageCanvas canvas, RenderState2 state, string text, MeasuredText font, Paragraph2 paragraph)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609200));
        }
        if (state == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609169));
        }
        DrawBackgroundAndBorder(canvas, state);
        RectangleF bounds = state.GetBounds();
        PropertyBag3 properties = null;
        if (canvas.GetDocumentContext() != null)
        {
            if (canvas.GetCurrentTarget() != null && !canvas.GetCurrentTarget().hyn().ContainsKey2(StringResolver.Decode(-75609468)))
            {
                properties = new PropertyBag3();
                properties = (canvas.GetCurrentTarget().hyn().GetValue(StringResolver.Decode(-75609455)) as ValueReference).GetValue() as PropertyBag3;
                if (properties != null)
                {
                    properties.ContainsKey2(StringResolver.Decode(-75609468));
                }
            }
        }
        if (canvas.GetDocumentContext() != null && canvas.GetCurrentTarget().hyo() != RotationAngle.RotateAngle0 || state.GetIndex() > 0)
        {
            RenderContext savedState = canvas.PushState();
            SizeF size;
            if (canvas.GetDocumentContext() != null)
            {
                RotationAngle pageRotation = canvas.GetCurrentTarget().hyo();
                if (pageRotation == RotationAngle.RotateAngle90)
                {
                    size = canvas.GetPageSize();
                    canvas.MoveTo(size.Height, 0f);
                    canvas.SetLeading(90f);
                    size = canvas.GetCurrentTarget().__n2233a72ebfd72adeb1235ea9();
                    bounds = new RectangleF(bounds.Y, size.Height - (bounds.X + bounds.Width), bounds.Height, bounds.Width);
                }
                else if (pageRotation == RotationAngle.RotateAngle180)
                {
                    size = canvas.GetCurrentTarget().__n2233a72ebfd72adeb1235ea9();
                    canvas.MoveTo(size.Width, size.Height);
                    canvas.SetLeading(-180f);
                    size = canvas.GetCurrentTarget().__n2233a72ebfd72adeb1235ea9();
                    bounds = new RectangleF(size.Width - (bounds.X + bounds.Width), size.Height - (bounds.Y + bounds.Height), bounds.Width, bounds.Height);
                }
                else if (pageRotation == RotationAngle.RotateAngle270)
                {
                    size = canvas.GetPageSize();
                    canvas.MoveTo(0f, size.Width);
                    canvas.SetLeading(270f);
                    size = canvas.GetCurrentTarget().__n2233a72ebfd72adeb1235ea9();
                    bounds = new RectangleF(size.Width - (bounds.Y + bounds.Height), bounds.X, bounds.Height, bounds.Width);
                }
            }
            int angle = state.GetIndex();
            if (angle == 90)
            {
                size = canvas.GetPageSize();
                canvas.MoveTo(0f, size.Height);
                canvas.SetLeading(-90f);
                size = canvas.GetPageSize();
                bounds = new RectangleF(size.Height - (bounds.Y + bounds.Height), bounds.X, bounds.Height, bounds.Width);
            }
            else if (angle == 270)
            {
                size = canvas.GetPageSize();
                canvas.MoveTo(size.Width, 0f);
                canvas.SetLeading(-270f);
                size = canvas.GetPageSize();
                bounds = new RectangleF(bounds.Y, size.Width - (bounds.X + bounds.Width), bounds.Height, bounds.Width);
            }
            else if (angle == 180)
            {
                size = canvas.GetCurrentTarget().__n2233a72ebfd72adeb1235ea9();
                canvas.MoveTo(size.Width, size.Height);
                canvas.SetLeading(-180f);
                size = canvas.GetPageSize();
                bounds = new RectangleF(size.Width - (bounds.X + bounds.Width), size.Height - (bounds.Y + bounds.Height), bounds.Width, bounds.Height);
            }
            canvas.aonl(text, font, state.GetPrevious(), bounds, paragraph);
            canvas.RestoreState(savedState);
            return;
        }
        canvas.aonl(text, font, state.GetPrevious(), bounds, paragraph);
    }

    /// <summary>
    /// Compares text with one resolved string. Any other text gets the square DrawButtonFrame look;
    /// a match gets a round button with an arc bevel and a filled dot when checked.
    /// </summary>
    public static void DrawCheckableButton(PageCanvas canvas, RenderState2 state, string text, ButtonState buttonState)
    {
        if (text != StringResolver.Decode(-75685075))
        {
            DrawButtonFrame(canvas, state, text, buttonState, null);
            return;
        }
        // The fill choice matches DrawButtonFrame, but an ellipse fills the bounds.
        if (buttonState == ButtonState.Checked || buttonState == ButtonState.Unchecked)
        {
            canvas.FillEllipse(state.GetCurrent(), state.GetBounds());
        }
        else if (buttonState == ButtonState.PressedChecked || buttonState == ButtonState.PressedUnchecked)
        {
            if (state.GetFont() == BorderStyle2.Beveled || state.GetFont() == BorderStyle2.Underline)
            {
                canvas.FillEllipse(state.GetCurrent(), state.GetBounds());
            }
            else
            {
                canvas.FillEllipse(state.GetParent(), state.GetBounds());
            }
        }
        DrawCircleBorder(canvas, state.GetBounds(), state.GetLayout(), state.GetDepth());
        DrawRadioBevel(canvas, state, buttonState);
        if (buttonState == ButtonState.Checked || buttonState == ButtonState.PressedChecked)
        {
            RectangleF bounds = state.GetBounds();
            float depth = state.GetDepth();
            // The dot is inset by half a border width, moved in by a quarter of its width and
            // halved. Bounds (0, 0, 20, 20) with depth 2 give (1, 1, 18, 18), then (5.5, 5.5, 9,
            // 9). Both shifts and the height cut are based on the width.
            RectangleF dot = new RectangleF(bounds.X + depth / 2f, bounds.Y + depth / 2f, bounds.Width - depth, bounds.Height - depth);
            dot.X = dot.X + dot.Width / 4f;
            dot.Y = dot.Y + dot.Width / 4f;
            dot.Height = dot.Height - dot.Width / 2f;
            dot.Width = dot.Width - dot.Width / 2f;
            canvas.FillEllipse(state.GetPrevious(), dot);
        }
    }

    public static void DrawInnerFrame(PageCanvas canvas, RenderState2 state)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609158));
        }
        if (state == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75609167));
        }
        DrawBackgroundAndBorder(canvas, state);
    }

    /// <summary>
    /// Fills and strokes an ellipse in the given box with the border pen from GetLayout and the
    /// GetCurrent brush.
    /// </summary>
    public static void DrawPatternRect(PageCanvas canvas, RenderState2 state, float x, float y, float width, float height)
    {
        canvas.PaintEllipseSegment(state.GetLayout(), state.GetCurrent(), x, y, width, height);
    }

    /// <summary>
    /// Draws a rectangle in the given box with the same pen and brush.
    /// </summary>
    public static void DrawPatternRectFill(PageCanvas canvas, RenderState2 state, float x, float y, float width, float height)
    {
        canvas.PaintRectangleSegment(state.GetLayout(), state.GetCurrent(), x, y, width, height);
    }

    /// <summary>
    /// Here the background is painted with the GetPrevious brush and the text with GetCurrent, and
    /// the text goes into the caller's bounds, not the state's. A new paragraph with word wrapping
    /// and top alignment is built on every call.
    /// </summary>
    public static void DrawStringInRect(PageCanvas canvas, RenderState2 state, string text, MeasuredText font, RectangleF bounds, bool skipBackground)
    {
        if (!skipBackground)
        {
            RectangleF area = state.GetBounds();
            canvas.PaintRectangleSegment(state.GetLayout(), state.GetPrevious(), area.X, area.Y, area.Width, area.Height);
        }
        Paragraph2 paragraph = new Paragraph2();
        paragraph.icv(WrapMode2.Word);
        paragraph.icv(VerticalAlignment.Top);
        canvas.aonl(text, font, state.GetCurrent(), bounds, paragraph);
    }

    /// <summary>
    /// Nothing is drawn for a null pen, a width of zero or less, or a pen whose colour is empty.
    /// Underline draws one line half a width above the bottom edge. Other styles stroke a rectangle
    /// inset by half the width so the stroke stays inside: (0, 0, 100, 20) with width 2 is stroked
    /// at (1, 1, 98, 18).
    /// </summary>
    private static void DrawBorder(PageCanvas canvas, RectangleF bounds, Pen2 pen, BorderStyle2 style, int width)
    {
        if (pen != null && width > 0)
        {
            if (!pen.Color().IsEmpty())
            {
                if (style == BorderStyle2.Underline)
                {
                    canvas.DrawLineSegment(pen, bounds.X, bounds.Y + bounds.Height - width / 2f, bounds.X + bounds.Width, bounds.Y + bounds.Height - width / 2f);
                    return;
                }
                RectangleF rect = new RectangleF(bounds.X + width / 2f, bounds.Y + width / 2f, bounds.Width - width, bounds.Height - width);
                canvas.StrokeRectangle(pen, rect);
            }
        }
    }

    /// <summary>
    /// Uses the same half-width inset as DrawBorder; only an empty rectangle skips the stroke.
    /// </summary>
    private static void DrawCircleBorder(PageCanvas canvas, RectangleF bounds, Pen2 pen, int width)
    {
        RectangleF rect = bounds;
        if (rect != RectangleF.Empty)
        {
            rect = new RectangleF(bounds.X + width / 2f, bounds.Y + width / 2f, bounds.Width - width, bounds.Height - width);
            canvas.StrokeEllipse(pen, rect);
        }
    }

    /// <summary>
    /// The unpressed look shared by most entry points: a GetCurrent fill, the border, then a white
    /// top-left and GetParent bottom-right bevel for Beveled, or gray over silver for Inset. The
    /// bevels lie between one and two border widths in from the edge.
    /// </summary>
    private static void DrawBackgroundAndBorder(PageCanvas canvas, RenderState2 state)
    {
        canvas.FillRectangle(state.GetCurrent(), state.GetBounds());
        DrawBorder(canvas, state.GetBounds(), state.GetLayout(), state.GetFont(), state.GetDepth());
        BorderStyle2 style = state.GetFont();
        if (style == BorderStyle2.Beveled)
        {
            FillTopLeftBevel(canvas, state.GetBounds(), state.GetDepth(), GetWhiteBrush());
            FillBottomRightBevel(canvas, state.GetBounds(), state.GetDepth(), state.GetParent());
        }
        else if (style == BorderStyle2.Inset)
        {
            FillTopLeftBevel(canvas, state.GetBounds(), state.GetDepth(), GetGrayBrush());
            FillBottomRightBevel(canvas, state.GetBounds(), state.GetDepth(), GetSilverBrush());
        }
    }

    /// <summary>
    /// Fills a six-point polygon covering the left and top strips between one and two border widths
    /// in, with diagonal mitres at the bottom-left and top-right corners. Width 0 makes every point
    /// fall on the outer edge, so the polygon has no area.
    /// </summary>
    private static void FillTopLeftBevel(PageCanvas canvas, RectangleF bounds, int width, CloneableNode brush)
    {
        BezierPath path = new BezierPath();
        PointF[] points = new PointF[6];
        points[0] = new PointF(bounds.X + width, bounds.Y + width);
        points[1] = new PointF(bounds.X + width, bounds.Bottom - width);
        points[2] = new PointF(bounds.X + 2 * width, bounds.Bottom - 2 * width);
        points[3] = new PointF(bounds.X + 2 * width, bounds.Y + 2 * width);
        points[4] = new PointF(bounds.Right - 2 * width, bounds.Y + 2 * width);
        points[5] = new PointF(bounds.Right - width, bounds.Y + width);
        path.AddPolygon(points);
        canvas.FillPath(brush, path);
    }

    /// <summary>
    /// Mirrors FillTopLeftBevel for the bottom and right strips. The two polygons meet along the
    /// mitres at the bottom-left and top-right corners.
    /// </summary>
    private static void FillBottomRightBevel(PageCanvas canvas, RectangleF bounds, int width, CloneableNode brush)
    {
        BezierPath path = new BezierPath();
        PointF[] points = new PointF[6];
        points[0] = new PointF(bounds.X + width, bounds.Bottom - width);
        points[1] = new PointF(bounds.X + 2 * width, bounds.Bottom - 2 * width);
        points[2] = new PointF(bounds.Right - 2 * width, bounds.Bottom - 2 * width);
        points[3] = new PointF(bounds.Right - 2 * width, bounds.Y + 2 * width);
        points[4] = new PointF(bounds.X + bounds.Width - width, bounds.Y + width);
        points[5] = new PointF(bounds.Right - width, bounds.Bottom - width);
        path.AddPolygon(points);
        canvas.FillPath(brush, path);
    }

    /// <summary>
    /// Draws the round bevel as two 180-degree arcs on the bounds shrunk by 1.5 border widths per
    /// side. They start at 135 and −45 degrees, so they split the circle along a diagonal. Only
    /// Beveled and Inset with one of the four button states produce pens; otherwise no arcs are
    /// drawn.
    /// </summary>
    private static void DrawRadioBevel(PageCanvas canvas, RenderState2 state, ButtonState buttonState)
    {
        float width = state.GetDepth();
        RectangleF bounds = state.GetBounds();
        bounds.Inflate(-1.5f * width, -1.5f * width);
        Pen2 topLeftPen = null;
        Pen2 bottomRightPen = null;
        // The shadow colour comes from casting GetParent to ColorStyle, so a brush of another type
        // throws InvalidCastException even for styles that never use the colour.
        DeviceColor shadowColor = ((ColorStyle)state.GetParent()).GetColor();
        BorderStyle2 style = state.GetFont();
        if (style == BorderStyle2.Beveled)
        {
            if (buttonState == ButtonState.Checked || buttonState == ButtonState.Unchecked)
            {
                // Unpressed Beveled puts white on the top-left arc and the shadow colour on the
                // bottom-right; pressed swaps them.
                topLeftPen = GetPen(new DeviceColor(255, 255, 255), width);
                bottomRightPen = GetPen(shadowColor, width);
            }
            else if (buttonState == ButtonState.PressedChecked || buttonState == ButtonState.PressedUnchecked)
            {
                topLeftPen = GetPen(shadowColor, width);
                bottomRightPen = GetPen(new DeviceColor(255, 255, 255), width);
            }
        }
        else if (style == BorderStyle2.Inset)
        {
            if (buttonState == ButtonState.Checked || buttonState == ButtonState.Unchecked)
            {
                // Inset uses two fixed colours when unpressed and one colour for both arcs when
                // pressed.
                topLeftPen = GetPen(new DeviceColor(255, 128, 128, 128), width);
                bottomRightPen = GetPen(new DeviceColor(255, 192, 192, 192), width);
            }
            else if (buttonState == ButtonState.PressedChecked || buttonState == ButtonState.PressedUnchecked)
            {
                topLeftPen = GetPen(new DeviceColor(0, 0, 0), width);
                bottomRightPen = GetPen(new DeviceColor(0, 0, 0), width);
            }
        }
        if (topLeftPen != null && bottomRightPen != null)
        {
            canvas.StrokeArc(topLeftPen, bounds, 135f, 180f);
            canvas.StrokeArc(bottomRightPen, bounds, -45f, 180f);
        }
    }

    /// <summary>
    /// Returns the shared pen for a colour and width, creating and caching it on first request.
    /// Callers share the instance, so they must not change it. Requests whose colour and width
    /// format to the same key reuse one pen.
    /// </summary>
    private static Pen2 GetPen(DeviceColor color, float width)
    {
        lock (penCache)
        {
            string key = string.Format(StringResolver.Decode(-75609268), color, width);
            Pen2 pen = penCache.ContainsKey(key) ? penCache[key] : null;
            if (pen == null)
            {
                pen = new Pen2(color, width);
                penCache[key] = pen;
            }
            return pen;
        }
    }
}
