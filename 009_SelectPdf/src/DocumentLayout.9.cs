/*
 * Draws a text line or glyph run into a rectangle on the current page and records on the context
 * where it landed. RenderPage validates input, opens an optional clip, moves and rounds the box,
 * paints border and image, then hands off to RenderLine, which offsets by the font's line spacing
 * and draws the text runs. It then stores the drawn bounds and the page's index in the page tree,
 * and always closes the clip and calls Emit.
 */
using System;
using System.Drawing;

internal sealed partial class DocumentLayout : IGraphicsContext, ITextRenderer2
{
    public string RenderPage(RectangleF bounds, string text, ushort[] glyphs, bool useGlyphs, Font2 font, RenderContext2 context, RectangleF clip, bool skipLineSpacing)
    {
        // Outputs are reset first, so a call that throws later leaves empty drawn bounds and page
        // index -1 instead of values from an earlier call.
        if (context != null)
        {
            context.SetDrawnBounds(RectangleF.Empty);
            context.SetPageIndex(-1);
        }
        // Text is required only in text mode and glyphs only in glyph mode; the unused one may be
        // null.
        if (!useGlyphs && text == null)
        {
            throw new Exception(StringResolver.Decode(-75894697));
        }
        if (useGlyphs && glyphs == null)
        {
            throw new Exception(StringResolver.Decode(-75894671));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        DrawingHelpers.ValidateFont(font, true);
        // The same test is repeated in the finally block, so a clip opened here is closed even if
        // drawing throws.
        if (this.ContainsOrHasElement(clip, context))
        {
            this.ClipToRectangle(context, clip);
        }
        string result = string.Empty;
        try
        {
            // When DrawDot returns true, the box keeps its size but moves to the page point for
            // minus twice the left margin.
            if (this.DrawDot(bounds.X, bounds.Y, true, context))
            {
                PointF pt = this.TransformToPagePoint(-2f * this.LeftMargin(), 0f);
                bounds.Location = pt;
            }
            // The unrounded box is kept because the border is painted from it, while the image and
            // text use the rounded box.
            RectangleF rectangleF = bounds;
            this.RenderBox(clip, context);
            bounds = this.RoundRectangle(bounds);
            if (context != null)
            {
                RectangleF rectangleF2 = rectangleF;
                if (!context.GetBorder().IsEmpty())
                {
                    context.SetBorderOffset(0f);
                    this.PaintClippedRegion(rectangleF2, context);
                }
            }
            this.PaintImage(context, bounds);
            result = this.RenderLine(bounds.X, bounds.Y, bounds.Width, bounds.Height, text, glyphs, useGlyphs, font, context, skipLineSpacing);
            if (context != null)
            {
                // Height is capped by GetScaleFactor at the box top, e.g. box height 50 with
                // factor 30 records 30.
                context.SetDrawnBounds(new RectangleF(bounds.X, bounds.Y, bounds.Width, Math.Min(bounds.Height, this.GetScaleFactor(bounds.Y))));
            }
            // The page index is set only when Host is a PdfPage2; otherwise it stays at the -1 set
            // on entry.
            PdfPage2 page = this.Host() as PdfPage2;
            if (page != null && context != null)
            {
                context.SetPageIndex(this.aswd.GetPageTree().IndexOf(page));
            }
        }
        finally
        {
            if (this.ContainsOrHasElement(clip, context))
            {
                this.EndClipIfNeeded(context);
            }
            this.Emit();
        }
        return result;
    }

    /// <summary>
    /// Moves y down by the font's line spacing unless skipLineSpacing is set, e.g. y 100 with
    /// spacing 12 draws at 112 before the page transform, and always returns an empty string.
    /// </summary>
    private string RenderLine(float x, float y, float width, float height, string text, ushort[] glyphs, bool useGlyphs, Font2 font, RenderContext2 context, bool skipLineSpacing)
    {
        if (!useGlyphs && text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (useGlyphs && glyphs == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        TextMetricsProxy metrics = font as TextMetricsProxy;
        float y2;
        if (skipLineSpacing)
        {
            y2 = 0f;
        }
        else
        {
            y2 = metrics.GetLineSpacing();
        }
        PointF pt = this.TransformToPagePoint(x, y + y2);
        this.DrawTextRuns(pt.X, pt.Y, text, glyphs, useGlyphs, font, context, false);
        return string.Empty;
    }

    /// <summary>
    /// Returns the styled area's height plus how far its top lies below the box top, plus one, e.g.
    /// area Y 20, height 40, box Y 15 gives 40 + 5 + 1 = 46.
    /// </summary>
    private float MeasureHeight(LayoutBox2 box)
    {
        RectangleF area = box.GetStyle().GetArea();
        float height = area.Height;
        float top = box.GetStyle().GetArea().Y;
        RectangleF bounds = box.GetBounds();
        return height + (top - bounds.Y) + 1f;
    }

    /// <summary>
    /// The constructor sets depth, scale, offset and the two flags, while IsDirty, Start and End
    /// begin at false and zero; each instance gets its own Layout and Brush collections.
    /// </summary>
    private sealed class ColumnSlot
    {
        public ColumnSlot(int depth, double scale, double offset, bool isVisible, bool isLoaded)
        {
            this.Depth = depth;
            this.Scale = scale;
            this.Offset = offset;
            this.IsVisible = isVisible;
            this.IsLoaded = isLoaded;
        }

        public ItemList2 Layout = new ItemList2();

        public ItemCollection5 Brush = new ItemCollection5();

        public int Depth;

        public double Scale;

        public double Offset;

        public bool IsVisible;

        public bool IsLoaded;

        public bool IsDirty;

        public double Start;

        public double End;
    }

    private sealed class PageKey
    {
        /// <summary>
        /// A null name throws; the index is accepted as given.
        /// </summary>
        public PageKey(string name, int index)
        {
            if (name == null)
            {
                throw new Exception(StringResolver.Decode(-75901179));
            }
            this.pageName = name;
            this.pageIndex = index;
        }

        private string pageName;

        private int pageIndex;
    }
}
