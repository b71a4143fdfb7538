/*
 * Places image pairs, outlines four-point shapes, measures text and tests positions against the
 * page's available height. The image methods run one sequence. They make sure both encoders have a
 * color space name and attach the mask encoder to the main one. Then they optionally write both to
 * aswd, write a translate-and-scale matrix, emit, and record the source on the current frame. Quad
 * overloads all end in DrawCurve, which must open and close its clip under the same test. Text
 * measurement combines MeasureWrappedLines (line count), GetLineWidth (per-line height) and
 * GetBlockHeight (lines plus brush margins), with values moving between points and output units
 * through ConvertToPoints and ConvertFromPoints.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

internal sealed partial class DocumentLayout : IGraphicsContext, ITextRenderer2
{
    /// <summary>
    /// Checks both images, then delegates to DrawImagePair with RectangleF.Empty as the clip
    /// rectangle, so its result is whatever DrawImagePair returns, including null.
    /// </summary>
    public ImageSource DrawBitmapPairSizedStyled(PointF a, SizeF c, ImageSource e, ImageSource i, RenderContext2 p)
    {
        bool flag = e == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        bool flag2 = i == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        ImageSource result = this.DrawImagePair(a, c, e, i, p, RectangleF.Empty);
        return result;
    }

    /// <summary>
    /// The method clips to s, places image e at a with size c, and uses i as its mask. It returns
    /// the main encoder, or null when PaintImage reports that it handled the drawing.
    /// </summary>
    public ImageSource DrawImagePair(PointF a, SizeF c, ImageSource e, ImageSource i, RenderContext2 p, RectangleF s)
    {
        bool flag = e == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        bool flag2 = i == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        // When PaintImage returns true, nothing below runs: no encoder is configured, nothing is
        // emitted and the frame is not updated.
        bool flag3 = this.PaintImage(a, c, e, i, p, s);
        if (flag3)
        {
            return null;
        }
        // Both images must be SourceWrapper instances; with any other ImageSource the casts give
        // null and the next two calls throw.
        SourceWrapper source = e as SourceWrapper;
        SourceWrapper maskSource = i as SourceWrapper;
        FrameImageEncoder encoder = source.GetInnerVp();
        FrameImageEncoder maskEncoder = maskSource.GetInnerVp();
        encoder.SetHasFrameDimension(false);
        maskEncoder.SetHasFrameDimension(false);
        // An encoder without a color space name is replaced by the image factory's normalized
        // copy. The source reference changes, so the encoder must be fetched again below.
        bool flag5 = encoder.GetColorSpaceName() == null;
        if (flag5)
        {
            SourceWrapper converted = this.aswd.GetImageFactory().Normalize(source) as SourceWrapper;
            source = converted;
        }
        bool flag6 = maskEncoder.GetColorSpaceName() == null;
        if (flag6)
        {
            SourceWrapper convertedMask = this.aswd.GetImageFactory().Normalize(maskSource) as SourceWrapper;
            maskSource = convertedMask;
        }
        // Re-reads both inner encoders after any normalization; using the ones fetched earlier
        // would configure and attach encoders of the replaced sources.
        encoder = source.GetInnerVp();
        a = RoundPoint(a);
        c = this.RoundSize(c);
        maskEncoder = maskSource.GetInnerVp();
        // Attaches the mask encoder to the main encoder under this ObjectUri key, so the mask
        // travels with the image rather than being referenced separately here.
        ObjectUri xmlObjectLink = new ObjectUri(StringResolver.Decode(-75601721));
        encoder.AddItem(xmlObjectLink, new WrappedSource(maskEncoder));
        encoder.SetBitDepth(encoder.GetPixelFormat());
        bool flag7 = p != null;
        if (flag7)
        {
            // The color mode comes from the style only when one is given; otherwise the encoder
            // keeps its own.
            encoder.SetColorMode(p.GetColorMode());
        }
        // The mask keeps the bit depth of its own pixel format, is marked compressed and is always
        // forced to grayscale, whatever the style says.
        maskEncoder.SetBitDepth(maskEncoder.GetPixelFormat());
        maskEncoder.SetIsCompressed(true);
        maskEncoder.SetColorMode(ColorMode2.GrayScale);
        // Both encoders are written to aswd at once when the style asks for immediate embedding,
        // or when anti-aliasing and clipping are both active; otherwise no write happens in this
        // method.
        bool flag9 = (p != null && p.EmbedImmediately()) || (this.GetAntiAlias() && this.IsClipped());
        if (flag9)
        {
            encoder.Write(this.aswd);
            maskEncoder.Write(this.aswd);
        }
        // From here on p is never null: a fresh default pen from GetTransform stands in, so
        // ClipToRectangle and EndClipIfNeeded always get a style.
        p = ((p == null) ? this.GetTransform() : p);
        this.ClipToRectangle(p, s);
        // A zero or negative width or height falls back to the pixel size of the caller's image e,
        // not the normalized source, converted from pixels to points. Each axis is checked
        // separately.
        bool flag10 = c.Width <= 0f;
        if (flag10)
        {
            c.Width = DrawingHelpers.ConvertUnits((float)e.GetWidth(), MeasureUnit.Pixel, MeasureUnit.Point);
        }
        bool flag11 = c.Height <= 0f;
        if (flag11)
        {
            c.Height = DrawingHelpers.ConvertUnits((float)e.GetHeight(), MeasureUnit.Pixel, MeasureUnit.Point);
        }
        // The placement matrix translates to (x, y − height) and scales a unit square to the size.
        // For example, a transformed point (100, 500) with size 200×50 gives translate (100, 450)
        // and scale (200, 50).
        a = TransformPoint(a);
        a.Y -= c.Height;
        Transform2D location = new Transform2D();
        location.Translate(a.X, a.Y);
        location.Scale(c.Width, c.Height);
        // The matrix must be written before the image name so the name is drawn under that
        // transform; the clip opened above is closed only after both.
        WriteNameOperator(location);
        this.WriteStringLiteral(encoder.GetColorSpaceName());
        this.EndClipIfNeeded(p);
        this.Emit();
        // Records the possibly normalized source, not the caller's ImageSource, in the current
        // frame's margins collection.
        this.currentFrame.GetMargins().Add(source);
        return encoder;
    }

    /// <summary>
    /// Clones both Images before wrapping them, so the ImageSources are built from copies and the
    /// caller's instances are not handed on. The call then delegates with the same clip rectangle
    /// and flag.
    /// </summary>
    public ImageSource DrawImagePairSizedStyledClippedFlag(PointF a, SizeF c, Image e, Image i, RenderContext2 p, RectangleF s, bool x)
    {
        bool flag = e == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        bool flag2 = i == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        Image background = e.Clone() as Image;
        Image document = i.Clone() as Image;
        ImageSource bGraphic = ImageSourceFactory.FromImage(background);
        ImageSource iGraphic = ImageSourceFactory.FromImage(document);
        ImageSource result = this.DrawBitmapPairSizedStyledClippedFlag(a, c, bGraphic, iGraphic, p, s, x);
        return result;
    }

    /// <summary>
    /// Follows the same sequence as DrawImagePair but has no PaintImage shortcut, so it always
    /// emits. It attaches the mask under a different ObjectUri key and configures the mask as a
    /// one-bit image whose palette inversion is chosen by x.
    /// </summary>
    public ImageSource DrawBitmapPairSizedStyledClippedFlag(PointF a, SizeF c, ImageSource e, ImageSource i, RenderContext2 p, RectangleF s, bool x)
    {
        bool flag = e == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        bool flag2 = i == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75894466));
        }
        SourceWrapper source = e as SourceWrapper;
        SourceWrapper maskSource = i as SourceWrapper;
        FrameImageEncoder encoder = source.GetInnerVp();
        FrameImageEncoder maskEncoder = maskSource.GetInnerVp();
        encoder.SetHasFrameDimension(false);
        maskEncoder.SetHasFrameDimension(false);
        bool flag3 = encoder.GetColorSpaceName() == null;
        if (flag3)
        {
            SourceWrapper converted = this.aswd.GetImageFactory().Normalize(source) as SourceWrapper;
            source = converted;
        }
        bool flag4 = maskEncoder.GetColorSpaceName() == null;
        if (flag4)
        {
            SourceWrapper convertedMask = this.aswd.GetImageFactory().Normalize(maskSource) as SourceWrapper;
            maskSource = convertedMask;
        }
        encoder = source.GetInnerVp();
        a = RoundPoint(a);
        c = this.RoundSize(c);
        maskEncoder = maskSource.GetInnerVp();
        ObjectUri xmlObjectLink = new ObjectUri(StringResolver.Decode(-75621415));
        encoder.AddItem(xmlObjectLink, new WrappedSource(maskEncoder));
        encoder.SetBitDepth(encoder.GetPixelFormat());
        bool flag5 = p != null;
        if (flag5)
        {
            encoder.SetColorMode(p.GetColorMode());
        }
        // Unlike DrawImagePair, the mask bit depth is fixed at 1 and not compressed here. Channel
        // swapping is always on, and x alone decides SetInvertPalette.
        maskEncoder.SetBitDepth(1);
        maskEncoder.SetSwapChannels(true);
        maskEncoder.SetInvertPalette(x);
        maskEncoder.SetColorMode(ColorMode2.GrayScale);
        bool flag6 = (p != null && p.EmbedImmediately()) || (this.GetAntiAlias() && this.IsClipped());
        if (flag6)
        {
            encoder.Write(this.aswd);
            maskEncoder.Write(this.aswd);
        }
        p = ((p == null) ? this.GetTransform() : p);
        this.ClipToRectangle(p, s);
        bool flag7 = c.Width <= 0f;
        if (flag7)
        {
            c.Width = DrawingHelpers.ConvertUnits((float)e.GetWidth(), MeasureUnit.Pixel, MeasureUnit.Point);
        }
        bool flag8 = c.Height <= 0f;
        if (flag8)
        {
            c.Height = DrawingHelpers.ConvertUnits((float)e.GetHeight(), MeasureUnit.Pixel, MeasureUnit.Point);
        }
        a = TransformPoint(a);
        a.Y -= c.Height;
        Transform2D location = new Transform2D();
        location.Translate(a.X, a.Y);
        location.Scale(c.Width, c.Height);
        WriteNameOperator(location);
        this.WriteStringLiteral(encoder.GetColorSpaceName());
        this.EndClipIfNeeded(p);
        this.Emit();
        this.currentFrame.GetMargins().Add(source);
        return encoder;
    }

    /// <summary>
    /// Forwards the four points to DrawCurve with no style and an empty clip rectangle.
    /// </summary>
    public void DrawQuadPoints(PointF a, PointF c, PointF e, PointF i)
    {
        this.DrawCurve(a, c, e, i, null, RectangleF.Empty);
    }

    public void DrawQuadPointsStyled(PointF a, PointF c, PointF e, PointF i, RenderContext2 p)
    {
        this.DrawCurve(a, c, e, i, p, RectangleF.Empty);
    }

    /// <summary>
    /// Draws the outline through four points, optionally styled by p and clipped by s. When
    /// PaintQuadClipped reports true, nothing else is written.
    /// </summary>
    public void DrawCurve(PointF a, PointF c, PointF e, PointF i, RenderContext2 p, RectangleF s)
    {
        bool flag = this.PaintQuadClipped(a, c, e, i, p, s);
        bool flag2 = flag;
        if (!flag2)
        {
            // The clip is opened only when ContainsOrHasElement is true. The same test with the
            // same s and p closes it below, so the two calls must stay paired or the output is
            // left unbalanced.
            bool flag3 = this.ContainsOrHasElement(s, p);
            if (flag3)
            {
                this.ClipToRectangle(p, s);
                bool flag4 = p != null;
                if (flag4)
                {
                    // The style's matrix and box edges are written only inside the clip branch and
                    // only when a style exists.
                    this.WriteNameToken(p.GetMatrix());
                    this.DrawBoxEdges(p, s);
                }
            }
            // Points are rounded in input space first and then transformed; swapping the two steps
            // would round already transformed coordinates.
            a = RoundPoint(a);
            c = RoundPoint(c);
            e = RoundPoint(e);
            i = RoundPoint(i);
            a = TransformPoint(a);
            c = TransformPoint(c);
            e = TransformPoint(e);
            i = TransformPoint(i);
            // WriteCellBounds and WriteCellBoundsPath bracket the path that DrawQuad writes, so
            // anything they set for p applies only to this quad.
            this.WriteCellBounds(p);
            this.DrawQuad(a, c, e, i, p);
            this.WriteCellBoundsPath(p);
            bool flag5 = this.ContainsOrHasElement(s, p);
            if (flag5)
            {
                this.EndClipIfNeeded(p);
            }
            // Emit runs whether or not a clip was opened, once the shortcut has not taken over.
            this.Emit();
        }
    }

    /// <summary>
    /// The eight floats form points in pairs: (a, c), (e, i), (p, s) and (x, y), in the same order
    /// as DrawCurve's point arguments.
    /// </summary>
    public void DrawQuad(float a, float c, float e, float i, float p, float s, float x, float y)
    {
        PointF a2 = new PointF(a, c);
        PointF c2 = new PointF(e, i);
        PointF e2 = new PointF(p, s);
        PointF i2 = new PointF(x, y);
        this.DrawCurve(a2, c2, e2, i2, null, RectangleF.Empty);
    }

    public void DrawQuadStyled(float a, float c, float e, float i, float p, float s, float x, float y, RenderContext2 r)
    {
        PointF a2 = new PointF(a, c);
        PointF c2 = new PointF(e, i);
        PointF e2 = new PointF(p, s);
        PointF i2 = new PointF(x, y);
        this.DrawCurve(a2, c2, e2, i2, r, RectangleF.Empty);
    }

    public void DrawQuadStyledClipped(float a, float c, float e, float i, float p, float s, float x, float y, RenderContext2 r, RectangleF st)
    {
        PointF a2 = new PointF(a, c);
        PointF c2 = new PointF(e, i);
        PointF e2 = new PointF(p, s);
        PointF i2 = new PointF(x, y);
        this.DrawCurve(a2, c2, e2, i2, r, st);
    }

    /// <summary>
    /// Returns how many pages the wrapped text needs and the height of its last page. The first
    /// page holds only the lines that fit below offset a; every later page holds a full view
    /// height.
    /// </summary>
    public RankedItem FillStringStyled(float a, float c, string e, Font2 i, RenderContext2 p)
    {
        bool flag = e == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894697));
        }
        bool flag2 = i == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        // Offset a is converted to points before it is subtracted from the available height, so
        // the first page's space is also in points.
        a = this.ConvertToPoints(a);
        float height = this.SubtractLength(this.AvailableHeight(), a);
        int textSize = this.GetCharWidthStyled(c, e, i, p);
        int topPartOfTextHeight = this.GetCharWidthScaled(height, i, p);
        int itemSize = this.GetCharWidthScaled(this.ViewHeight(), i, p);
        // Worked example: 95 lines, 10 fitting on the first page and 40 per full page. 95 > 10
        // gives 2 pages and 85 left; 85 > 40 gives 3 and 45; 45 > 40 gives 4 and 5. The result is
        // 4 pages and the block height of 5 lines.
        int pageCount = 1;
        bool flag3 = textSize > topPartOfTextHeight;
        if (flag3)
        {
            pageCount++;
            textSize -= topPartOfTextHeight;
        }
        while (textSize > itemSize)
        {
            pageCount++;
            textSize -= itemSize;
        }
        // The remaining line count, which the loop leaves at or below one full page, is turned
        // into a height with margins by GetBlockHeight.
        float textFilled = this.GetBlockHeight(textSize, i, p);
        return new RankedItem(pageCount, textFilled);
    }

    public RankedItem FillString(float a, float c, string e, Font2 i)
    {
        bool flag = e == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894697));
        }
        bool flag2 = i == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        RankedItem result = this.FillStringStyled(a, c, e, i, null);
        return result;
    }

    /// <summary>
    /// Returns the number of lines the text wraps into at width a. MeasureWrappedLines also reports
    /// a width, which is discarded.
    /// </summary>
    public int GetCharWidthStyled(float a, string c, Font2 e, RenderContext2 i)
    {
        bool flag = c == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894697));
        }
        bool flag2 = e == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        float f;
        int result = this.MeasureWrappedLines(a, c, e, i, out f);
        return result;
    }

    /// <summary>
    /// Only the text is checked here; the font check happens in GetCharWidthStyled.
    /// </summary>
    public int GetCharWidth(float a, string c, Font2 e)
    {
        bool flag = c == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75665529));
        }
        int result = this.GetCharWidthStyled(a, c, e, null);
        return result;
    }

    /// <summary>
    /// Counts how many lines of height GetLineWidth are needed to cover the value MeasureWidth
    /// returns for a, rounding up. If that value is 100 and a line is 12, the result is ceil(8.33)
    /// = 9.
    /// </summary>
    public int GetCharWidthScaled(float a, Font2 c, RenderContext2 e)
    {
        bool flag2 = c == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        double spacesPerPage = (double)this.GetLineWidth(c, e);
        float fullTextHeight = MeasureWidth(a, c, e);
        return (int)Math.Ceiling(fullTextHeight / spacesPerPage);
    }

    /// <summary>
    /// Same division as GetCharWidthScaled but rounds down, so it counts only complete lines. With
    /// 100 and 12 this gives 8.
    /// </summary>
    public int GetFullPageCount(float a, Font2 c, RenderContext2 e)
    {
        bool flag = e == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75895086));
        }
        bool flag2 = c == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        double spacesPerPage = (double)this.GetLineWidth(c, e);
        float fullTextHeight = MeasureWidth(a, c, e);
        return (int)Math.Floor(fullTextHeight / spacesPerPage);
    }

    public int GetCharWidthScaledBase(float a, Font2 c)
    {
        bool flag = c == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        int result = this.GetCharWidthScaled(a, c, null);
        return result;
    }

    /// <summary>
    /// Height of a block of a lines: a times the line height, plus the pen margins' Bottom and Left
    /// and the fill margins' Left and Bottom, all in points. For example, 3 lines of 12 with
    /// margins 2, 2, 1 and 1 give 42 points before ConvertFromPoints.
    /// </summary>
    public float GetBlockHeight(int a, Font2 c, RenderContext2 e)
    {
        bool flag = c == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        Margins2 inputMargins = this.GetPenBrush(e);
        Margins2 outputMargins = this.GetFillBrush(e);
        float lineHeight = this.GetLineWidth(c, e);
        float fullHeight = (float)a * lineHeight + (this.ConvertToPoints(inputMargins.Bottom()) + this.ConvertToPoints(inputMargins.Left()) + this.ConvertToPoints(outputMargins.Left()) + this.ConvertToPoints(outputMargins.Bottom()));
        float result = ConvertFromPoints(fullHeight);
        return result;
    }

    public float GetBlockHeightDefault(int a, Font2 c)
    {
        bool flag = c == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        float result = this.GetBlockHeight(a, c, null);
        return result;
    }

    public float GetScaleFactor(float a)
    {
        float result = this.GetScaleFactorStyled(a, null);
        return result;
    }

    /// <summary>
    /// Space left below offset a: available height minus a, minus the pen's Bottom and Left
    /// margins, minus half the sum of the fill's Left and Bottom margins. The halving applies only
    /// to the fill margins, and the result is converted back from points.
    /// </summary>
    public float GetScaleFactorStyled(float a, RenderContext2 c)
    {
        Margins2 inputMargins = this.GetPenBrush(c);
        Margins2 outputMargins = this.GetFillBrush(c);
        a = this.ConvertToPoints(a);
        float emptySpace = this.AvailableHeight() - a - (this.ConvertToPoints(inputMargins.Bottom()) + this.ConvertToPoints(inputMargins.Left())) - (this.ConvertToPoints(outputMargins.Left()) + this.ConvertToPoints(outputMargins.Bottom())) / 2f;
        return ConvertFromPoints(emptySpace);
    }

    public int MeasureRegion(RectangleF a, string c, Font2 e, RenderContext2 i)
    {
        return 0;
    }

    public SizeF MeasureStringAs(string a, Font2 c)
    {
        SizeF result = this.MeasureStringStyled(a, c, null);
        return result;
    }

    /// <summary>
    /// Width is the widest line plus margins and twice the cap height, converted from points.
    /// Height is the block height for the line count of the whole text wrapped at the widest
    /// measured width.
    /// </summary>
    public SizeF MeasureStringStyled(string a, Font2 c, RenderContext2 e)
    {
        bool flag = a == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894697));
        }
        bool flag2 = c == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        SizeF stringSize = SizeF.Empty;
        // Splits on the characters of the decoded separator string; empty pieces are skipped in
        // the loop and do not affect the width.
        string[] lines = a.Split(StringResolver.Decode(-75751888).ToCharArray());
        float maxSize = 0f;
        float width = 0f;
        // The font must be a TextMetricsProxy; with any other Font2 the cast gives null and the
        // first measurement throws.
        TextMetricsProxy font = c as TextMetricsProxy;
        int j = 0;
        int linesCount = lines.Length;
        while (j < linesCount)
        {
            string line = lines[j];
            bool flag3 = line != null && line.Length > 0;
            if (flag3)
            {
                float widthLine = font.MeasureText(line);
                // The cap height is removed twice from each line's measured width before
                // MeasureTextWidth. It is added back once to the final width, after the margins.
                widthLine -= 2f * font.GetCapHeight();
                float lineSize = this.MeasureTextWidth(line, widthLine, c, e);
                maxSize = Math.Max(maxSize, lineSize);
                // This running value, not the final width, is the wrap width passed to
                // GetCharWidthStyled for the height.
                width = Math.Max(maxSize, widthLine);
            }
            j++;
        }
        Margins2 inputMargins = this.GetPenBrush(e);
        Margins2 outputMargins = this.GetFillBrush(e);
        bool flag4 = e != null;
        if (flag4)
        {
            // With UseFullMargins, all four horizontal margin parts are added in full; otherwise
            // the fill brush's Right and Top count half. Without a style, no margins are added to
            // the width.
            bool flag5 = e.UseFullMargins();
            if (flag5)
            {
                maxSize += this.ConvertToPoints(inputMargins.Top()) + this.ConvertToPoints(inputMargins.Right()) + this.ConvertToPoints(outputMargins.Top()) + this.ConvertToPoints(outputMargins.Right());
            }
            else
            {
                maxSize += this.ConvertToPoints(inputMargins.Top()) + this.ConvertToPoints(inputMargins.Right()) + (float)this.ConvertToPoints(outputMargins.Right()) / 2f + (float)this.ConvertToPoints(outputMargins.Top()) / 2f;
            }
        }
        maxSize += 2f * font.GetCapHeight();
        stringSize.Width = maxSize;
        int itemCount = this.GetCharWidthStyled(width, a, c, e);
        stringSize.Height = this.GetBlockHeight(itemCount, c, e);
        stringSize.Width = ConvertFromPoints(stringSize.Width);
        return stringSize;
    }

    /// <summary>
    /// Measures a single unwrapped line. Flag e chooses the glyph array c over the string a, and
    /// only the input that e selects must be non-null. Height is always one line's block height.
    /// </summary>
    public SizeF MeasureGlyphRun(string a, ushort[] c, bool e, Font2 i, RenderContext2 p)
    {
        bool flag = !e && a == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894697));
        }
        bool flag2 = e && c == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75894671));
        }
        bool flag3 = i == null;
        if (flag3)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        SizeF lineSize = SizeF.Empty;
        TextMetricsProxy metrics = i as TextMetricsProxy;
        float result;
        if (!e)
        {
            // MeasureText and MeasureGlyphs return points, so both branches convert before storing
            // the width.
            result = ConvertFromPoints(metrics.MeasureText(a));
        }
        else
        {
            result = ConvertFromPoints(metrics.MeasureGlyphs(c));
        }
        lineSize.Width = result;
        lineSize.Height = this.GetBlockHeight(1, i, p);
        SizeF result2 = lineSize;
        return result2;
    }

    /// <summary>
    /// Wraps the text at width e. MeasureWrappedLines supplies both the line count, used for the
    /// height, and the text width in points, used for the width.
    /// </summary>
    public SizeF MeasureStringScaled(string a, Font2 c, float e, RenderContext2 i)
    {
        bool flag = a == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894697));
        }
        bool flag2 = c == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        SizeF stringSize = SizeF.Empty;
        float textWidth;
        int itemCount = this.MeasureWrappedLines(e, a, c, i, out textWidth);
        stringSize.Height = this.GetBlockHeight(itemCount, c, i);
        stringSize.Width = ConvertFromPoints(textWidth);
        return stringSize;
    }

    public SizeF MeasureGlyphRunWithHeight(string a, ushort[] c, bool e, Font2 i, float p, RenderContext2 s)
    {
        bool flag = !e && a == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894697));
        }
        bool flag2 = e && c == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75895158));
        }
        bool flag3 = i == null;
        if (flag3)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        SizeF stringSize = SizeF.Empty;
        // Unlike MeasureGlyphRun, the font is measured directly as a Font2 without a cast.
        float textWidth = e ? ConvertFromPoints(i.MeasureGlyphs(c)) : ConvertFromPoints(i.MeasureText(a));
        stringSize.Width = textWidth;
        stringSize.Height = this.GetBlockHeight(1, i, s);
        return stringSize;
    }

    /// <summary>
    /// Returns a new DefaultPen on every call. DrawImagePair uses it as the style when the caller
    /// passes none.
    /// </summary>
    public RenderContext2 GetTransform()
    {
        return new DefaultPen();
    }

    /// <summary>
    /// Each call builds a new GraphicsState2; callers never share an instance.
    /// </summary>
    public IBuffer GetSettings()
    {
        return new GraphicsState2();
    }

    public IBuffer GetStateAt(int a)
    {
        return new GraphicsState2(a);
    }

    public IBuffer GetStateAtWithOptions(int a, BlendMode c)
    {
        return new GraphicsState2(a, c);
    }

    /// <summary>
    /// Unlike the pair overload, the caller's image is not cloned before FromImage; nothing is
    /// drawn.
    /// </summary>
    public ImageSource DrawImageAsIs(Image a)
    {
        bool flag = a == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        Image img = a;
        ImageSource bOnlyGraphic = ImageSourceFactory.FromImage(img);
        return bOnlyGraphic;
    }

    /// <summary>
    /// Only converts a between units c and e; no brushes are involved.
    /// </summary>
    public float BlendBrushes(float a, MeasureUnit c, MeasureUnit e)
    {
        float result = DrawingHelpers.ConvertUnits(a, c, e);
        return result;
    }

    /// <summary>
    /// Uses a 1×1 bitmap's Graphics as a scratch surface: its world transform becomes matrix a, and
    /// the points in c are overwritten in place with their World-to-Page results. Nothing is
    /// returned.
    /// </summary>
    internal static void TransformPoints(Matrix a, PointF[] c)
    {
        bool flag = a == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75895124));
        }
        bool flag2 = c == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75894750));
        }
        using (Bitmap bm = new Bitmap(1, 1))
        {
            using (Graphics g = Graphics.FromImage(bm))
            {
                g.MultiplyTransform(a);
                g.TransformPoints(CoordinateSpace.Page, CoordinateSpace.World, c);
            }
        }
    }

    private void ApplyRgbColorSpace()
    {
        this.WriteRaw(aswg.ToColorString(ColorMode2.RGB, false));
    }

    /// <summary>
    /// Writes the text of an ObjectUri followed by a decoded suffix as raw output.
    /// </summary>
    private void AppendTrailer()
    {
        string str = new ObjectUri(StringResolver.Decode(-75525652)).ToString();
        this.WriteRaw(str + StringResolver.Decode(-75665965));
    }

    /// <summary>
    /// True when the start point, measured from the top, lies past the available height. It is also
    /// true when that start plus any segment's ThirdPoint Y does, so segment Y values act as
    /// offsets from the start. An empty array checks only the start.
    /// </summary>
    private bool IsBeyondPageLimit(PointF a, PathSegment2[] c)
    {
        bool flag = c == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894332));
        }
        a.Y = this.OffsetFromTop(a.Y);
        float itempPosY = a.Y;
        bool flag2 = itempPosY > this.AvailableHeight();
        bool result;
        if (flag2)
        {
            result = true;
        }
        else
        {
            bool result2 = false;
            int i = 0;
            int count = c.Length;
            while (i < count)
            {
                bool flag3 = itempPosY + c[i].ThirdPoint().Y > this.AvailableHeight();
                if (flag3)
                {
                    result2 = true;
                    break;
                }
                i++;
            }
            result = result2;
        }
        return result;
    }

    /// <summary>
    /// True as soon as one point, measured from the top, lies past the available height; an empty
    /// array gives false.
    /// </summary>
    private bool AnyPointBeyondLimit(PointF[] a)
    {
        bool flag = a == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894750));
        }
        bool result = false;
        int i = 0;
        int count = a.Length;
        while (i < count)
        {
            bool flag2 = this.OffsetFromTop(a[i].Y) > this.AvailableHeight();
            if (flag2)
            {
                result = true;
                break;
            }
            i++;
        }
        return result;
    }

    private bool IsBeyondLimitPair(PointF a, PointF c)
    {
        float yL = this.OffsetFromTop(a.Y);
        float yR = this.OffsetFromTop(c.Y);
        bool flag = yL > this.AvailableHeight();
        if (flag)
        {
            return true;
        }
        return yR > this.AvailableHeight();
    }

    /// <summary>
    /// Only the rectangle's bottom edge (Y + Height) is tested.
    /// </summary>
    private bool IsRectBeyondLimit(RectangleF a)
    {
        float top = this.OffsetFromTop(a.Y + a.Height);
        return top > this.AvailableHeight();
    }

    /// <summary>
    /// Tests the point moved down by c and then by e, measured from the top.
    /// </summary>
    private bool IsSpanBeyondLimit(PointF a, float c, float e)
    {
        float top = a.Y + c;
        float bottom = this.OffsetFromTop(top + e);
        return bottom > this.AvailableHeight();
    }

    private bool IsSizeBeyondLimit(PointF a, SizeF c)
    {
        float bottom = this.OffsetFromTop(a.Y + c.Height);
        return bottom > this.AvailableHeight();
    }

    private bool IsQuadBeyondLimit(PointF a, PointF c, PointF e, PointF i)
    {
        float yTopL = this.OffsetFromTop(a.Y);
        float yTopR = this.OffsetFromTop(c.Y);
        float yBotL = this.OffsetFromTop(e.Y);
        float yBotR = this.OffsetFromTop(i.Y);
        bool flag = yTopL > this.AvailableHeight();
        if (flag)
        {
            return true;
        }
        bool flag2 = yTopR > this.AvailableHeight();
        if (flag2)
        {
            return true;
        }
        bool flag3 = yBotL > this.AvailableHeight();
        return flag3 || yBotR > this.AvailableHeight();
    }

    /// <summary>
    /// Shifts both points up by the smaller Y so the higher one sits at 0; for example, Y values 30
    /// and 50 become 0 and 20.
    /// </summary>
    private void NormalizeTopY(ref PointF a, ref PointF c)
    {
        float yTop = (float)Math.Min(a.Y, c.Y);
        a.Y -= yTop;
        c.Y -= yTop;
    }

    private RectangleF ZeroRectTop(RectangleF a)
    {
        a.Y = 0f;
        return a;
    }

    /// <summary>
    /// Same as NormalizeTopY for four points, using DrawingHelpers.MinPointY as the shift.
    /// </summary>
    private void NormalizeTopYQuad(ref PointF a, ref PointF c, ref PointF e, ref PointF i)
    {
        float yTop = DrawingHelpers.MinPointY(a, c, e, i);
        a.Y -= yTop;
        c.Y -= yTop;
        e.Y -= yTop;
        i.Y -= yTop;
    }

    private PointF ZeroPointTop(PointF a)
    {
        a.Y = 0f;
        return a;
    }

    /// <summary>
    /// Sets Y to the available height minus the mean of c and e; for example, 700 − (20 + 40) / 2 =
    /// 670. X is kept.
    /// </summary>
    private PointF CenterVertically(PointF a, float c, float e)
    {
        a.Y = this.AvailableHeight() - ((c + e) / 2f);
        return a;
    }

    /// <summary>
    /// Shifts the start point and every segment's ThirdPoint up by the span Y from
    /// CurveSpanYFromPoint. The segments in c are changed in place, and the shifted start point is
    /// returned.
    /// </summary>
    private PointF ApplyRunOffsets(PointF a, PathSegment2[] c)
    {
        bool flag = c == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75894332));
        }
        float yTop;
        DrawingHelpers.CurveSpanYFromPoint(a, c, out yTop);
        a.Y -= yTop;
        int i = 0;
        for (int count = c.Length; i < count; i++)
        {
            PointF p = c[i].ThirdPoint();
            c[i].ThirdPoint(new PointF(p.X, p.Y - yTop));
        }
        return a;
    }
}
