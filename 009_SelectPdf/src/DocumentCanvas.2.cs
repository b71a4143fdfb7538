/*
 * Reads a page's content stream and turns it into plain text, an off-screen drawing, or positioned
 * glyph data. Each public entry point follows the same sequence: GetPageList().akvu fills a
 * MemoryStream, ContentParser parses its bytes into LayoutState, and PageMetadataReader builds
 * LayoutInfo from this canvas. ApplyRules, HasMatchingRule or ProcessOperators then walk both, and
 * their text output is left in the shared currentText field. CollectTextRuns and CollectTextLines
 * also render through PageLayout9 and PageRenderer4 to get a glyph list: the first matches each
 * entry of ExtractedKeys against it, the second groups glyphs into words and lines through
 * CommitLine. Parsing and rendering run under the invariant culture, and the thread's previous
 * culture is put back afterwards.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;
using System.Threading;

public abstract partial class DocumentCanvas : ISource
{
    /// <summary>
    /// Finds the first entry in the resource sub-dictionary whose reference has an ith equal to
    /// objectNumber, points that entry's key at reference instead, and returns true. It returns
    /// false when the sub-dictionary or a matching entry is absent.
    /// </summary>
    private bool TryReplaceBlock(PageElement element, string name, ValueReference reference, long objectNumber)
    {
        // The canvas is flagged dirty before the search, so this happens even when nothing is
        // replaced.
        isDirty = true;
        ImageResourceCache resources = element.__nb507e7ba8e4e38eddee13c9a();
        if (resources.ContainsKey2(StringResolver.Decode(-75517593)))
        {
            PropertyBag3 entries = resources.GetValue(StringResolver.Decode(-75517593)) as PropertyBag3;
            if (entries != null)
            {
                foreach (KeyValuePair<PdfName, PdfObject2> entry in entries.GetEntries())
                {
                    if ((entry.Value as ValueReference).GetKey().ith == objectNumber)
                    {
                        // Remove followed by Add keeps the key and swaps only its value. The
                        // method returns at once, so the enumerator is never advanced after the
                        // dictionary has changed.
                        entries.GetEntries().Remove(entry.Key);
                        entries.GetEntries().Add(entry.Key, reference);
                        entries.MarkDirty();
                        return true;
                    }
                }
            }
        }
        return false;
    }

    /// <summary>
    /// Builds the document node for this canvas.
    /// </summary>
    public PdfPage3 BuildDocumentNode()
    {
        // Delegates entirely to CaptureRenderSnapshot.
        return CaptureRenderSnapshot();
    }

    /// <summary>
    /// Gets the graphics surface used while rendering.
    /// </summary>
    public Graphics GetGraphics()
    {
        // graphics2 is assigned by RenderContent when it runs with renderImages set to true.
        return graphics2;
    }

    private PointF GetOrigin()
    {
        return origin;
    }

    private void SetOrigin(PointF value)
    {
        origin = value;
    }

    /// <summary>
    /// Created lazily on first use; every later call returns the same converter instance.
    /// </summary>
    internal DpiConverter GetUnitConverter()
    {
        if (styleResolver == null)
        {
            styleResolver = new DpiConverter();
        }
        return styleResolver;
    }

    /// <summary>
    /// Parses the content stream in strict mode, because isLenient is left unset, and reports what
    /// HasMatchingRule finds in the result. No text is collected.
    /// </summary>
    public bool TryLoadLayout()
    {
        // The invariant culture makes number parsing and formatting independent of the caller's
        // locale, for example always using '.' as the decimal separator. The caller's culture is
        // saved so it can be restored.
        CultureInfo oldCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

        using (MemoryStream ms = new MemoryStream())
        {
            GetPageList().akvu(ms);
            ms.Position = 0;

            // The parser works on the bytes that akvu wrote into the stream.
            ContentParser parser = new ContentParser(ms.ToArray());
            LayoutState = parser.Parse();
        }

        // LayoutInfo is built only after LayoutState exists, and both are passed together to the
        // rule check.
        LayoutInfo = PageMetadataReader.GetInstance().BuildPageData(this);
        bool result = HasMatchingRule(LayoutState, LayoutInfo);

        System.Threading.Thread.CurrentThread.CurrentCulture = oldCulture;

        return result;
    }

    /// <summary>
    /// Parses leniently and runs ApplyRules, which leaves the page text in currentText. It then
    /// frees the parsed data and returns the text after UnescapeText, or null when no rule produced
    /// any text.
    /// </summary>
    public string RenderText()
    {
        CultureInfo oldCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

        using (MemoryStream ms = new MemoryStream())
        {
            GetPageList().akvu(ms);
            ms.Position = 0;

            ContentParser parser = new ContentParser(ms.ToArray());
            // Lenient mode is switched on only for this Parse call and is switched off again
            // straight afterwards.
            parser.isLenient = true;
            LayoutState = parser.Parse();
            parser.isLenient = false;
        }

        LayoutInfo = PageMetadataReader.GetInstance().BuildPageData(this);
        // Clearing currentText first keeps text from an earlier call from mixing into this result.
        currentText = null;

        ApplyRules(LayoutState, LayoutInfo);

        // The operator tree and the page data are emptied and LayoutInfo is dropped once the text
        // has been taken, so they do not stay alive with the canvas.
        LayoutState.GetChildren().Clear();
        LayoutInfo.GetEntries().Clear();
        if (LayoutInfo.TypedEntries != null)
            LayoutInfo.TypedEntries.Clear();
        LayoutInfo = null;

        if (currentText != null)
            currentText = UnescapeText(currentText);

        System.Threading.Thread.CurrentThread.CurrentCulture = oldCulture;

        return currentText;
    }

    /// <summary>
    /// With renderImages false, this only returns RenderText(). With it true, the page is drawn
    /// onto a new Bitmap: the method sizes the bitmap, sets up a flipped coordinate stack, runs
    /// ProcessOperators, releases everything, and returns the collected text.
    /// </summary>
    public string RenderContent(bool renderImages)
    {
        RectangleF cropBox;
        float pageWidth, pageHeight;
        Image image;
        Matrix transform;

        CultureInfo oldCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

        // isRenderPass records which mode this call is running in, for use by the shared
        // operator-walking code.
        isRenderPass = renderImages;
        currentText = null;

        if (!renderImages)
        {
            currentText = RenderText();
        }
        else
        {
            SizeF size = __n2233a72ebfd72adeb1235ea9();
            PageElement page = this as PageElement;

            // For pages rotated 90 or 270 degrees, width and height are swapped. A crop box is
            // used only when both its sides are positive and it differs from the media box.
            // Example: crop box X=0, Y=0, W=612, H=792 at 90 degrees gives pageWidth = ToBase(792)
            // and pageHeight = ToBase(612).
            if (GetRotation() == RotationAngle.RotateAngle90 || GetRotation() == RotationAngle.RotateAngle270)
            {
                cropBox = page.GetCropBox();
                if (cropBox.Width > 0f && cropBox.Height > 0f && cropBox != page.GetMediaBox())
                {
                    pageWidth = GetUnitConverter().ToBase(cropBox.Height - cropBox.Y, MeasureUnit2.Point);
                    pageHeight = GetUnitConverter().ToBase(cropBox.Width - cropBox.X, MeasureUnit2.Point);
                }
                else
                {
                    pageWidth = GetUnitConverter().ToBase(size.Height, MeasureUnit2.Point);
                    pageHeight = GetUnitConverter().ToBase(size.Width, MeasureUnit2.Point);
                }
            }
            else
            {
                cropBox = page.GetCropBox();
                if (cropBox.Width > 0f && cropBox.Height > 0f && cropBox != page.GetMediaBox())
                {
                    pageWidth = GetUnitConverter().ToBase(cropBox.Width - cropBox.X, MeasureUnit2.Point);
                    pageHeight = GetUnitConverter().ToBase(cropBox.Height - cropBox.Y, MeasureUnit2.Point);
                }
                else
                {
                    pageWidth = GetUnitConverter().ToBase(size.Width, MeasureUnit2.Point);
                    pageHeight = GetUnitConverter().ToBase(size.Height, MeasureUnit2.Point);
                }
            }

            // Bitmap sides are the page sizes in base units divided by 100 and truncated to int.
            // In the unrotated path, 4 is taken off the height first: a pageHeight of 79200 gives
            // (int)79196 / 100 = 791 pixels.
            if (GetRotation() == RotationAngle.RotateAngle90 || GetRotation() == RotationAngle.RotateAngle270)
            {
                cropBox = page.GetCropBox();
                if (cropBox.Width > 0f && cropBox.Height > 0f && cropBox != page.GetMediaBox())
                    image = new Bitmap((int)pageHeight / 100, (int)pageWidth / 100);
                else
                    image = new Bitmap((int)pageHeight / 100, (int)pageWidth / 100);
            }
            else
            {
                cropBox = page.GetCropBox();
                if (cropBox.Width != 0f && cropBox.Height != 0f && cropBox != page.GetMediaBox())
                    image = new Bitmap((int)pageWidth / 100, (int)(pageHeight - 4f) / 100);
                else
                    image = new Bitmap((int)pageWidth / 100, (int)(pageHeight - 4f) / 100);
            }

            Graphics canvas = Graphics.FromImage(image);
            graphics2 = canvas;

            transform = graphics2.Transform;
            // 1.3333… is 96/72. Multiplied by DpiX/96, it gives pixels per point, scaled further
            // by the surface's current X scale. The Y factor is negative and also uses DpiX: at 96
            // dpi with an identity transform, scaleX is 1.3333 and scaleY is -1.3333.
            double scaleX = 1.33333333333333 * (graphics2.DpiX / 96f) * transform.Elements[0];
            double scaleY = -1.33333333333333 * (graphics2.DpiX / 96f) * transform.Elements[3];
            RectangleF clip = graphics2.VisibleClipBounds;
            // The negative Y scale together with a translation to the bottom of the clip maps
            // upward page coordinates onto the downward-growing bitmap axis.
            AffineTransform pageTransform = new AffineTransform(scaleX, 0d, 0d, scaleY, 0d, clip.Bottom * transform.Elements[3]);
            graphics = new ProductStack(pageTransform);

            // The unit is set to points before the clip bounds are read again, so the translation
            // to the bottom edge is measured in points.
            graphics2.PageUnit = GraphicsUnit.Point;
            graphics2.TranslateTransform(0f, graphics2.VisibleClipBounds.Bottom);

            using (MemoryStream ms = new MemoryStream())
            {
                GetPageList().akvu(ms);
                ms.Position = 0;

                ContentParser parser = new ContentParser(ms.ToArray());
                parser.isLenient = true;
                LayoutState = parser.Parse();
                parser.isLenient = false;
            }

            LayoutInfo = PageMetadataReader.GetInstance().BuildPageData(this);

            // ProcessOperators draws through graphics2 and the ProductStack set up above, and
            // appends any text it finds to currentText.
            ProcessOperators(LayoutState, LayoutInfo);

            LayoutState.GetChildren().Clear();
            LayoutInfo.GetEntries().Clear();
            if (LayoutInfo.TypedEntries != null)
                LayoutInfo.TypedEntries.Clear();
            LayoutInfo = null;

            // The off-screen surface is released once all operators have run.
            canvas.Dispose();
            graphics2.Dispose();
            image.Dispose();

            // Appending onto null yields just the appended string, so currentText is non-null
            // after this line and is always unescaped.
            currentText += StringResolver.Decode(-75594788);
            if (currentText != null)
                currentText = UnescapeText(currentText);
        }

        System.Threading.Thread.CurrentThread.CurrentCulture = oldCulture;

        return currentText;
    }

    /// <summary>
    /// Collects page text through ApplyRules in export mode, then renders the page to get its glyph
    /// list. For each non-empty key in ExtractedKeys, it looks for consecutive glyphs that spell
    /// the key and adds one StyledText with the key's font, style, size, colour and
    /// rotation-adjusted bounds. It returns currentText; the matches come back through runs.
    /// </summary>
    public string CollectTextRuns(out List<StyledText> runs)
    {
        CultureInfo oldCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

        // runs is always non-null. It stays empty when there are no keys, no glyphs, or no
        // matches.
        runs = new List<StyledText>();

        using (MemoryStream ms = new MemoryStream())
        {
            GetPageList().akvu(ms);
            ms.Position = 0;

            ContentParser parser = new ContentParser(ms.ToArray());
            parser.isLenient = true;
            LayoutState = parser.Parse();
            parser.isLenient = false;
        }

        LayoutInfo = PageMetadataReader.GetInstance().BuildPageData(this);
        currentText = null;

        // isExportingText is true only while ApplyRules runs, so other passes are not affected by
        // it.
        isExportingText = true;
        ApplyRules(LayoutState, LayoutInfo);
        isExportingText = false;

        PageLayout9 layout = new PageLayout9(this);
        layout.LoadPageContent(this, true);

        double height = layout.GetPageHeight();
        double width = layout.GetPageWidth();
        if (layout.GetRotationAngle() == 90d || layout.GetRotationAngle() == 270d)
        {
            width = layout.GetPageWidth();
            height = layout.GetPageHeight();
        }

        // The bitmap exists only to give the renderer a surface, and it is cleared to white before
        // drawing.
        using (Image bitmap = new Bitmap((int)width, (int)height))
        {
            using (Graphics canvas = Graphics.FromImage(bitmap))
            {
                canvas.TranslateTransform(0f, 0f);
                canvas.FillRectangle(Brushes.White, new Rectangle(0, 0, (int)width, (int)height));

                if (LayoutState == null)
                    layout.LoadPageContent(this, true);

                PageRenderer4 renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), canvas, true, new NoOpHelper(), (float)height);

                CultureInfo renderCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

                // assr receives the page rotation in degrees, the same value tested against 90,
                // 180 and 270 below.
                renderer.assr = (float)layout.GetRotationAngle();
                renderer.Render();

                // Matching runs only when there is at least one key and the renderer produced
                // glyphs in assp.
                if (ExtractedKeys.Count > 0 && renderer.assp.Count > 0)
                {
                    // startIndex is where the search for the next key begins, so each key is
                    // looked for after the previous one's match. charIndex is the position in the
                    // key of the next character to compare; it starts at 1 because the outer loop
                    // matches key[0].
                    int startIndex = 0;
                    int charIndex = 1;
                    List<TextElement4> glyphs = renderer.assp;
                    FontStyle fontStyle;

                    for (int k = 0; k < ExtractedKeys.Count; k++)
                    {
                        string key = ExtractedKeys[k];
                        if (string.IsNullOrEmpty(key))
                            continue;

                        RectangleF bounds = default(RectangleF);
                        double left = 0d;
                        double top = 0d;
                        double right = 0d;
                        double bottom = 0d;
                        string fontName = null;
                        double fontSize = 0d;
                        Color color = default(Color);

                        // Scans forward for a glyph whose title equals the key's first character;
                        // glyphs that don't match are skipped.
                        for (int j = startIndex; j < glyphs.Count; j++)
                        {
                            string title = glyphs[j].GetTitle();
                            if (title != key[0].ToString())
                                continue;

                            // The first matched glyph sets the starting font, style, size, colour
                            // and box. Later matching glyphs widen the box and overwrite the style
                            // values.
                            fontName = glyphs[j].GetName();
                            fontStyle = glyphs[j].GetStyle2();
                            fontSize = glyphs[j].GetWidth();
                            // The colour is read from the glyph's stroke brush, taken as a
                            // SolidBrush.
                            color = (glyphs[j].GetStrokeBrush() as SolidBrush).Color;
                            left = glyphs[j].GetSegment().Left();
                            top = glyphs[j].GetSegment().Top();
                            right = glyphs[j].GetSegment().Right();
                            bottom = glyphs[j].GetSegment().Bottom();

                            bool found = false;
                            bool mismatch = false;
                            string matched = null;
                            // Appending to null gives just the title, so matched starts as the
                            // first glyph's text.
                            matched += title;

                            // A one-character key is finished here with that glyph's own box, and
                            // the next key's search begins at j + 1.
                            if (key.Length == matched.Length)
                            {
                                bounds = new RectangleF((float)left, (float)top, (float)(right - left), (float)(bottom - top));
                                runs.Add(new StyledText(key, fontName, fontStyle, fontSize, color, bounds));
                                found = true;
                                startIndex = j + 1;
                                break;
                            }

                            // next starts at j + 1, or at j when charIndex is 0. When charIndex is 0, as a
                            // completed or failed key leaves it, the check below sets it to 1 and
                            // moves next one glyph on.
                            int next = charIndex == 0 ? j : j + 1;
                            while (next < glyphs.Count)
                            {
                                if (charIndex == 0)
                                {
                                    charIndex = 1;
                                    next++;
                                }

                                // When the glyph at next equals key[charIndex], the box grows to
                                // the union of both (smallest left and top, largest right and
                                // bottom), and the style values are taken from this glyph.
                                if (key.Length > charIndex && glyphs.Count > next)
                                {
                                    if (glyphs[next].GetTitle() == key[charIndex].ToString())
                                    {
                                        if (left > glyphs[next].GetSegment().Left())
                                            left = glyphs[next].GetSegment().Left();
                                        if (top > glyphs[next].GetSegment().Top())
                                            top = glyphs[next].GetSegment().Top();
                                        if (right < glyphs[next].GetSegment().Right())
                                            right = glyphs[next].GetSegment().Right();
                                        if (bottom < glyphs[next].GetSegment().Bottom())
                                            bottom = glyphs[next].GetSegment().Bottom();

                                        fontName = glyphs[next].GetName();
                                        fontStyle = glyphs[next].GetStyle2();
                                        fontSize = glyphs[next].GetWidth();
                                        color = (glyphs[next].GetStrokeBrush() as SolidBrush).Color;
                                        matched += glyphs[next].GetTitle();
                                    }
                                    else
                                    {
                                        // Any mismatch ends the search for this key without trying
                                        // a later j. startIndex moves on by the key's length, and
                                        // charIndex is set to 0.
                                        mismatch = true;
                                        startIndex += key.Length;
                                        charIndex = 0;
                                        break;
                                    }
                                }

                                // Once matched is as long as the key, the box is rebuilt for the
                                // page rotation using the last glyph compared, at index next. Its
                                // segment values aila and ailb enter the offsets as they stand.
                                if (key.Length == matched.Length && glyphs.Count > next)
                                {
                                    TextElement4 glyph = glyphs[next];
                                    switch ((int)layout.GetRotationAngle())
                                    {
                                        // At 90 degrees the axes are swapped: y comes from the
                                        // union's left edge, and x is measured back from the
                                        // page's pixel height, converted from base units to
                                        // points. The branch taken depends on whether the glyph is
                                        // reversed.
                                        case 90:
                                            if (glyph.GetIsReversed())
                                            {
                                                double y = left - ((float)glyph.GetSegment().aila - (float)glyph.GetSegment().ailb / (float)glyph.GetSegment().aila);
                                                double x = GetUnitConverter().FromBase((float)layout.GetPixelHeight(), MeasureUnit2.Point) - bottom + glyph.GetSegment().aila / 2d;
                                                bounds = new RectangleF((float)x, (float)y, (float)(bottom - top), (float)glyph.GetSegment().aila);
                                            }
                                            else if (!glyph.GetIsReversed())
                                            {
                                                double y = left;
                                                double x = GetUnitConverter().FromBase((float)layout.GetPixelHeight(), MeasureUnit2.Point) - top - glyph.GetSegment().Height();
                                                bounds = new RectangleF((float)x, (float)y, (float)glyph.GetSegment().ailb, (float)(right - left));
                                            }
                                            break;
                                        // At 180 degrees both coordinates are mirrored against the
                                        // page's pixel width and height. The width is negative, so
                                        // the box extends leftwards from x.
                                        case 180:
                                            if (glyph.GetIsReversed())
                                            {
                                                float pixelHeight = GetUnitConverter().FromBase((float)layout.GetPixelHeight(), MeasureUnit2.Point);
                                                float pixelWidth = GetUnitConverter().FromBase((float)layout.GetPixelWidth(), MeasureUnit2.Point);
                                                double y = pixelHeight - top - glyph.GetSegment().Height();
                                                double x = pixelWidth - left;
                                                bounds = new RectangleF((float)x, (float)y, -(float)(right - left), (float)glyph.GetSegment().ailb);
                                            }
                                            else if (!glyph.GetIsReversed())
                                            {
                                                float pixelHeight = GetUnitConverter().FromBase((float)layout.GetPixelHeight(), MeasureUnit2.Point);
                                                float pixelWidth = GetUnitConverter().FromBase((float)layout.GetPixelWidth(), MeasureUnit2.Point);
                                                double y = pixelHeight - top - (glyph.GetSegment().Height() + glyph.GetSegment().Width());
                                                double x = pixelWidth - left + glyph.GetSegment().Height() / 2d;
                                                bounds = new RectangleF((float)x, (float)y, -(float)(right - left), (float)glyph.GetSegment().ailb);
                                            }
                                            break;
                                        // At 270 degrees, x comes from the union's top edge and y
                                        // is measured back from the page's pixel width. Reversed
                                        // glyphs with rank 90, other reversed glyphs, and
                                        // unreversed glyphs each use a different offset; the last
                                        // case gives a negative height.
                                        case 270:
                                            if (glyph.GetIsReversed() && glyph.GetRank() == 90)
                                            {
                                                double x = top;
                                                double y = GetUnitConverter().FromBase((float)layout.GetPixelWidth(), MeasureUnit2.Point) - left - glyph.GetSegment().Height();
                                                bounds = new RectangleF((float)x, (float)y, (float)(bottom - top), (float)glyph.GetSegment().ailb);
                                            }
                                            else if (glyph.GetIsReversed())
                                            {
                                                float pixelWidth = GetUnitConverter().FromBase((float)layout.GetPixelWidth(), MeasureUnit2.Point);
                                                double x = top - (float)glyph.GetSegment().aila / (float)glyph.GetSegment().ailb;
                                                double y = pixelWidth - right + (float)glyph.GetSegment().ailb / 4f;
                                                bounds = new RectangleF((float)x, (float)y, (float)(bottom - top), (float)glyph.GetSegment().aila);
                                            }
                                            else if (!glyph.GetIsReversed())
                                            {
                                                double x = top;
                                                double y = GetUnitConverter().FromBase((float)layout.GetPixelWidth(), MeasureUnit2.Point) - left;
                                                bounds = new RectangleF((float)x, (float)y, (float)glyph.GetSegment().ailb, (float)(-(right - left)));
                                            }
                                            break;
                                        // An angle of 0, or any other value, keeps the union box
                                        // unchanged.
                                        default:
                                            bounds = new RectangleF((float)left, (float)top, (float)(right - left), (float)(bottom - top));
                                            break;
                                    }

                                    runs.Add(new StyledText(key, fontName, fontStyle, fontSize, color, bounds));
                                    found = true;
                                    // After a multi-character match, startIndex moves to the
                                    // glyph after next.
                                    startIndex = next + 1;
                                    charIndex = 0;
                                    break;
                                }

                                // No decision yet: move to the next glyph and the next key
                                // character together.
                                next++;
                                charIndex++;
                            }

                            // A found or failed key stops the outer scan, so each key produces at
                            // most one run.
                            if (found || mismatch)
                                break;
                        }
                    }
                }

                // The renderer's inner culture switch is undone here, before the outer one is
                // restored.
                System.Threading.Thread.CurrentThread.CurrentCulture = renderCulture;
            }
        }

        System.Threading.Thread.CurrentThread.CurrentCulture = oldCulture;

        // The return value is the text from ApplyRules; the matched keys reach the caller only
        // through runs.
        return currentText;
    }

    /// <summary>
    /// Renders the page with asrr set and walks the renderer's runs (assq) and glyphs (assp) in
    /// step, using one shared cursor, glyphIndex. Each run's text is split on spaces into
    /// TextElement2 words with per-glyph TextRunStyle entries, and words are grouped into TextBlock
    /// lines that CommitLine closes whenever the glyph Y changes. It finally returns
    /// RenderContent(true), so the page is parsed again and drawn in image mode.
    /// </summary>
    public string CollectTextLines(out LineCollection lines)
    {
        LineCollection result = new LineCollection();
        TextBlock line = null;

        CultureInfo callerCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

        using (MemoryStream ms = new MemoryStream())
        {
            GetPageList().akvu(ms);
            ms.Position = 0;

            ContentParser parser = new ContentParser(ms.ToArray());
            parser.isLenient = true;
            LayoutState = parser.Parse();
            parser.isLenient = false;
        }

        LayoutInfo = PageMetadataReader.GetInstance().BuildPageData(this);
        currentText = null;

        isExportingText = true;
        ApplyRules(LayoutState, LayoutInfo);
        isExportingText = false;

        PageLayout9 layout = new PageLayout9(this);
        layout.LoadPageContent(this, true);

        double height = layout.GetPageHeight();
        double width = layout.GetPageWidth();
        if (layout.GetRotationAngle() == 90d || layout.GetRotationAngle() == 270d)
        {
            width = layout.GetPageWidth();
            height = layout.GetPageHeight();
        }

        using (Image bitmap = new Bitmap((int)width, (int)height))
        {
            using (Graphics canvas = Graphics.FromImage(bitmap))
            {
                canvas.TranslateTransform(0f, 0f);
                canvas.FillRectangle(Brushes.White, new Rectangle(0, 0, (int)width, (int)height));

                if (LayoutState == null)
                    layout.LoadPageContent(this, true);

                PageRenderer4 renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), canvas, true, new NoOpHelper(), (float)height);

                // The rendering also runs under the invariant culture, and the culture in effect
                // before it is put back afterwards.
                CultureInfo oldCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

                renderer.assr = (float)layout.GetRotationAngle();
                // asrr is true only for this Render call.
                renderer.asrr = true;
                renderer.Render();
                renderer.asrr = false;

                // glyphIndex must move one glyph per character of each word, plus the separator
                // glyphs skipped below, for word boxes to line up with their text.
                int glyphIndex = 0;
                double wordRight = 0d;
                double wordHeight = 0d;
                double wordX = 0d;
                double wordY = 0d;
                int lineY = 0;
                double glyphY = 0d;
                // allText joins every glyph title and is used only to check that a word exists
                // somewhere on the page.
                string allText = string.Empty;
                int lineStart = 0;

                if (allText == string.Empty)
                {
                    foreach (TextElement4 glyph in renderer.assp)
                        allText += glyph.GetTitle();
                }

                // line stays null when the renderer produced no glyphs.
                if (renderer.assp.Count > 0)
                    line = new TextBlock();

                for (int k = 0; k < renderer.assq.Count; k++)
                {
                    glyphY = renderer.assp[glyphIndex].GetSegment().Y();

                    // && binds tighter than ||, so reaching the last glyph alone starts a new
                    // line. Otherwise, a line break needs a non-first glyph whose truncated Y
                    // differs from lineY, in a run whose text is neither empty nor the decoded
                    // string. Example: Y 100.7 against lineY 100 stays on the same line.
                    if (glyphIndex != 0 && (int)glyphY != lineY && renderer.assq[k].agrw != string.Empty && renderer.assq[k].agrw != StringResolver.Decode(-75665965) || glyphIndex == renderer.assp.Count - 1)
                    {
                        lineY = (int)glyphY;
                        // A line is committed only if it holds words. The new line then starts at
                        // the current cursor.
                        if (line.Items().Count > 0)
                            CommitLine(line, result, renderer, lineStart, glyphIndex);
                        lineStart = glyphIndex;
                        line = new TextBlock();
                    }

                    ImageDrawer run = renderer.assq[k];
                    // Consecutive spaces produce empty words, which the length check below skips.
                    string[] words = run.agrw.Split(new char[] { ' ' });
                    // aguh is set before the word loop and then to each word in turn. The cursor
                    // moves below depend on its value.
                    run.aguh(StringResolver.Decode(-75665965));

                    TextElement2 word = null;
                    for (int w = 0; w < words.Length; w++)
                    {
                        if (allText.Contains(words[w]) && words[w].Length != 0)
                        {
                            word = new TextElement2();
                            // One style entry per glyph covered by the word. Convert.ToChar needs
                            // each glyph title to be exactly one character long.
                            for (int g = glyphIndex; g < glyphIndex + words[w].Length; g++)
                            {
                                TextRunStyle style = new TextRunStyle();
                                style.FontName(run.agua());
                                style.FontSize(run.ague());
                                style.FontStyle(run.agud());
                                style.Character(Convert.ToChar(renderer.assp[g].GetTitle()));
                                style.Bounds(new RectangleF(
                                    (float)renderer.assp[g].GetSegment().X(),
                                    (float)renderer.assp[g].GetSegment().Y(),
                                    (float)renderer.assp[g].GetSegment().Width(),
                                    (float)renderer.assp[g].GetSegment().Height()));
                                word.GetChildren().Add(style);
                            }

                            int lastGlyph = glyphIndex + words[w].Length - 1;

                            wordX = renderer.assp[glyphIndex].GetSegment().X();
                            wordY = renderer.assp[glyphIndex].GetSegment().Y();
                            wordHeight = renderer.assp[glyphIndex].GetSegment().Height();

                            // A word whose first and last glyphs differ in Y by 0.001 or more is
                            // not added to the line, but the cursor still moves past its glyphs.
                            bool sameLine = true;
                            if (renderer.assp[glyphIndex].GetSegment().Y() != renderer.assp[lastGlyph].GetSegment().Y())
                            {
                                if (!(Math.Abs(renderer.assp[glyphIndex].GetSegment().Y() - renderer.assp[lastGlyph].GetSegment().Y()) < 0.001))
                                    sameLine = false;
                            }

                            // When the first glyph lies right of the last, the right edge is taken
                            // as their X distance plus the last glyph's width. Otherwise it is the
                            // last glyph's right edge. Example: first X 10, last X 40, width 5
                            // give wordRight 45 and a word width of 35.
                            if (wordX > renderer.assp[lastGlyph].GetSegment().X())
                                wordRight = wordX - renderer.assp[lastGlyph].GetSegment().X() + renderer.assp[lastGlyph].GetSegment().Width();
                            else
                                wordRight = renderer.assp[lastGlyph].GetSegment().X() + renderer.assp[lastGlyph].GetSegment().Width();

                            // The cursor moves past the word's glyphs before the word's box is
                            // stored.
                            glyphIndex += words[w].Length;

                            word.SetBounds(new RectangleF((float)wordX, (float)wordY, (float)(wordRight - wordX), (float)wordHeight));
                            word.SetText(words[w]);
                            word.SetFontFamily(run.agua());
                            word.SetFontSize(run.ague());
                            word.SetFontStyle(run.agud());
                            if (sameLine)
                                line.Items().Add(word);
                        }

                        run.aguh(words[w]);

                        // After a non-empty word that is not the run's last, one glyph is skipped
                        // for the space. A further glyph is skipped when its title equals the
                        // decoded string. After an empty word, only that second skip can happen.
                        if (run.aguh().Length > 0)
                        {
                            if (w < words.Length - 1)
                                glyphIndex++;
                            if (w < words.Length - 1)
                            {
                                if (glyphIndex <= renderer.assp.Count - 1 && renderer.assp[glyphIndex].GetTitle() == StringResolver.Decode(-75665965))
                                    glyphIndex++;
                            }
                        }
                        else if (glyphIndex <= renderer.assp.Count - 1 && w != words.Length - 1 && renderer.assp[glyphIndex].GetTitle() == StringResolver.Decode(-75665965))
                        {
                            glyphIndex++;
                        }
                    }

                    // The same break test is repeated after the run's words, but it acts only for
                    // the first run (k == 0).
                    if (glyphIndex != 0 && (int)glyphY != lineY && renderer.assq[k].agrw != string.Empty && renderer.assq[k].agrw != StringResolver.Decode(-75665965) || glyphIndex == renderer.assp.Count - 1)
                    {
                        if (renderer.assq.Count > 0 && k == 0)
                        {
                            lineY = (int)glyphY;
                            if (line.Items().Count > 0)
                                CommitLine(line, result, renderer, lineStart, glyphIndex);
                            lineStart = glyphIndex;
                            line = new TextBlock();
                        }
                    }
                }

                // The final open line is committed if it has words, is not already in result, and
                // the last run's text is neither empty nor the decoded string.
                if (line != null && line.Items().Count > 0 && !result.Contains(line) && renderer.assq[renderer.assq.Count - 1].agrw != string.Empty && renderer.assq[renderer.assq.Count - 1].agrw != StringResolver.Decode(-75665965))
                {
                    CommitLine(line, result, renderer, lineStart, glyphIndex);
                    line = new TextBlock();
                }

                System.Threading.Thread.CurrentThread.CurrentCulture = oldCulture;
            }
        }

        // lines is assigned after the whole walk, so it holds every committed line in page order.
        lines = result;
        System.Threading.Thread.CurrentThread.CurrentCulture = callerCulture;
        return RenderContent(true);
    }

    /// <summary>
    /// Closes a line by giving it bounds and a label built from its words. Font name, size and
    /// style are set to the first word's values when every word shares them, and otherwise to an
    /// empty name, size 0, or Regular. end is exclusive, so end must be greater than start and both
    /// must be valid indices into assp.
    /// </summary>
    private void CommitLine(TextBlock line, LineCollection lines, PageRenderer4 renderer, int start, int end)
    {
        bool sameFont = true;
        bool sameSize = true;
        bool sameStyle = true;
        string fontName = string.Empty;
        float fontSize = 0f;
        FontStyle fontStyle = FontStyle.Regular;

        // The box runs from the left edge of glyph start to the right edge of glyph end - 1. Its Y
        // and height come from glyph end - 1 alone.
        line.Bounds(new RectangleF(
            (float)renderer.assp[start].GetSegment().X(),
            (float)renderer.assp[end - 1].GetSegment().Y(),
            (float)(renderer.assp[end - 1].GetSegment().X() + renderer.assp[end - 1].GetSegment().Width() - renderer.assp[start].GetSegment().X()),
            (float)renderer.assp[end - 1].GetSegment().Height()));

        if (line.Items().Count > 0)
        {
            for (int s = 0; s < line.Items().Count; s++)
            {
                if (s == 0)
                {
                    fontName = line.Items()[s].GetFontFamily();
                    fontSize = line.Items()[s].GetFontSize();
                    fontStyle = line.Items()[s].GetFontStyle();
                }

                // Word texts are appended to whatever Label already holds, with no separator
                // between words.
                line.Label(line.Label() + line.Items()[s].GetText());

                if (fontName == line.Items()[s].GetFontFamily() && sameFont)
                {
                    line.FontName(fontName);
                }
                else
                {
                    // Once a word differs, the flag stays false, so any later word cannot restore
                    // the shared font name. The same holds for size and style below.
                    sameFont = false;
                    line.FontName(string.Empty);
                }

                if (fontSize == line.Items()[s].GetFontSize() && sameSize)
                {
                    line.LineScale(fontSize);
                }
                else
                {
                    sameSize = false;
                    // A size of 0 marks a line with mixed font sizes; for example, words sized 12,
                    // 12 and 10 leave LineScale at 0.
                    line.LineScale(0f);
                }

                if (fontStyle == line.Items()[s].GetFontStyle() && sameStyle)
                {
                    line.Style(fontStyle);
                }
                else
                {
                    sameStyle = false;
                    line.Style(FontStyle.Regular);
                }
            }
        }

        // The line is added even when it has no words, in which case only its bounds are set.
        lines.Add(line);
    }
}
