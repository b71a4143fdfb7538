/*
 * Emits page content for a PDF drawing surface. It cuts right-to-left text into direction runs,
 * places raster images and metafiles as positioned objects, turns linear gradient fills into axial
 * shading patterns, and converts lengths between the surface's current unit and points. Each image
 * path first lets PaintImageAt handle the draw. If it does not, the path resolves the image's
 * encoder, converts position and size to points, emits a placement transform and registers the
 * source with the current frame. A gradient fill passes through a fixed chain: palette bytes,
 * axial shading, shading pattern, registered pattern, then a pattern reference written to the
 * stream. The remaining helpers build default graphics states and read alignment, margins and line
 * height from a state, using defaults when the state is null.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Security;
using System.Text;
using System.Text.RegularExpressions;

internal sealed partial class DocumentLayout : IGraphicsContext, ITextRenderer2
{
    /// <summary>
    /// Shifts every point so the smallest Y becomes zero. The caller's array is changed in place
    /// and the same array is returned. Example: Y values 5, 8 and 12 become 0, 3 and 7.
    /// </summary>
    private PointF[] NormalizePoints(PointF[] points)
    {
        if (points == null)
        {
            throw new Exception(StringResolver.Decode(-75894750));
        }

        float minY = DrawingHelpers.MinYOfArray(points);
        for (int i = 0, count = points.Length; i < count; i++)
        {
            points[i].Y -= minY;
        }

        return points;
    }

    [SecuritySafeCritical]
    private void PaintText(ref string text, Font2 font, RenderContext2 state)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75894697));
        }

        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }

        // Only right-to-left states are processed; a null or left-to-right state leaves the text
        // untouched.
        if (state == null || !state.IsRightToLeft())
        {
            return;
        }

        // Builds one type code per character, parallel to the text; SplitIntoRuns reads these
        // codes to find spaces and right-to-left characters.
        ushort[] charTypes = new ushort[text.Length];
        Kernel32.GetStringTypeExW(2048u, CharTypeFlags.CT_TYPE2, text, text.Length, charTypes);

        // Alignment is applied before splitting, so a CidFont-backed font has right alignment set
        // on the state whatever the run layout turns out to be.
        ApplyAlignment(text, font, state);

        ArrayList runs = SplitIntoRuns(text, charTypes);

        BuildRunText(ref text, runs);
    }

    /// <summary>
    /// Joins the runs from last to first, so run order is reversed while the characters inside each
    /// run keep their order. After run i it appends the spaces recorded on run i-1, which are the
    /// spaces that followed run i-1 in the source. Example: runs "ab" with 1 space and "cd" with 0
    /// give "cd" + " " + "ab".
    /// </summary>
    private void BuildRunText(ref string text, ArrayList runs)
    {
        PageKey lastRun = null;

        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75894697));
        }

        if (runs == null)
        {
            throw new Exception(StringResolver.Decode(-75895201));
        }

        StringBuilder builder = new StringBuilder();

        for (int i = runs.Count - 1; i >= 0; i--)
        {
            PageKey run = runs[i] as PageKey;
            lastRun = run;

            // The first run in the list has no predecessor, so nothing is appended after it
            // (spaceCount 0).
            int spaceCount = i - 1 >= 0 ?
                (runs[i - 1] as PageKey).GetSpaceCount() : 0;

            builder.Append(lastRun.GetText());
            builder.Append(new string(' ', spaceCount));
        }

        text = builder.ToString();
    }

    /// <summary>
    /// Forces right horizontal alignment only when the font's source is a CidFont, taking the
    /// current transform state when no state is passed. Any other font leaves the state unchanged.
    /// </summary>
    private void ApplyAlignment(string text, Font2 font, RenderContext2 state)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75894697));
        }

        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }

        if ((font as TextMetricsProxy).GetSource() is CidFont)
        {
            if (state == null)
            {
                state = GetTransform();
            }

            state.Set(HorizontalAlign2.Right);
        }
    }

    /// <summary>
    /// Cuts the text into PageKey runs, each holding its text without trailing spaces plus the
    /// number of spaces that followed it. A run is closed only at the first non-space after a
    /// stretch of spaces, and only when the direction differs from the pending run or the pending
    /// run already mixed both directions. The last character always closes the final run, so a
    /// non-empty text yields at least one run and an empty text yields none.
    /// </summary>
    private ArrayList SplitIntoRuns(string text, ushort[] charTypes)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }

        if (charTypes == null)
        {
            throw new Exception(StringResolver.Decode(-75895179));
        }

        ArrayList runs = new ArrayList();
        bool previousWasSpace = false;
        int spaceCount = 0;
        int runStart = 0;
        bool currentRightToLeft = false;
        bool containsRightToLeft = false;
        bool containsOther = false;

        for (int i = 0, count = charTypes.Length; i < count; i++)
        {
            // Code 2 counts as right-to-left and code 10 as a space; every other code counts as a
            // non-right-to-left character.
            bool isRightToLeft = charTypes[i] == 2;
            bool isSpace = charTypes[i] == 10;
            bool isLast = i == count - 1;

            if (isSpace)
            {
                spaceCount++;
            }
            else if (previousWasSpace)
            {
                // Trace "ab cd" with a, b not right-to-left and c, d right-to-left. At 'c',
                // currentRightToLeft is false and 'c' is right-to-left, so the direction has
                // changed and "ab" is closed with 1 space.
                bool directionChanged = (containsOther && containsRightToLeft) ||
                    (!isRightToLeft && currentRightToLeft) ||
                    (isRightToLeft && !currentRightToLeft);
                // The current-direction flag restarts after every space stretch, but the two
                // "contains" flags are cleared only when a run is actually closed.
                currentRightToLeft = false;

                if (directionChanged)
                {
                    // Length i - runStart - spaceCount drops the trailing spaces. In the "ab cd"
                    // trace: 3 - 0 - 1 = 2 gives "ab", and the next run starts at 'c'.
                    PageKey run = new PageKey(
                        text.Substring(runStart, i - runStart - spaceCount),
                        spaceCount);
                    runStart = i;
                    currentRightToLeft = false;
                    containsRightToLeft = false;
                    containsOther = false;

                    runs.Add(run);
                }

                spaceCount = 0;
            }

            // The +1 includes the current character. Continuing "ab cd": at 'd' the length is 4 -
            // 3 - 0 + 1 = 2, giving "cd". If the text ends in spaces, e.g. "ab ", the length is 2
            // - 0 - 1 + 1 = 2, giving "ab" with 1 space.
            if (isLast)
            {
                PageKey run = new PageKey(
                    text.Substring(runStart, i - runStart - spaceCount + 1),
                    spaceCount);
                runStart = i;
                runs.Add(run);
                spaceCount = 0;
            }

            if (!isSpace)
            {
                // These flags latch: once true they stay true until the run is closed and they are
                // cleared.
                currentRightToLeft = currentRightToLeft ? true : isRightToLeft;
                containsOther = containsOther ? containsOther : !isRightToLeft;
                containsRightToLeft = containsRightToLeft ? containsRightToLeft : isRightToLeft;
            }

            previousWasSpace = isSpace;
        }

        return runs;
    }

    /// <summary>
    /// Places a raster image. It returns null when PaintImageAt already drew it, and otherwise
    /// returns the encoder that was used. A named source is registered once with the current frame.
    /// When the encoder has no color space name, the source is replaced by the image factory's
    /// resolved version.
    /// </summary>
    private ImageSource EmitBlock(PointF position, ImageSource image, SizeF size, RenderContext2 state, RectangleF clip)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }

        if (PaintImageAt(position, image, size, state, clip))
        {
            return null;
        }

        SourceWrapper source = image as SourceWrapper;

        if (source.GetText() != null)
        {
            if (!currentFrame.GetMargins().GetNamedObjects().ContainsName(source.GetText()))
            {
                currentFrame.GetMargins().Register(source);
            }
        }

        if (source.GetInnerVp().GetColorSpaceName() == (ObjectUri)null)
        {
            source = aswd.GetImageFactory().Resolve(source) as SourceWrapper;
        }

        FrameImageEncoder encoder = source.GetInnerVp();

        // Position and size are converted from the current unit to points before the defaults
        // below, which are computed directly in points.
        position = RoundPoint(position);
        size = RoundSize(size);

        if (encoder == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }

        encoder.SetBitDepth(encoder.GetPixelFormat());
        if (state != null)
        {
            encoder.SetColorMode(state.GetColorMode());
        }

        state = state == null ? GetTransform() : state;

        ClipToRectangle(state, clip);

        // A zero or negative width or height falls back to the image's pixel dimension converted
        // to points; each axis is handled on its own.
        if (size.Width <= 0f)
        {
            size.Width = DrawingHelpers.ConvertUnits(image.GetWidth(), MeasureUnit.Pixel, MeasureUnit.Point);
        }

        if (size.Height <= 0f)
        {
            size.Height = DrawingHelpers.ConvertUnits(image.GetHeight(), MeasureUnit.Pixel, MeasureUnit.Point);
        }

        position = TransformPoint(position);

        // The transformed position is taken as the top edge, so the image height is subtracted to
        // reach the bottom-left corner. The translate-then-scale matrix then maps the unit image
        // square onto the requested box.
        position.Y -= size.Height;
        Transform2D transform = new Transform2D();
        transform.Translate(position.X, position.Y);
        transform.Scale(size.Width, size.Height);

        WriteNameOperator(transform);
        WriteStringLiteral(encoder.GetColorSpaceName());
        EndClipIfNeeded(state);
        Emit();

        // The source registered here is the resolved one when the factory replaced it above.
        currentFrame.GetMargins().Register(source);

        return encoder;
    }

    /// <summary>
    /// Places a metafile as reusable content. The first draw renders the metafile into a frame and
    /// stores it on the encoder through SetColorProfile, and later draws reuse that stored frame.
    /// It returns the input image, or null when PaintImageAt handled the draw.
    /// </summary>
    private ImageSource EmitMetafile(PointF position, ImageSource image, SizeF size, RenderContext2 state, RectangleF clip)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }

        Metafile metafile = image.GetMetafile();
        if (metafile == null)
        {
            throw new Exception(StringResolver.Decode(-75895260));
        }

        if (PaintImageAt(position, image, size, state, clip))
        {
            return null;
        }

        SourceWrapper source = image as SourceWrapper;
        FrameImageEncoder encoder = source.GetInnerVp();

        if (encoder.GetColorSpaceName() == (ObjectUri)null)
        {
            source = aswd.GetImageFactory().Resolve(source) as SourceWrapper;
            encoder = source.GetInnerVp();
        }

        SizeF metafileSize = GetScaledSize(metafile);

        float width = size.Width;
        float height = size.Height;

        // The aspect ratio fills in whichever dimension is missing. Example: a scaled size of
        // 200x100 gives a ratio of 2, so a request of width 0 and height 50 becomes width 100.
        float aspectRatio = metafileSize.Width / metafileSize.Height;

        // When both dimensions are missing, the scaled pixel size is converted to points; when
        // both are given, they are used as they are.
        if (width <= 0f && height <= 0f)
        {
            size.Width = DrawingHelpers.FromPixels(metafileSize.Width, MeasureUnit.Point);
            size.Height = DrawingHelpers.FromPixels(metafileSize.Height, MeasureUnit.Point);
        }
        else if (width <= 0f)
        {
            size.Width = size.Height * aspectRatio;
        }
        else if (height <= 0f)
        {
            size.Height = size.Width / aspectRatio;
        }

        DrawingElement content = null;

        if (!encoder.HasColorProfile())
        {
            content = CreateImageObject(metafile, metafileSize);

            encoder.SetColorProfile(content);
        }
        else
        {
            content = encoder.GetColorProfile();
        }

        DrawLayoutAt(
            position,
            size,
            (ContentBlock)content,
            state,
            clip);

        return image;
    }

    /// <summary>
    /// Creates a frame of the given size and replays the metafile into the frame's renderer,
    /// storing the result as the frame's content. The renderer is disposed even if rendering
    /// throws.
    /// </summary>
    private DrawingElement CreateImageObject(Metafile metafile, SizeF size)
    {
        if (metafile == null)
        {
            throw new Exception(StringResolver.Decode(-75894824));
        }

        DrawingElement element = (DrawingElement)aswd.CreateFrame(size);

        MetafileRenderer2 renderer = new MetafileRenderer2(new LayeredGraphics(aswd, element.GetRenderer()), metafile);

        try
        {
            renderer.TryRender();

            element.SetContent(renderer.GetResult());
        }
        finally
        {
            ((IDisposable)renderer).Dispose();
        }

        return element;
    }

    /// <summary>
    /// Works like CreateImageObject, but first enables anti-aliasing and copies the state's render
    /// options onto the frame renderer. The state is also passed to both the graphics wrapper and
    /// the renderer, so it must not be null.
    /// </summary>
    private DrawingElement CreateStyledImageObject(Metafile metafile, SizeF size, RenderContext2 state)
    {
        if (metafile == null)
        {
            throw new Exception(StringResolver.Decode(-75894824));
        }

        DrawingElement element = (DrawingElement)aswd.CreateFrame(size);

        element.GetRenderer().SetAntiAlias(true);
        element.GetRenderer().SetFillRenderOptions(state.GetRenderOptions());

        MetafileRenderer2 renderer = new MetafileRenderer2(new LayeredGraphics(aswd, element.GetRenderer(), state), metafile, state);

        try
        {
            renderer.TryRender();

            element.SetContent(renderer.GetResult());
        }
        finally
        {
            ((IDisposable)renderer).Dispose();
        }

        return element;
    }

    /// <summary>
    /// Replays the metafile through a graphics wrapper with no target context, using only the given
    /// state; nothing is returned.
    /// </summary>
    private void DrawMetafile(Metafile metafile, RenderContext2 state)
    {
        if (metafile == null)
        {
            throw new Exception(StringResolver.Decode(-75894824));
        }

        MetafileRenderer2 renderer = new MetafileRenderer2(new LayeredGraphics(aswd, (IGraphicsContext)null, state), metafile, state);

        try
        {
            renderer.TryRender();
        }
        finally
        {
            ((IDisposable)renderer).Dispose();
        }
    }

    /// <summary>
    /// Has the same body as DrawMetafile: a replay with no target context, with the renderer
    /// disposed in finally.
    /// </summary>
    private void PaintMetafile(Metafile metafile, RenderContext2 state)
    {
        if (metafile == null)
        {
            throw new Exception(StringResolver.Decode(-75894824));
        }

        MetafileRenderer2 renderer = new MetafileRenderer2(new LayeredGraphics(aswd, (IGraphicsContext)null, state), metafile, state);

        try
        {
            renderer.TryRender();
        }
        finally
        {
            ((IDisposable)renderer).Dispose();
        }
    }

    /// <summary>
    /// Base stroke state: cropping mode, width 1, butt caps and anti-aliasing. CreateLineStyle
    /// starts from this state and then overrides color and style.
    /// </summary>
    private RenderContext2 CreateDefaultStroke()
    {
        RenderContext2 state = aswd.CreateGraphicsState();
        state.Set(RenderMode.Cropping);
        state.SetLineWidth(1f);
        state.Set(LocalLineCapStyle.ButtCap);
        state.SetAntiAlias(true);
        return state;
    }

    private RenderContext2 CreateLineStyle(ColorPalette2 palette)
    {
        RenderContext2 state = CreateDefaultStroke();
        state.SetStrokeColor(palette.GetColor());
        state.Set(palette.GetStyle());
        return state;
    }

    private RenderContext2 CreateColorStroke(Color color)
    {
        RenderContext2 state = CreateColorStrokeOrFill(color, false);
        return state;
    }

    /// <summary>
    /// useFillColor chooses whether the color becomes the fill color or the stroke color; every
    /// other setting matches CreateDefaultStroke.
    /// </summary>
    private RenderContext2 CreateColorStrokeOrFill(Color color, bool useFillColor)
    {
        RenderContext2 state = aswd.CreateGraphicsState();

        state.Set(RenderMode.Cropping);

        if (useFillColor)
        {
            state.Set((ColorValue)color);
        }
        else
        {
            state.SetStrokeColor((ColorValue)color);
        }

        state.SetLineWidth(1f);
        state.Set(LocalLineCapStyle.ButtCap);
        state.SetAntiAlias(true);

        return state;
    }

    private RenderContext2 CreateBorderStyle(Color borderColor, Color fillColor)
    {
        RenderContext2 state = aswd.CreateGraphicsState();

        state.Set(RenderMode.Cropping);

        // The fill color is applied only when fillColor is not empty.
        if (!fillColor.IsEmpty)
        {
            state.Set((ColorValue)fillColor);
        }

        if (!borderColor.IsEmpty)
        {
            state.SetStrokeColor((ColorValue)borderColor);
        }

        state.SetLineWidth(1f);
        state.Set(LocalLineCapStyle.ButtCap);
        state.SetAntiAlias(true);

        return state;
    }

    /// <summary>
    /// Returns the parent of currentFrame rather than currentFrame itself, and throws through
    /// GetParentContainer when currentFrame is null.
    /// </summary>
    private ILayoutMetrics GetRootContainer()
    {
        ILayoutMetrics container = GetParentContainer(currentFrame);
        return container;
    }

    private ILayoutMetrics GetParentContainer(ILayoutMetrics metrics)
    {
        if (metrics == null)
        {
            throw new Exception(StringResolver.Decode(-75894800));
        }

        return metrics.GetParentMetrics();
    }

    /// <summary>
    /// This and the next three checks return false for a null state instead of throwing.
    /// </summary>
    private bool IsFullBreak(RenderContext2 state)
    {
        bool result = false;
        if (state != null)
        {
            result = state.GetRenderMode() == RenderMode.FullBreak;
        }

        return result;
    }

    private bool IsMultiLineBreak(RenderContext2 state)
    {
        bool result = false;
        if (state != null)
        {
            result = state.GetRenderMode() == RenderMode.MultiLineTextBreak;
        }

        return result;
    }

    private bool IsCropping(RenderContext2 state)
    {
        bool result = false;
        if (state != null)
        {
            result = state.GetRenderMode() == RenderMode.Cropping;
        }

        return result;
    }

    private bool IsNone(RenderContext2 state)
    {
        bool result = false;
        if (state != null)
        {
            result = state.GetRenderMode() == RenderMode.None;
        }

        return result;
    }

    /// <summary>
    /// Packs the start and end colors as six RGB bytes, start first, with alpha dropped. Example:
    /// red to blue gives 255,0,0,0,0,255.
    /// </summary>
    private VersionedFlags CreateColorPalette(Color startColor, Color endColor)
    {
        VersionedFlags palette = VersionedFlags.Create();
        palette.WriteBytes(new byte[] { startColor.R, startColor.G, startColor.B, endColor.R, endColor.G, endColor.B });
        return palette;
    }

    /// <summary>
    /// Builds a DeviceRGB axial shading driven by the palette function, with its axis taken from
    /// the gradient mode over the bounds rounded outward to whole numbers.
    /// </summary>
    private ResourceNode CreateAxialShading(VersionedFlags function, IGradientBrush gradient, RectangleF bounds, RenderContext2 state)
    {
        if (function == null)
        {
            throw new Exception(StringResolver.Decode(-75894894));
        }

        ResourceNode shading = aswd.CreateShadingByKind(ShadingKind.AxialShading) as ResourceNode;
        shading.SetOwner(ColorSpaceKind.DeviceRGB);
        shading.Header((CompositeBase)function);

        Point start = Point.Empty;
        Point end = Point.Empty;
        Rectangle rect = Rectangle.Ceiling(bounds);

        switch (gradient.GradientMode())
        {
            case LinearGradientMode.Horizontal:

                // Horizontal runs across the middle row. Example: rect (10,20,100,40) gives
                // (10,40) to (110,40). A mode not listed leaves both points at the origin.
                start = new Point(rect.X, rect.Y + rect.Height / 2);
                end = new Point(rect.X + rect.Width, rect.Y + rect.Height / 2);

                break;

            case LinearGradientMode.Vertical:

                start = new Point(rect.X + rect.Width / 2, rect.Y);
                end = new Point(rect.X + rect.Width / 2, rect.Y + rect.Height);

                break;

            case LinearGradientMode.ForwardDiagonal:

                start = new Point(rect.X, rect.Y);
                end = new Point(rect.X + rect.Width, rect.Y + rect.Height);

                break;

            case LinearGradientMode.BackwardDiagonal:

                start = new Point(rect.X + rect.Width, rect.Y);
                end = new Point(rect.X, rect.Y + rect.Height);

                break;
        }

        // When the state is a DefaultPen carrying a transform, both axis ends are transformed and
        // rounded up before device mapping.
        DefaultPen pen = state as DefaultPen;

        if (pen != null && pen.Transform() != null)
        {
            // rotate the gradient with the pen transformation
            PointF[] points = new PointF[] { start, end };

            TransformPoints(pen.Transform().Matrix(), points);

            start = Point.Ceiling(points[0]);
            end = Point.Ceiling(points[1]);
        }

        // Device mapping is applied last, after any pen transform.
        start = TransformDevicePoint(start);
        end = TransformDevicePoint(end);

        // Coordinates are ordered x0, y0, x1, y1.
        shading.Body(new PdfArray(new int[] { start.X, start.Y, end.X, end.Y }));
        shading.Footer(new PdfArray());

        // Reads the state's fill as a GradientFill2; its gamma correction and angle scalable
        // values fill the footer array in that order.
        GradientFill2 fill = state.GetFill() as GradientFill2;

        shading.Footer().AddItem(new ConfigEntry(fill.GammaCorrection()));
        shading.Footer().AddItem(new ConfigEntry(fill.AngleScalable()));

        return shading;
    }

    /// <summary>
    /// Wraps the pattern in a DocumentContext whose locator comes from aswd, writes it through a
    /// BlockWriter2, and registers that writer via the current frame's GetMargins so it goes out
    /// with the page.
    /// </summary>
    private DocumentContext CreatePattern(TargetBinding pattern)
    {
        if (pattern == null)
        {
            throw new Exception(StringResolver.Decode(-75894860));
        }

        DocumentContext context = new DocumentContext(pattern);
        context.SetLocatorFromSource(aswd);

        BlockWriter2 writer = new BlockWriter2();
        writer.WriteBlock(context);

        currentFrame.GetMargins().Register(writer);

        return context;
    }

    /// <summary>
    /// Writes the pattern name, then the context's locator, each followed by the same fixed token
    /// sequence; the locator is created on demand.
    /// </summary>
    private void WritePatternInfo(DocumentContext context)
    {
        if (context == null)
        {
            throw new Exception(StringResolver.Decode(-75894860));
        }

        ObjectUri patternName = new ObjectUri(StringResolver.Decode(-75622437));

        WriteRaw(patternName.ToString());
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(StringResolver.Decode(-75525986));
        WriteRaw(StringResolver.Decode(-75751888));
        WriteRaw(context.GetOrCreateLocator().ToString());
        WriteRaw(StringResolver.Decode(-75665965));
        WriteRaw(StringResolver.Decode(-75525696));
        WriteRaw(StringResolver.Decode(-75751888));
    }

    /// <summary>
    /// Writes the same token sequence as WritePatternInfo around the element's id, then registers
    /// the element with the current frame. A null element writes nothing.
    /// </summary>
    private void WriteEntryInfo(LayoutElementBase element)
    {
        if (element != null)
        {
            WriteRaw(StringResolver.Decode(-75671065));
            WriteRaw(StringResolver.Decode(-75622437));
            WriteRaw(StringResolver.Decode(-75665965));
            WriteRaw(StringResolver.Decode(-75525986));
            WriteRaw(StringResolver.Decode(-75751888));
            WriteRaw(StringResolver.Decode(-75671065));
            WriteRaw((element as IIdentified).GetId());
            WriteRaw(StringResolver.Decode(-75665965));
            WriteRaw(StringResolver.Decode(-75525696));
            WriteRaw(StringResolver.Decode(-75751888));

            currentFrame.GetMargins().Register(element as IIdentified);
        }
    }

    /// <summary>
    /// Does nothing without a fill. Otherwise it runs palette, shading, pattern, registration and
    /// pattern reference in sequence, each step consuming the previous result.
    /// </summary>
    private void PaintGradientFill(RenderContext2 state, RectangleF bounds)
    {
        if (state == null || state.GetFill() == null)
        {
            return;
        }

        GradientFill2 gradient = state.GetFill() as GradientFill2;

        VersionedFlags palette = CreateColorPalette(gradient.StartColor(), gradient.EndColor());
        ResourceNode shading = CreateAxialShading(palette, gradient, bounds, state);

        TargetBinding pattern = aswd.CreatePattern(PatternKind.ShadingPattern) as TargetBinding;
        pattern.Target(shading);

        DocumentContext context = CreatePattern(pattern);

        WritePatternInfo(context);
    }

    /// <summary>
    /// A LayoutAdapter fill takes priority and returns early; a gradient fill is used only when the
    /// fill is not a layout.
    /// </summary>
    private void PaintImage(RenderContext2 state, RectangleF bounds)
    {
        if (state != null && state.GetFill() != null)
        {
            LayoutAdapter layout = state.GetFill() as LayoutAdapter;
            GradientFill2 gradient = state.GetFill() as GradientFill2;

            if (layout != null)
            {
                // A layout that already has bounds keeps the given location but takes its size
                // from the fill; a layout without bounds adopts the given bounds.
                if (!layout.Bounds().IsEmpty)
                {
                    bounds.Size = state.GetFill().GetSize();
                }
                else
                {
                    layout.SetBounds(bounds);
                }

                LayoutElementBase element = CreateFrameHandle(layout, bounds);

                PointF location = new PointF(bounds.Location.X, bounds.Location.Y);
                location = PositionLineInFrame(location, bounds, layout);

                ((IGradientBrush2)element).SetLocation(location);
                // The renderer's mode is switched to Cartesian only while the layout is drawn,
                // then restored.
                FillStyle previousMode = element.GetRenderer().GetPen();
                element.GetRenderer().QualityMode(FillStyle.Cartesian);

                location.Y = location.Y + layout.Dimensions().Height;

                RectangleF clip = RectangleF.Empty;

                clip.Width = bounds.Size.Width;
                // The negative height makes the clip extend back up from the shifted location.
                // Example: location Y 100 and layout height 50 move Y to 150, and a height of -50
                // then covers 100 to 150.
                clip.Height = bounds.Size.Height * -1f;

                clip.Location = location;

                (element.GetRenderer() as DocumentLayout).WriteImageAt(location, bounds.Size, (ContentBlock)layout.Target(), GetTransform(), clip);

                element.GetRenderer().QualityMode(previousMode);

                WriteEntryInfo(element);

                return;
            }

            if (gradient != null)
            {
                gradient.SetBounds(bounds);
                PaintGradientFill(state, bounds);
            }
        }
    }

    /// <summary>
    /// Returns quietly when there is no state or no fill color, and throws on empty bounds.
    /// </summary>
    private void PaintClippedRegion(RectangleF bounds, RenderContext2 state)
    {
        if (state == null || state.GetFillColor().IsEmpty())
        {
            return;
        }

        if (bounds == RectangleF.Empty)
        {
            throw new Exception(StringResolver.Decode(-75894955));
        }

        bounds = TransformRectangle(bounds);

        BeginClipPath(state);
        WriteRectangleOperator(bounds);

        // The stroke color is swapped for the fill color so WriteCellValue writes the fill color,
        // then restored before WriteStroke.
        ColorValue originalStrokeColor = state.GetStrokeColor();

        state.SetStrokeColor(state.GetFillColor());
        WriteEndPath();

        WriteCellValue(state, state.GetStrokeColor());
        WriteEvenOddOperator(state);

        state.SetStrokeColor(originalStrokeColor);

        WriteStroke();

        Emit();
    }

    /// <summary>
    /// Translates by X and by negated Y, turning a downward Y into the stream's upward axis.
    /// </summary>
    private void PushFlippedTransform(PointF location)
    {
        Transform2D transform = new Transform2D();
        transform.Translate(location.X, -location.Y);

        WriteNameOperator(transform);
    }

    /// <summary>
    /// Tiles the image row by row, moving to a new row only after x passes the available width, so
    /// the last tile in a row may overhang. Example: width 100 and tile width 40 draw at 0, 40 and
    /// 80, then wrap at 120. It returns the full available area whatever the tile count.
    /// </summary>
    private SizeF MeasureTiledSize(ImageSource image)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }

        float x = 0f;
        float y = 0f;

        while (y < AvailableHeight())
        {
            DrawBitmap(new PointF(x, y), image);
            x += image.GetWidth();

            if (x > AvailableWidth())
            {
                x = 0f;
                y += image.GetHeight();
            }
        }

        return new SizeF(AvailableWidth(), AvailableHeight());
    }

    private SizeF CenterTile(ImageSource image)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }

        // Offsets become negative when the image is larger than the area, centering it with
        // overhang on both sides.
        float x = (AvailableWidth() - image.GetWidth()) / 2f;
        float y = (AvailableHeight() - image.GetHeight()) / 2f;

        DrawBitmapAtSized(new PointF(x, y), image, new SizeF(image.GetWidth(), image.GetHeight()));

        return new SizeF(image.GetWidth(), image.GetHeight());
    }

    private SizeF FillArea(ImageSource image)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }

        // Stretches the image over the whole available area from the origin.
        SizeF size = new SizeF(AvailableWidth(), AvailableHeight());

        DrawBitmapAtSized(new PointF(0f, 0f), image, size);

        return size;
    }

    /// <summary>
    /// Removes every match of a fixed pattern; a null input throws.
    /// </summary>
    internal static string RemoveMatches(string text)
    {
        if (text == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        return Regex.Replace(text, StringResolver.Decode(-75895031), string.Empty);
    }

    /// <summary>
    /// These Round helpers do no rounding; they only convert each component from the current unit
    /// to points.
    /// </summary>
    private PointF RoundPoint(PointF point)
    {
        point.X = ConvertToPoints(point.X);
        point.Y = ConvertToPoints(point.Y);
        return point;
    }

    private SizeF RoundSize(SizeF size)
    {
        size.Width = ConvertToPoints(size.Width);
        size.Height = ConvertToPoints(size.Height);
        return size;
    }

    private RectangleF RoundRectangle(RectangleF rectangle)
    {
        rectangle.X = ConvertToPoints(rectangle.X);
        rectangle.Y = ConvertToPoints(rectangle.Y);
        rectangle.Width = ConvertToPoints(rectangle.Width);
        rectangle.Height = ConvertToPoints(rectangle.Height);
        return rectangle;
    }

    /// <summary>
    /// GetBrush supplies the current measurement unit; values already in points pass through
    /// unchanged.
    /// </summary>
    private float ConvertToPoints(float value)
    {
        if (GetBrush() == MeasureUnit.Point)
        {
            return value;
        }

        return DrawingHelpers.ConvertUnits(value, GetBrush(), MeasureUnit.Point);
    }

    private float ConvertFromPoints(float value)
    {
        if (GetBrush() == MeasureUnit.Point)
        {
            return value;
        }

        return DrawingHelpers.ConvertUnits(value, MeasureUnit.Point, GetBrush());
    }

    /// <summary>
    /// An unset (default) alignment becomes Right for a right-to-left state and Left otherwise.
    /// </summary>
    protected HorizontalAlign2 GetAlignment(RenderContext2 state)
    {
        HorizontalAlign2 alignment = state == null ? HorizontalAlign2.Left : state.GetHorizontalAlignment();
        if (alignment == default(HorizontalAlign2))
        {
            alignment = state.IsRightToLeft() ? HorizontalAlign2.Right : HorizontalAlign2.Left;
        }

        return alignment;
    }

    protected EditMode GetVerticalAlignment(RenderContext2 state)
    {
        if (state == null)
        {
            return EditMode.Top;
        }

        return state.GetVerticalAlign();
    }

    /// <summary>
    /// Returns the state's inner margins, or Zero when there is no state or the state holds that
    /// same Zero instance, compared by reference.
    /// </summary>
    protected Margins2 GetFillBrush(RenderContext2 state)
    {
        Margins2 margins = Margins2.Zero();
        if (state != null)
        {
            margins = ReferenceEquals(state.GetInnerMargins(), Margins2.Zero()) ? margins : state.GetInnerMargins();
        }

        return margins;
    }

    /// <summary>
    /// Returns the state's color scheme, or a new empty one for a null state.
    /// </summary>
    private ColorScheme GetLineSpacing(RenderContext2 state)
    {
        if (state == null)
        {
            return ColorScheme.CreateEmpty();
        }

        return state.GetColorScheme();
    }

    /// <summary>
    /// Outer-margin counterpart of GetFillBrush, following the same Zero fallback.
    /// </summary>
    protected Margins2 GetPenBrush(RenderContext2 state)
    {
        Margins2 margins = Margins2.Zero();
        if (state != null)
        {
            margins = ReferenceEquals(state.GetOuterMargins(), Margins2.Zero()) ? margins : state.GetOuterMargins();
        }

        return margins;
    }

    /// <summary>
    /// Returns a line height in points. The font's height is first converted to the current unit so
    /// it can be compared with the state's value, which is in that unit, and the state value wins
    /// unless it equals DefaultPen.UnsetValue(). Example: in points, a font height of 14 with an
    /// unset state returns 14.
    /// </summary>
    protected float GetLineWidth(Font2 font, RenderContext2 state)
    {
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }

        float lineHeight = ConvertFromPoints(font.LineHeight());
        if (state != null)
        {
            lineHeight = state.GetLineHeight() == DefaultPen.UnsetValue() ? lineHeight : state.GetLineHeight();
        }

        return ConvertToPoints(lineHeight);
    }

    private SizeF GetScaledSize(Metafile metafile)
    {
        if (metafile == null)
        {
            throw new Exception(StringResolver.Decode(-75894824));
        }

        Size imageSize = metafile.Size;
        // Each ratio is capped at 1, so a higher-resolution metafile is shrunk but never enlarged.
        // Example: 1000 px at 300 dpi against 96 gives 0.32, rounded up to 320.
        float horizontalRatio = Math.Min(aswh.HorizontalResolution / metafile.HorizontalResolution, 1f);
        float verticalRatio = Math.Min(aswh.VerticalResolution / metafile.VerticalResolution, 1f);

        SizeF scaledSize = SizeF.Empty;

        scaledSize.Width = (float)Math.Ceiling(imageSize.Width * horizontalRatio);
        scaledSize.Height = (float)Math.Ceiling(imageSize.Height * verticalRatio);

        return scaledSize;
    }

    /// <summary>
    /// Returns the metafile's own width and height without resolution scaling, unlike
    /// GetScaledSize.
    /// </summary>
    private SizeF GetMetafileSize(Metafile metafile)
    {
        if (metafile == null)
        {
            throw new Exception(StringResolver.Decode(-75894824));
        }

        SizeF size = new SizeF(metafile.Width, metafile.Height);
        return size;
    }
}
