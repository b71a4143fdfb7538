/*
 * Draws one fixed-layout page onto a PDF page canvas by walking its markup objects. RenderCanvas
 * walks nested canvases, applying each canvas's transforms, clip and opacity, and passes every
 * path to RenderPath and every glyph run to RenderGlyphs. Visual brushes lead back into the same
 * three methods. Each of these pushes a drawing state on entry and pops it on exit. Instance
 * fields carry state between calls: the current canvas for resource lookup, the last applied
 * transform, the glyph map of the most recent font, the tiled-image count and the opacity stack.
 * Markup coordinates and lengths are converted through ToPoints, and resource references are
 * resolved by FindResource.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Serialization;

/// <summary>
/// Each instance is bound to one page and keeps mutable state in its fields between calls, so two
/// overlapping calls on the same instance would see and change each other's state.
/// </summary>
internal sealed class XamlCanvasRenderer : IDisposable
{
    /// <summary>
    /// Only the canvas is checked for null. The package is stored as given and is first used when a
    /// font, image or resource dictionary part has to be read.
    /// </summary>
    public XamlCanvasRenderer(PdfPage4 canvas, PackageReader3 package)
    {
        if (canvas == null)
        {
            throw new System.ArgumentNullException("canvas");
        }
        this.page = canvas;
        // Captured once. Later state pushes, matrix writes and clips go to this record, while page
        // is kept for its size, its document and its annotation list.
        this.context = canvas.GetCurrentRecord();
        // Every ToPoints call goes through this converter, which is built with 96. Changing the
        // value rescales every coordinate, stroke width, dash length and font size that the
        // renderer produces.
        this.dpiConverter = new DpiConverter(96f);
        this.package = package;
    }

    internal PageCanvas GetContext()
    {
        return this.context;
    }

    /// <summary>
    /// The font cache also serves as the image registry. RenderPath stores image frames in its font
    /// registry under keys from EncodeImage, so SetFontCache must be called before a path with an
    /// untiled image fill is drawn; otherwise IsImageCached dereferences null.
    /// </summary>
    internal PdfDocument2 GetFontCache()
    {
        return this.fontCache;
    }

    internal void SetFontCache(PdfDocument2 value)
    {
        this.fontCache = value;
    }

    /// <summary>
    /// The collection comes from a static accessor on PdfDocument2, not from this instance. Fonts
    /// that CreateFont adds with AddMemoryFont therefore stay in that shared collection after the
    /// renderer is gone.
    /// </summary>
    internal PrivateFontCollection GetPrivateFonts()
    {
        return PdfDocument2.GetPrivateFonts();
    }

    internal FlagHolder GetStyleStack()
    {
        return this.styleStack;
    }

    internal void SetStyleStack(FlagHolder value)
    {
        this.styleStack = value;
    }

    /// <summary>
    /// Draws one glyph run. It pushes a state, applies opacity and transforms, and builds the font,
    /// which also sets glyphMap for the index lookups below. It derives alignment from the bidi
    /// level, lifts the origin off the baseline, picks a brush and an optional bold pen, and
    /// applies the clip and italic-simulation state. It then draws through one of three routes: the
    /// cluster-map rewrite, the single-entry advance route through DrawGlyphRun, or a plain
    /// DrawString (character by character when the run is sideways). Origin, em size and
    /// UnicodeString of the Glyphs object may be changed in place.
    /// </summary>
    public void RenderGlyphs(Glyphs glyphs, PageCanvas draw2D)
    {
        RenderContext savedState = draw2D.PushState();
        // An element opacity below 1 is passed to WriteFontSize on the shared context. An opacity
        // of exactly 1 writes nothing, so the value inherited from the enclosing canvas stays in
        // effect.
        if (glyphs.Opacity < 1.0)
        {
            this.GetContext().WriteFontSize((float)glyphs.Opacity);
        }
        // A transform may be six inline numbers or a staticResource reference to a
        // MatrixTransform. The reference is looked up first, and the lookup must succeed because
        // the result is dereferenced directly.
        if (glyphs.RenderTransform != null)
        {
            string transform = glyphs.RenderTransform;
            Matrix matrix;
            if (transform.Contains("staticResource"))
            {
                matrix = this.ParseMatrix((this.FindResource(transform) as MatrixTransform).Matrix);
            }
            else
            {
                matrix = this.ParseMatrix(transform);
            }
            float[] elements = matrix.Elements;
            // The matrix is applied as a real transform when no tiled image fill has been drawn
            // yet by this instance, when the run sits at origin (0,0), or when the x-scale is 0.
            // Otherwise only the scale is folded into the run. For matrix 2,0,0,3,… with origin
            // (10,20) and em size 12, the run becomes origin (20,60) with em size 24, and the
            // translation part is not used.
            if (this.tiledImageCount == 0 || (glyphs.OriginX == 0.0 && glyphs.OriginY == 0.0) || elements[0] == 0f)
            {
                this.ApplyTransform(transform);
            }
            else
            {
                glyphs.OriginX = glyphs.OriginX * elements[0];
                glyphs.OriginY = glyphs.OriginY * elements[3];
                glyphs.FontRenderingEmSize = glyphs.FontRenderingEmSize * elements[0];
            }
        }
        // A nested RenderTransform element gets its own pushed state, popped before savedState.
        RenderContext glyphState = null;
        if (glyphs.GlyphsRenderTransform != null)
        {
            glyphState = draw2D.PushState();
            this.ApplyTransform(glyphs.GlyphsRenderTransform.MatrixTransform.Matrix);
        }
        // Auto sizing is switched off on the target canvas before any text is drawn. DrawGlyphRun
        // switches it off on the context as well.
        draw2D.UseAutoSize = false;
        // Nothing is drawn when the run has neither text nor indices, or when its em size is zero
        // or negative. In that case only the opacity and transform steps above take effect before
        // the state is restored.
        if ((glyphs.UnicodeString != null || glyphs.Indices != null) && glyphs.FontRenderingEmSize > 0.0)
        {
            // The origin is converted to points once, here, so the later offsets (descent, leading
            // and advances) are all added in points.
            PointF origin = new PointF(this.ToPoints(glyphs.OriginX), this.ToPoints(glyphs.OriginY));
            // baselineY keeps the y value before the descent shift. DrawGlyphRun and the
            // single-entry advance route compare it with the page height to decide how to place
            // text.
            this.baselineY = origin.Y;
            MeasuredText font = this.CreateFont(glyphs);
            // A missing or non-numeric BidiLevel leaves 0, which is handled like any even level.
            // Odd levels (1, 3, …) enable the paragraph format and right-align the run; even
            // levels keep the default format.
            int bidiLevel = 0;
            int.TryParse(glyphs.BidiLevel, out bidiLevel);
            Paragraph2 format = new Paragraph2();
            format.SetLocked(true);
            if (glyphs.UnicodeString != null && TextValue.IsRightToLeft(glyphs.UnicodeString))
            {
                string unicodeString = glyphs.UnicodeString;
                ushort[] charTypes = new ushort[unicodeString.Length];
                KernelNativeMethods.GetStringTypeExW(2048u, CharClasses.CT_TYPE2, unicodeString, unicodeString.Length, charTypes);
                if (bidiLevel % 2 != 0)
                {
                    format.SetEnabled(true);
                    format.SetAlignment(TextAlignment.Right);
                }
            }
            else if (bidiLevel % 2 != 0)
            {
                format.SetEnabled(true);
                format.SetAlignment(TextAlignment.Right);
            }
            // Descent and leading come from the font container for the chosen format. Descent is
            // also handed to DrawGlyphRun, where it serves as a margin above the page bottom.
            float descent = font.GetContainer().GetDescent(format);
            float leading = font.GetContainer().GetLeading(format);
            // The drawing point moves up by descent plus leading: a baseline at y 700 with descent
            // 3 and leading 1 is drawn from y 696. Sideways runs keep the baseline value because
            // they swap axes when drawn.
            if (!glyphs.IsSideways)
            {
                origin.Y -= descent + leading;
            }
            CloneableNode brush = this.CreateBrush(glyphs.Fill);
            // A literal fill color with alpha below 255 also passes alpha/255 to WriteFontSize;
            // alpha 128 gives about 0.502. Resource and DynamicResource fills are not color text
            // and skip this step.
            if (glyphs.Fill != null && !glyphs.Fill.Contains("staticResource") && !glyphs.Fill.Contains("DynamicResource"))
            {
                DeviceColor fillColor = new DeviceColor(ColorTranslator.FromHtml(glyphs.Fill));
                if (fillColor.GetAlphaByte() != 255)
                {
                    float alpha = fillColor.GetAlphaByte() / 255f;
                    this.GetContext().WriteFontSize(alpha);
                }
            }
            Pen2 boldPen = null;
            bool boldSimulation = false;
            // The child fill element is consulted only when the Fill attribute is absent. An image
            // or visual brush there leaves brush as CreateBrush(null) returned it, which is null.
            if (glyphs.Fill == null && glyphs.GlyphsFill != null)
            {
                if (glyphs.GlyphsFill.Item is ColorBrushElement)
                {
                    brush = new ColorStyle((DeviceColor)this.ParseColor((glyphs.GlyphsFill.Item as ColorBrushElement).Color));
                }
                else if (glyphs.GlyphsFill.Item is LinearGradientBrush2)
                {
                    brush = this.CreateLinearGradient(glyphs.GlyphsFill.Item as LinearGradientBrush2);
                }
                else if (glyphs.GlyphsFill.Item is RadialGradientBrush)
                {
                    brush = this.CreateRadialGradient(glyphs.GlyphsFill.Item as RadialGradientBrush);
                }
            }
            // Bold is simulated only when it is requested and the resolved font's full name lacks
            // "Bold", so a bold face is not thickened again. The pen is built from the fill brush
            // with DashScale(0.3f) and is later passed together with the brush to DrawString.
            if ((glyphs.StyleSimulations == XpsFontStyleSimulation.BoldSimulation || glyphs.StyleSimulations == XpsFontStyleSimulation.BoldItalicSimulation) && !font.GetContainer().FullName.Contains("Bold"))
            {
                boldSimulation = true;
                boldPen = new Pen2(brush);
                boldPen.DashScale(0.3f);
            }
            // The clip is parsed with ParsePathData, which also resets and sets hasLineSegments
            // for the clip data. The test below depends on that value.
            if (glyphs.Clip != null)
            {
                BezierPath clipPath = this.ParsePathData(glyphs.Clip);
                PointF[] scaledPoints = new PointF[clipPath.GetPoints().Length];
                float secondX = 0f;
                float thirdX = 0f;
                float fourthX = 0f;
                Matrix clipMatrix = null;
                // Only an inline RenderTransform is used to scale the clip. A resource reference
                // leaves clipMatrix null and the clip points as parsed.
                if (glyphs.RenderTransform != null)
                {
                    string clipTransform = glyphs.RenderTransform;
                    if (!clipTransform.Contains("staticResource"))
                    {
                        clipMatrix = this.ParseMatrix(clipTransform);
                    }
                }
                for (int index = 0; index < clipPath.GetPoints().Length; index++)
                {
                    // Points are scaled by the matrix's x and y scale only, and only when the
                    // transform has no translation.
                    if (clipMatrix != null && clipMatrix.OffsetX == 0f && clipMatrix.OffsetY == 0f)
                    {
                        scaledPoints[index].X = clipPath.GetPoints()[index].X * clipMatrix.Elements[0];
                        scaledPoints[index].Y = clipPath.GetPoints()[index].Y * clipMatrix.Elements[3];
                    }
                    // The x values of points 1, 2 and 3 are kept so that a rectangle with vertical
                    // sides can be recognised below.
                    if (index == 1)
                    {
                        secondX = clipPath.GetPoints()[index].X;
                    }
                    else if (index == 2)
                    {
                        thirdX = clipPath.GetPoints()[index].X;
                    }
                    else if (index == 3)
                    {
                        fourthX = clipPath.GetPoints()[index].X;
                    }
                }
                if (clipMatrix != null)
                {
                    clipPath = new BezierPath(scaledPoints, clipPath.GetPointTypes());
                }
                // The clip is applied when point 1 lies at a different x than point 0, points 1
                // and 2 share an x, and point 3 returns to the x of point 0 (M0,0 L100,0 L100,50
                // L0,50 Z gives 0≠100, 100=100, 0=0). It is also applied when the clip data has no
                // L segment at all. Any other clip shape is not applied to glyphs.
                if ((clipPath.GetPoints()[0].X != secondX && secondX == thirdX && fourthX == clipPath.GetPoints()[0].X) || !this.hasLineSegments)
                {
                    draw2D.ClipPath(clipPath);
                }
            }
            RenderContext italicState = null;
            if ((glyphs.StyleSimulations == XpsFontStyleSimulation.ItalicSimulation || glyphs.StyleSimulations == XpsFontStyleSimulation.BoldItalicSimulation) && !font.GetContainer().FullName.Contains("Italic"))
            {
                // Italic is simulated only when requested and the font's full name lacks "Italic".
                // Inside its own state the current point moves to the origin and SetTextOffset(0,
                // -10) is set. The origin then becomes (0,0), so every later draw in this run is
                // relative to that point until the state is popped.
                italicState = draw2D.PushState();
                draw2D.MoveTo(origin.X, origin.Y);
                draw2D.SetTextOffset(0f, -10f);
                origin = PointF.Empty;
            }
            // The cluster route runs when Indices is present and either the bidi level made the
            // run right-aligned or Indices contains both ';' and ')'.
            if (glyphs.Indices != null && (format.GetEnabled() || (glyphs.Indices.Contains(";") && glyphs.Indices.Contains(")"))))
            {
                string[] indices = glyphs.Indices.Split(';');
                // Characters are rewritten only when the count of ';'-separated entries differs
                // from the character count and Indices contains cluster parentheses. Otherwise
                // this block is skipped and control continues to the later routes.
                if (indices.Length != glyphs.UnicodeString.Length && glyphs.Indices.Contains(";") && glyphs.Indices.Contains(")"))
                {
                    // characterList holds one string per UTF-16 code unit. Replacements overwrite
                    // ranges of it by position, so it must start out aligned one-to-one with
                    // UnicodeString.
                    char[] characters = glyphs.UnicodeString.ToCharArray();
                    List<string> characterList = new List<string>();
                    for (int index = 0; index < characters.Length; index++)
                    {
                        characterList.Insert(index, characters[index].ToString());
                    }
                    string component = string.Empty;
                    List<string> components = new List<string>();
                    List<int> componentStarts = new List<int>();
                    List<int> componentLengths = new List<int>();
                    // clusterStart, clusterLength and glyphCount keep their values across entries.
                    // An entry without '(' therefore reuses the values of the last cluster opened;
                    // before any cluster they are 1, 0 and 1.
                    int clusterStart = 1;
                    int glyphCount = 0;
                    int clusterLength = 1;
                    bool hasEmptyAdvance = false;
                    // Each entry is scanned one character at a time. '(' records the entry index
                    // as the cluster start and the digit after it as the character count. ':'
                    // records the digit after it as the glyph count. Characters after ')' build up
                    // component. Only the single character after '(' or ':' is parsed, so a count
                    // must be one digit, and a non-digit there throws FormatException.
                    for (int index = 0; index < indices.Length; index++)
                    {
                        bool clusterOpened = false;
                        bool clusterClosed = false;
                        bool hasComma = false;
                        bool hasColon = false;
                        if (indices[index].Contains(")"))
                        {
                            if (indices[index].Contains(":"))
                            {
                                char[] chars = indices[index].ToCharArray();
                                for (int position = 0; position < chars.Length; position++)
                                {
                                    if (chars[position] == '(')
                                    {
                                        clusterOpened = true;
                                        clusterStart = index;
                                        clusterLength = int.Parse(chars[position + 1].ToString(), CultureInfo.InvariantCulture);
                                    }
                                    if (chars[position] == ':')
                                    {
                                        hasColon = true;
                                        glyphCount = int.Parse(chars[position + 1].ToString(), CultureInfo.InvariantCulture);
                                    }
                                    if (chars[position] == ',')
                                    {
                                        hasComma = true;
                                    }
                                    // In the form with ':', the component stops growing at the
                                    // first comma, so it holds the glyph index written after ')'
                                    // and not the advance that follows.
                                    if (clusterOpened && clusterClosed && !hasComma)
                                    {
                                        component += chars[position].ToString();
                                    }
                                    if (chars[position] == ')')
                                    {
                                        clusterClosed = true;
                                    }
                                    // Once both ':' and ',' have been seen, the component is
                                    // stored with its cluster start and length and then nulled.
                                    // Nothing is appended after the comma, so each entry stores at
                                    // most one component.
                                    if (hasComma && hasColon && component != null)
                                    {
                                        components.Add(component);
                                        component = null;
                                        componentStarts.Add(clusterStart);
                                        componentLengths.Add(clusterLength);
                                    }
                                    // A cluster with more than one glyph stops scanning at the
                                    // comma.
                                    if (glyphCount > 1 && hasComma)
                                    {
                                        break;
                                    }
                                }
                                // An entry that has a ')' but no ':' still stores its component
                                // and sets the glyph count to 1.
                                if (!hasColon && component != null)
                                {
                                    components.Add(component);
                                    glyphCount = 1;
                                    componentStarts.Add(clusterStart);
                                    componentLengths.Add(clusterLength);
                                }
                                component = null;
                            }
                            else
                            {
                                // In this form the glyph count is never set by ':'. Every
                                // character after ')' is added to component.
                                char[] chars = indices[index].ToCharArray();
                                for (int position = 0; position < chars.Length; position++)
                                {
                                    if (chars[position] == '(')
                                    {
                                        clusterOpened = true;
                                        clusterStart = index;
                                        clusterLength = int.Parse(chars[position + 1].ToString(), CultureInfo.InvariantCulture);
                                    }
                                    if (chars[position] == ':')
                                    {
                                        hasColon = true;
                                        glyphCount = int.Parse(chars[position + 1].ToString(), CultureInfo.InvariantCulture);
                                    }
                                    if (clusterOpened && clusterClosed)
                                    {
                                        component += chars[position].ToString();
                                    }
                                    if (chars[position] == ')')
                                    {
                                        clusterClosed = true;
                                    }
                                    if (glyphCount > 1)
                                    {
                                        break;
                                    }
                                }
                                // Only non-empty components are stored, so an entry whose ')' is
                                // its last character adds nothing.
                                if (component != null && component != string.Empty)
                                {
                                    components.Add(component);
                                    componentStarts.Add(clusterStart);
                                    componentLengths.Add(clusterLength);
                                }
                                component = null;
                            }
                        }
                        else if (indices[index].Length > 0 && indices[index].Contains(":") && (!indices[index].Contains(",") || indices[index].Split(',')[1] == string.Empty))
                        {
                            // An entry with ':' and nothing after its first comma, or with no
                            // comma at all, marks the run as having an empty advance, which later
                            // forces the joined-string DrawString route.
                            hasEmptyAdvance = true;
                        }
                    }
                    StringBuilder builder = new StringBuilder();
                    string replacement = string.Empty;
                    bool replaced = false;
                    // Each stored component is parsed as a glyph code and looked up in glyphMap,
                    // the map of the font created for this run.
                    for (int index = 0; index < components.Count; index++)
                    {
                        int glyphCode = int.Parse(components[index], CultureInfo.InvariantCulture);
                        GlyphCell cell = this.glyphMap.LookupCodeGlyph(glyphCode);
                        // For Flags 32 or -1 the glyph code itself becomes the character (65
                        // becomes 'A'). That character is registered in the canvas's font name map
                        // with font subsetting on, and the cluster's characters are replaced by
                        // it.
                        if (cell.Flags == 32 || cell.Flags == -1)
                        {
                            replacement = Convert.ToChar(glyphCode).ToString();
                            draw2D.SetFontSubset(true);
                            if (!draw2D.GetFontNameMap().ContainsKey(replacement))
                            {
                                draw2D.GetFontNameMap().Add(replacement, replacement);
                            }
                            // RemoveRange uses the cluster's entry index as the character position
                            // and the cluster length as the count. A range running past the end of
                            // characterList throws ArgumentException.
                            characterList.RemoveRange(componentStarts[index], componentLengths[index]);
                            characterList.Insert(componentStarts[index], replacement);
                            replaced = true;
                        }
                        else if (!cell.IsEmpty())
                        {
                            // For any other non-empty cell the Flags value is the candidate
                            // character. It replaces the cluster only when it lies in 64256–64335
                            // or equals the glyph code itself; only an equal code is also
                            // registered for subsetting. Any other cell leaves the characters
                            // unchanged.
                            replacement = Convert.ToChar(cell.Flags).ToString();
                            if ((cell.Flags >= 64256 && cell.Flags <= 64335) || glyphCode == cell.Flags)
                            {
                                if (glyphCode == cell.Flags)
                                {
                                    draw2D.SetFontSubset(true);
                                    if (!draw2D.GetFontNameMap().ContainsKey(replacement))
                                    {
                                        draw2D.GetFontNameMap().Add(replacement, replacement);
                                    }
                                }
                                characterList.RemoveRange(componentStarts[index], componentLengths[index]);
                                characterList.Insert(componentStarts[index], replacement);
                                replaced = true;
                            }
                        }
                    }
                    // DrawGlyphRun, which places characters one by one, is used only for runs that
                    // are not right-aligned, have all advances present and had at least one
                    // replacement. In every other case the possibly rewritten characters are
                    // joined and drawn as one string.
                    if (!format.GetEnabled() && !hasEmptyAdvance && replaced)
                    {
                        this.DrawGlyphRun(glyphs, origin, indices, characterList, font, brush, boldPen, format, boldSimulation, components, descent);
                    }
                    else
                    {
                        foreach (string part in characterList)
                        {
                            builder.Append(part);
                        }
                        string combinedText = builder.ToString();
                        draw2D.DrawString(combinedText, font, brush, origin, format);
                    }
                    // This cleanup always runs on this route. Subsetting is turned off and the
                    // name map emptied so the next run starts with no registered replacements;
                    // then the pushed state is popped and the method returns.
                    components.Clear();
                    componentStarts.Clear();
                    componentLengths.Clear();
                    draw2D.SetFontSubset(false);
                    draw2D.GetFontNameMap().Clear();
                    if (glyphState != null)
                    {
                        draw2D.RestoreState(glyphState);
                    }
                    if (savedState != null)
                    {
                        draw2D.RestoreState(savedState);
                    }
                    return;
                }
            }
            // The single-entry advance route needs UnicodeString and an Indices value that
            // contains ':' but none of ';', ')', 'G', "U+", 'u' or "uni".
            if (glyphs.UnicodeString != null && glyphs.Indices != null && glyphs.Indices.Contains(":") && !glyphs.Indices.Contains(";") && !glyphs.Indices.Contains(")") && !glyphs.Indices.Contains("G") && !glyphs.Indices.Contains("U+") && !glyphs.Indices.Contains("u") && !glyphs.Indices.Contains("uni"))
            {
                float baseline = this.baselineY;
                SizeF pageSize = this.page.GetSize();
                // It runs only when the baseline lies above the page height or the run has a
                // RenderTransform. Otherwise control drops through to the generic drawing below.
                if (baseline < pageSize.Height || glyphs.RenderTransform != null)
                {
                    string[] advanceEntries = glyphs.Indices.Split(';');
                    // A right-aligned format, or more entries than characters, draws the whole
                    // string in one call instead. In either case the method leaves from inside
                    // this block.
                    if (advanceEntries.Length != 0 && advanceEntries.Length <= glyphs.UnicodeString.Length && !format.GetEnabled())
                    {
                        char[] characters = glyphs.UnicodeString.ToCharArray();
                        List<string> characterList = new List<string>();
                        for (int index = 0; index < characters.Length; index++)
                        {
                            characterList.Insert(index, characters[index].ToString());
                        }
                        this.DrawGlyphRun(glyphs, origin, advanceEntries, characterList, font, brush, boldPen, format, boldSimulation, null, descent);
                    }
                    else
                    {
                        draw2D.DrawString(glyphs.UnicodeString, font, brush, origin, format);
                    }
                    if (italicState != null)
                    {
                        draw2D.RestoreState(italicState);
                    }
                    if (glyphState != null)
                    {
                        draw2D.RestoreState(glyphState);
                    }
                    if (savedState != null)
                    {
                        draw2D.RestoreState(savedState);
                    }
                    return;
                }
            }
            // A run with glyph indices but no text, and no ',' in Indices, takes its text from the
            // glyph map. The whole Indices value is parsed as one index; when the cell is not
            // empty, its Flags value becomes a one-character UnicodeString on the Glyphs object. A
            // non-numeric Indices makes int.Parse throw.
            if (glyphs.UnicodeString == null && glyphs.Indices != null && !glyphs.Indices.Contains(","))
            {
                string firstIndex = glyphs.Indices.Split(',')[0];
                if (firstIndex != string.Empty)
                {
                    GlyphCell cell = this.glyphMap.LookupCodeGlyph(int.Parse(firstIndex));
                    if (!cell.IsEmpty())
                    {
                        glyphs.UnicodeString = Convert.ToChar(cell.Flags).ToString();
                    }
                }
            }
            // A sideways run is drawn one character at a time, with SetLeading(-90) set before the
            // loop and SetLeading(90) after it.
            if (glyphs.IsSideways)
            {
                draw2D.SetLeading(-90f);
                foreach (char character in glyphs.UnicodeString.ToCharArray())
                {
                    ParagraphLayout layout = new ParagraphLayout();
                    // Each character is laid out alone with an empty size to get its width and
                    // height.
                    TextLayout3 measured = layout.LayoutTextInSize(character.ToString(), font, format, default(SizeF));
                    PointF position = origin;
                    draw2D.UseAutoSize = false;
                    // The axes are swapped for each character. x becomes minus the origin y, less
                    // half the character width, and y becomes the origin x. Origin (50,200) with a
                    // width of 8 gives position (-204, 50).
                    position.X = -origin.Y - measured.GetSize().Width / 2f;
                    position.Y = origin.X;
                    if (!boldSimulation)
                    {
                        draw2D.DrawString(character.ToString(), font, brush, position, format);
                    }
                    else
                    {
                        draw2D.DrawString(character.ToString(), font, boldPen, brush, position, format);
                    }
                    // The next character moves along x by the measured height passed through
                    // ToPoints.
                    origin.X = origin.X + this.ToPoints((double)measured.GetSize().Height);
                }
                draw2D.SetLeading(90f);
            }
            else if (glyphs.UnicodeString != null)
            {
                if (!boldSimulation)
                {
                    // A "0x" prefix is removed and the remaining characters are drawn as plain
                    // text; they are not converted from hexadecimal.
                    if (glyphs.UnicodeString.StartsWith("0x"))
                    {
                        string hexText = glyphs.UnicodeString.Substring(2);
                        draw2D.DrawString(hexText, font, brush, origin, format);
                    }
                    else
                    {
                        draw2D.DrawString(glyphs.UnicodeString, font, brush, origin, format);
                    }
                }
                else if (glyphs.UnicodeString.StartsWith("0x"))
                {
                    string hexText = glyphs.UnicodeString.Substring(2);
                    draw2D.DrawString(hexText, font, boldPen, brush, origin, format);
                }
                else
                {
                    draw2D.DrawString(glyphs.UnicodeString, font, boldPen, brush, origin, format);
                }
            }
            // The italic state is popped before the outer state, which reverses the order of the
            // pushes.
            if (italicState != null)
            {
                draw2D.RestoreState(italicState);
                italicState = null;
            }
        }
        // Pops the nested state, then the state pushed on entry.
        if (glyphState != null)
        {
            draw2D.RestoreState(glyphState);
        }
        if (savedState != null)
        {
            draw2D.RestoreState(savedState);
        }
    }

    /// <summary>
    /// Scans the type array filled by GetStringTypeExW with CT_TYPE2 and returns true at the first
    /// entry equal to 2. An empty array gives false. CreateFont uses the result to choose the
    /// memory-font route.
    /// </summary>
    private bool ContainsRightToLeft(ushort[] charTypes)
    {
        bool result = false;
        for (int index = 0, count = charTypes.Length; index < count; index++)
        {
            if (charTypes[index] == 2)
            {
                result = true;
                break;
            }
        }
        return result;
    }

    /// <summary>
    /// Copies area from source into a new bitmap of the area's size at 1:1 pixel scale. The caller
    /// owns the returned bitmap and must dispose it.
    /// </summary>
    private Bitmap CropBitmap(Bitmap source, Rectangle area)
    {
        Bitmap bitmap = new Bitmap(area.Width, area.Height);
        using (Graphics graphics = Graphics.FromImage(bitmap))
        {
            graphics.DrawImage(source, new Rectangle(0, 0, bitmap.Width, bitmap.Height), area, GraphicsUnit.Pixel);
        }
        return bitmap;
    }

    /// <summary>
    /// Parses a path-data string into a BezierPath in points. The switch handles F, M, L/l, C, H,
    /// V, h, v, A and Z/z; any other command character has no effect. Null input returns null, and
    /// input with no drawable points returns an empty BezierPath. hasLineSegments is reset on entry
    /// and set when an L or l appears, which RenderGlyphs reads right after parsing a clip.
    /// </summary>
    public BezierPath ParsePathData(string data)
    {
        this.hasLineSegments = false;
        if (data == null)
        {
            return null;
        }
        // A resource geometry with a Figures string is parsed like inline data. A resource
        // geometry without Figures is built from its PathFigure elements by BuildPathGeometry
        // instead.
        if (data.Contains("staticResource"))
        {
            PathGeometry geometry = this.FindResource(data) as PathGeometry;
            if (geometry.Figures == null)
            {
                return this.BuildPathGeometry(geometry);
            }
            data = geometry.Figures;
        }
        data = data.Trim();
        // The tokenizer is rewound to 0 and read command by command until ReadCommand returns
        // '\0'.
        PathDataTokenizer tokenizer = new PathDataTokenizer(data);
        tokenizer.Position(0);
        char command;
        PointF current = PointF.Empty;
        PointF lastPoint = PointF.Empty;
        GraphicsPath path = new GraphicsPath();
        while ((command = tokenizer.ReadCommand()) != '\0')
        {
            PointF point;
            float number;
            switch (command)
            {
                // F0 selects the alternate (even-odd) rule; any other number selects winding.
                case 'F':
                    if (tokenizer.TryReadNumber(out number))
                    {
                        path.FillMode = (number == 0f) ? FillMode.Alternate : FillMode.Winding;
                    }
                    break;
                // M starts a new figure, sets current and clears lastPoint, so the next L, C or A
                // starts from this point.
                case 'M':
                    if (tokenizer.TryReadPoint(out point))
                    {
                        path.StartFigure();
                        current = this.ToPoints(point);
                        lastPoint = PointF.Empty;
                    }
                    break;
                // L takes absolute points and l offsets from the previous point. Every point read
                // after the command is joined to the previous one, so a run of points forms a
                // polyline.
                case 'L':
                case 'l':
                    {
                        this.hasLineSegments = true;
                        PointF lineStart;
                        // lastPoint stays PointF.Empty until an L, C or A ends after the last M.
                        // Until then a segment starts at current, the M point.
                        if (lastPoint != PointF.Empty)
                        {
                            lineStart = lastPoint;
                        }
                        else
                        {
                            lineStart = current;
                        }
                        while (tokenizer.TryReadPoint(out point))
                        {
                            PointF lineEnd = this.ToPoints(point);
                            if (command == 'l')
                            {
                                lineEnd = new PointF(lineStart.X + lineEnd.X, lineStart.Y + lineEnd.Y);
                            }
                            path.AddLine(lineStart, lineEnd);
                            lineStart = lastPoint = lineEnd;
                        }
                        break;
                    }
                // C collects the start point and every point after it. When the count minus one is
                // a multiple of three, the points form cubic Beziers; otherwise they are added as
                // straight lines. A start plus 3 points gives (4-1)%3 = 0, one curve, while a
                // start plus 2 points gives two line segments.
                case 'C':
                    {
                        List<PointF> bezierPoints = new List<PointF>();
                        if (lastPoint != PointF.Empty)
                        {
                            bezierPoints.Add(lastPoint);
                        }
                        else
                        {
                            bezierPoints.Add(current);
                        }
                        PointF[] controlPoints = null;
                        while (tokenizer.TryReadPoints(out controlPoints))
                        {
                            foreach (PointF controlPoint in controlPoints)
                            {
                                bezierPoints.Add(this.ToPoints(controlPoint));
                            }
                        }
                        if ((bezierPoints.Count - 1) % 3 == 0)
                        {
                            path.AddBeziers(bezierPoints.ToArray());
                        }
                        else
                        {
                            path.AddLines(bezierPoints.ToArray());
                        }
                        // The last collected point becomes the start of the next L, C or A.
                        lastPoint = bezierPoints[bezierPoints.Count - 1];
                        bezierPoints.Clear();
                        break;
                    }
                // H, V, h and v draw from the current point (lastPoint when set, else current) and
                // update both. h and v add their converted value to it, while H and V replace one
                // coordinate.
                case 'H':
                    if (tokenizer.TryReadNumber(out number))
                    {
                        float x = this.ToPoints((double)number);
                        PointF start = (lastPoint != PointF.Empty) ? lastPoint : current;
                        path.AddLine(start, new PointF(x, start.Y));
                        lastPoint = current = new PointF(x, start.Y);
                    }
                    break;
                case 'V':
                    if (tokenizer.TryReadNumber(out number))
                    {
                        float y = this.ToPoints((double)number);
                        PointF start = (lastPoint != PointF.Empty) ? lastPoint : current;
                        path.AddLine(start, new PointF(start.X, y));
                        lastPoint = current = new PointF(start.X, y);
                    }
                    break;
                case 'h':
                    if (tokenizer.TryReadNumber(out number))
                    {
                        float dx = this.ToPoints((double)number);
                        PointF start = (lastPoint != PointF.Empty) ? lastPoint : current;
                        path.AddLine(start, new PointF(start.X + dx, start.Y));
                        lastPoint = current = new PointF(start.X + dx, start.Y);
                    }
                    break;
                case 'v':
                    if (tokenizer.TryReadNumber(out number))
                    {
                        float dy = this.ToPoints((double)number);
                        PointF start = (lastPoint != PointF.Empty) ? lastPoint : current;
                        path.AddLine(start, new PointF(start.X, start.Y + dy));
                        lastPoint = current = new PointF(start.X, start.Y + dy);
                    }
                    break;
                // A reads the radii as a point, then the rotation in degrees, the large-arc flag,
                // the sweep flag and the end point.
                case 'A':
                    if (tokenizer.TryReadPoint(out point))
                    {
                        float rotation;
                        tokenizer.TryReadNumber(out rotation);
                        float largeArc;
                        tokenizer.TryReadNumber(out largeArc);
                        float sweep;
                        tokenizer.TryReadNumber(out sweep);
                        PointF end;
                        tokenizer.TryReadPoint(out end);
                        point = this.ToPoints(point);
                        end = this.ToPoints(end);
                        // The arc starts from lastPoint when an earlier L, C or A set one.
                        if (lastPoint != PointF.Empty)
                        {
                            current = lastPoint;
                        }
                        // largeArc is true only for a flag of exactly 1. The sweep argument is
                        // true when the flag is anything but 1, which matches BuildPathGeometry
                        // passing true for a counter-clockwise sweep.
                        List<PointF> arcPoints = this.ComputeArcBeziers(current, end, point.X, point.Y, (double)rotation, largeArc == 1f, sweep != 1f);
                        if (arcPoints.Count == 0)
                        {
                            path.AddLine(current, end);
                            current = end;
                        }
                        path.AddBeziers(arcPoints.ToArray());
                        // The arc's last point becomes both current and lastPoint, so every later
                        // command continues from it.
                        current = lastPoint = arcPoints[arcPoints.Count - 1];
                        arcPoints.Clear();
                    }
                    break;
                // Z at the very end of the data closes every open figure; anywhere else it closes
                // only the current figure.
                case 'Z':
                case 'z':
                    if (tokenizer.IsAtEnd())
                    {
                        path.CloseAllFigures();
                    }
                    else
                    {
                        path.CloseFigure();
                    }
                    break;
            }
        }
        // The GraphicsPath's points and types are copied into a BezierPath, the fill rule is
        // mapped across, and CloseFigures is called on the result.
        if (path.PathData.Points.Length > 0)
        {
            BezierPath result = new BezierPath(path.PathPoints, path.PathTypes);
            FillMode2 fillRule;
            if (path.FillMode != FillMode.Alternate)
            {
                fillRule = FillMode2.Winding;
            }
            else
            {
                fillRule = FillMode2.Alternate;
            }
            result.SetLineStyle(fillRule);
            result.CloseFigures();
            return result;
        }
        return new BezierPath();
    }

    /// <summary>
    /// Turns an elliptical arc from start to end into cubic Bezier points: start, then three points
    /// per segment, with end itself as the last point. The half-chord is rotated by minus the
    /// rotation and divided by the radii, which places the ellipse on a unit circle. There the arc
    /// is split into one to four segments, each using the 4/3·tan(θ/4) handle length, and mapped
    /// back with a matrix built from radii, rotation and centre. The list always holds at least
    /// four points.
    /// </summary>
    private List<PointF> ComputeArcBeziers(PointF start, PointF end, float radiusX, float radiusY, double rotation, bool largeArc, bool sweep)
    {
        List<PointF> points = new List<PointF>();
        points.Add(start);
        bool radiiScaled = false;
        // x1 and y1 start as half the vector from start to end.
        double x1 = (end.X - start.X) / 2f;
        double y1 = (end.Y - start.Y) / 2f;
        // Converts degrees to radians and negates: 0.017453292519943295 is π/180.
        rotation = -rotation * 0.017453292519943295;
        double cos = Math.Cos(rotation);
        double sin = Math.Sin(rotation);
        double temp = x1 * cos - y1 * sin;
        y1 = x1 * sin + y1 * cos;
        x1 = temp;
        x1 /= radiusX;
        y1 /= radiusY;
        // lambda above 1 means the radii are too small to reach both points. Start (0,0), end
        // (4,0) and radii 1,1 give x1 = 2 and lambda = 4.
        double lambda = x1 * x1 + y1 * y1;
        double centerX;
        double centerY;
        // Radii that are too small are scaled by √lambda (2 in the example, giving radius 2), and
        // the centre sits at the chord midpoint. The unit vectors are normalised so that start and
        // end lie exactly opposite each other. radiiScaled also drops the centre offset from the
        // matrix below.
        if (lambda > 1.0)
        {
            temp = Math.Sqrt(lambda);
            radiusX *= (float)temp;
            radiusY *= (float)temp;
            centerX = centerY = 0.0;
            radiiScaled = true;
            x1 /= temp;
            y1 /= temp;
        }
        else
        {
            // Otherwise the centre is offset perpendicular to the chord by √((1-lambda)/lambda).
            // Comparing largeArc with sweep picks which of the two candidate centres is used.
            // Start (0,0), end (2,0) and radius 1 give lambda 1 and an offset of 0, so the centre
            // is the midpoint.
            temp = Math.Sqrt((1.0 - lambda) / lambda);
            if (largeArc == sweep)
            {
                centerX = -temp * y1;
                centerY = temp * x1;
            }
            else
            {
                centerX = temp * y1;
                centerY = -temp * x1;
            }
        }
        // These are the vectors from the unit-circle centre to start and to end. Both have length
        // 1 in either case above, so their dot and cross products are the cosine and sine of the
        // angle between them.
        PointF startVector = new PointF((float)(-x1 - centerX), (float)(-y1 - centerY));
        PointF endVector = new PointF((float)(x1 - centerX), (float)(y1 - centerY));
        // The unit-space centre is scaled by the radii, turned back by the rotation and added to
        // the chord midpoint. When the radii were scaled, the centre is the midpoint itself.
        double offsetX = !radiiScaled ? cos * radiusX * centerX + sin * radiusY * centerY : 0.0;
        double offsetY = !radiiScaled ? -sin * radiusX * centerX + cos * radiusY * centerY : 0.0;
        // The matrix maps unit-circle points into page space: scaled by radiusX and radiusY,
        // turned by the rotation and moved to the arc centre.
        Matrix transform = new Matrix((float)cos * radiusX, (float)(-sin) * radiusX, (float)sin * radiusY, (float)cos * radiusY, (float)offsetX + (end.X + start.X) / 2f, (float)offsetY + (end.Y + start.Y) / 2f);
        double stepCos;
        double stepSin;
        int segmentCount;
        // Fills stepCos and stepSin with the rotation of one segment and segmentCount with the
        // number of segments.
        this.ComputeArcSegmentRotation(startVector, endVector, largeArc, sweep, out stepCos, out stepSin, out segmentCount);
        // This is the handle length for one segment of a unit circle; a quarter-turn step (stepCos
        // 0) gives about 0.5523.
        double controlDistance = this.ComputeControlDistance(stepCos, 1.0);
        // When sweep is true the arc runs the other way round the circle, so the handles are
        // negated.
        if (sweep)
        {
            controlDistance = -controlDistance;
        }
        // The handle at a point is its radius vector turned a quarter turn and scaled by the
        // control distance.
        PointF tangent = new PointF((float)(-controlDistance) * startVector.Y, (float)controlDistance * startVector.X);
        PointF first;
        PointF second;
        PointF nextTangent;
        // Each step rotates the previous unit vector by the step angle and emits two handles plus
        // the new point, all mapped to page space. Segments 1 to count-1 come from rotation; the
        // final segment targets endVector directly.
        for (int segment = 1; segment < segmentCount; segment++)
        {
            PointF next = new PointF((float)(startVector.X * stepCos - startVector.Y * stepSin), (float)(startVector.X * stepSin + startVector.Y * stepCos));
            nextTangent = new PointF((float)(-controlDistance) * next.Y, (float)controlDistance * next.X);
            first = new PointF(startVector.X + tangent.X, startVector.Y + tangent.Y);
            second = new PointF(next.X - nextTangent.X, next.Y - nextTangent.Y);
            PointF[] segmentPoints = new PointF[] { first, second, next };
            transform.TransformPoints(segmentPoints);
            points.AddRange(segmentPoints);
            startVector = next;
            tangent = nextTangent;
        }
        nextTangent = new PointF((float)(-controlDistance) * endVector.Y, (float)controlDistance * endVector.X);
        first = new PointF(startVector.X + tangent.X, startVector.Y + tangent.Y);
        second = new PointF(endVector.X - nextTangent.X, endVector.Y - nextTangent.Y);
        PointF[] lastPoints = new PointF[] { first, second };
        transform.TransformPoints(lastPoints);
        points.AddRange(lastPoints);
        // The final point is end itself rather than a transformed value, so the curve meets the
        // next segment exactly.
        points.Add(new PointF(end.X, end.Y));
        return points;
    }

    /// <summary>
    /// Chooses the number of Bezier segments and the rotation of one of them. stepCos and stepSin
    /// start as the dot and cross products of the two unit vectors. A small arc of at most 90° (dot
    /// ≥ 0) takes one segment and returns these raw values, which already are the cosine and sine.
    /// A small arc over 90° takes 2 segments, and a large arc takes 3 or 4.
    /// </summary>
    private void ComputeArcSegmentRotation(PointF startVector, PointF endVector, bool largeArc, bool sweep, out double stepCos, out double stepSin, out int segmentCount)
    {
        stepCos = (double)(startVector.X * endVector.X + startVector.Y * endVector.Y);
        stepSin = (double)(startVector.X * endVector.Y - startVector.Y * endVector.X);
        if (stepCos >= 0.0)
        {
            if (largeArc)
            {
                segmentCount = 4;
            }
            else
            {
                segmentCount = 1;
                return;
            }
        }
        else if (largeArc)
        {
            segmentCount = 3;
        }
        else
        {
            segmentCount = 2;
        }
        // Atan2 gives the signed angle in (-π, π]. Without sweep it is made non-negative by adding
        // 2π; with sweep it is made non-positive by subtracting 2π. It is then divided evenly.
        // Start (-1,0) to end (1,0) gives dot -1, 2 segments, angle π and a step of π/2 with
        // cosine 0 and sine 1.
        double angle = Math.Atan2(stepSin, stepCos);
        if (!sweep)
        {
            if (angle < 0.0)
            {
                angle += 6.283185307179586;
            }
        }
        else if (angle > 0.0)
        {
            angle -= 6.283185307179586;
        }
        angle /= segmentCount;
        stepCos = Math.Cos(angle);
        stepSin = Math.Sin(angle);
    }

    /// <summary>
    /// Returns the Bezier handle length for an arc of a circle with the given radius whose end
    /// vectors have dot product cosine; every call here passes radius 1. half becomes cos²(θ/2) and
    /// remainder sin²(θ/2), which gives 4(1−cos(θ/2))/(3·sin(θ/2)), that is 4/3·tan(θ/4). Cosine 0
    /// (a 90° arc) gives half 0.5, both roots 0.7071 and a result of 0.5523.
    /// </summary>
    private double ComputeControlDistance(double cosine, double radius)
    {
        double squared = radius * radius;
        double result = 0.0;
        double half = (squared + cosine) / 2.0;
        // A negative half or a non-positive remainder returns 0, so handles collapse for arcs
        // where the half-angle has no real cosine or sine.
        if (half < 0.0)
        {
            return result;
        }
        double remainder = squared - half;
        if (remainder <= 0.0)
        {
            return result;
        }
        remainder = Math.Sqrt(remainder);
        half = Math.Sqrt(half);
        result = 4.0 * (radius - half) / 3.0;
        // A handle smaller than a millionth of sin(θ/2) is treated as 0. Otherwise the value is
        // divided by sin(θ/2) to get the final length.
        if (result <= remainder * 1E-06)
        {
            result = 0.0;
        }
        else
        {
            result = 4.0 * (radius - half) / remainder / 3.0;
        }
        return result;
    }

    /// <summary>
    /// Draws one path element. Geometry comes from the Data string or, when that is null, from a
    /// PathGeometry element; multi-figure geometries are split and drawn figure by figure. The
    /// method applies the transform, builds a pen from stroke attributes or a stroke brush, and a
    /// brush from the fill. It resolves image, gradient and visual fills, opacity, clip and caps.
    /// It ends in exactly one of four outputs: a link annotation, an untiled image, a tinted mask
    /// image, or PaintPath with pen and brush.
    /// </summary>
    public void RenderPath(Path2 data, PageCanvas draw2D)
    {
        float[] dashPattern = null;
        Pen2 pen = null;
        CloneableNode brush = null;
        SizeF maskSize = SizeF.Empty;
        Image image = null;
        IndexedImageReader maskReader = null;
        SizeF pathSize = SizeF.Empty;
        RenderContext savedState = draw2D.PushState();
        // ParsePathData returns null only when Data is null, so the PathGeometry element is read
        // only in that case.
        BezierPath path = this.ParsePathData(data.Data);
        if (path == null && data.PathData != null)
        {
            path = this.BuildPathGeometry(data.PathData.PathGeometry);
            if (data.PathData.PathGeometry != null && data.PathData.PathGeometry.PathFigure != null)
            {
                // Each figure is drawn by a recursive call. The same Path2 instance is reused:
                // before each call its figure array is replaced by a one-element array, so the
                // recursive call sees a single figure. The loop enumerates the original array,
                // which still holds every figure. After the loop, data keeps only the last figure.
                if (data.PathData.PathGeometry.PathFigure.Length > 1)
                {
                    string fill = data.Fill;
                    foreach (PathFigure figure in data.PathData.PathGeometry.PathFigure)
                    {
                        Path2 figurePath = data;
                        figurePath.Fill = fill;
                        figurePath.PathData.PathGeometry.PathFigure = new PathFigure[1];
                        figurePath.PathData.PathGeometry.PathFigure[0] = figure;
                        this.RenderPath(figurePath, draw2D);
                    }
                    draw2D.RestoreState(savedState);
                    return;
                }
                // A single figure whose IsFilled is false drops the Fill attribute, so only its
                // stroke is drawn.
                if (!data.PathData.PathGeometry.PathFigure[0].IsFilled)
                {
                    data.Fill = null;
                }
            }
        }
        // ApplyTransform multiplies the matrix into the context's matrix and records it as
        // currentTransform, which the link rectangle below reads.
        if (data.RenderTransform != null)
        {
            string transform = data.RenderTransform;
            if (transform.Contains("staticResource"))
            {
                transform = (this.FindResource(transform) as MatrixTransform).Matrix;
            }
            this.ApplyTransform(transform);
        }
        // Dash lengths are read as strings and each one is converted with ToPoints.
        if (data.StrokeDashArray != null)
        {
            PathDataTokenizer tokenizer = new PathDataTokenizer(data.StrokeDashArray);
            string[] dashValues;
            tokenizer.TryReadStrings(out dashValues);
            dashPattern = new float[dashValues.Length];
            for (int index = 0; index < dashValues.Length; index++)
            {
                dashPattern[index] = this.ToPoints((double)XamlCanvasRenderer.ParseFloat(dashValues[index]));
            }
        }
        // A Stroke that refers to a resource is turned into PathStroke and handled with the stroke
        // brush elements below. A literal color builds a solid pen only when StrokeThickness is
        // not zero.
        if (data.Stroke != null)
        {
            if (data.Stroke.Contains("staticResource"))
            {
                data.PathStroke = this.FindResource(data.Stroke) as BrushHolder;
            }
            else if (data.StrokeThickness != 0.0)
            {
                // Thickness is converted to points. The line-join kind (Bevel, Miter, otherwise
                // Round) is passed to EndCap, and a dash pattern, when present, sets
                // DashKind.Dash.
                pen = new Pen2(new DeviceColor(this.ParseColor(data.Stroke)), this.ToPoints(data.StrokeThickness));
                pen.EndCap((data.StrokeLineJoin == XpsLineJoin.Bevel) ? LineJoinKind.Bevel : ((data.StrokeLineJoin == XpsLineJoin.Miter) ? LineJoinKind.Miter : LineJoinKind.Round));
                if (dashPattern != null)
                {
                    pen.DashStyle(DashKind.Dash);
                    pen.DashPattern(dashPattern);
                }
            }
        }
        // Gradient and solid stroke brushes replace pen. Image and visual stroke brushes draw
        // right away instead.
        if (data.PathStroke != null)
        {
            if (data.PathStroke.Item is LinearGradientBrush2)
            {
                LinearGradientBrush2 strokeGradient = data.PathStroke.Item as LinearGradientBrush2;
                pen = new Pen2(this.CreateLinearGradient(strokeGradient), this.ToPoints(data.StrokeThickness));
            }
            else if (data.PathStroke.Item is ImageBrush)
            {
                ImageBrush strokeBrush = data.PathStroke.Item as ImageBrush;
                if (!string.IsNullOrEmpty(strokeBrush.Transform))
                {
                    this.ApplyTransform(strokeBrush.Transform);
                }
                // Any exception while opening, decoding or drawing the stroke image is caught and
                // discarded. The stroke image is then missing and rendering continues.
                try
                {
                    image = Image.FromStream(this.package.OpenStream(strokeBrush.ImageSource));
                    SizeF imageSize = new SizeF(this.ToPoints((double)image.Size.Width), this.ToPoints((double)image.Size.Height));
                    if (path != null)
                    {
                        // Width is point 1 minus point 0 in x, and height is point 2 minus point 0
                        // in y. This gives the rectangle's size only when the first three points
                        // trace it from its top-left corner: M10,10 L110,10 L110,60 gives 100 ×
                        // 50.
                        pathSize = new SizeF(path.EnsurePoints()[1].X - path.EnsurePoints()[0].X, path.EnsurePoints()[2].Y - path.EnsurePoints()[0].Y);
                    }
                    new LayoutItem3(imageSize);
                    // A tiled image stroke either strokes the path rectangle with a pattern tile,
                    // when the viewport exceeds 0.75 in both directions, or draws the image once
                    // into that rectangle. image is then cleared so the final image route does not
                    // draw it again.
                    if ((int)strokeBrush.TileMode != 0)
                    {
                        RectangleF viewport = RectangleF.Empty;
                        RectangleF viewbox = RectangleF.Empty;
                        ImageSource2 tileImage = ImageSource2.Create(image);
                        if (!string.IsNullOrEmpty(strokeBrush.Viewport))
                        {
                            viewport = this.ParseRectangle(strokeBrush.Viewport);
                        }
                        if (!string.IsNullOrEmpty(strokeBrush.Viewbox))
                        {
                            viewbox = this.ParseRectangle(strokeBrush.Viewbox);
                        }
                        if (viewport.Width > 0.75f && viewport.Height > 0.75f)
                        {
                            LayoutItem3 tile = new LayoutItem3(viewbox, this.page);
                            // The tile is scaled by viewport size over viewbox size: a 20×20
                            // viewport over a 10×10 viewbox doubles the image.
                            tile.GetBuilder().ApplyScale(viewport.Width / viewbox.Width, viewport.Height / viewbox.Height);
                            tile.GetBuilder().DrawImageRect(tileImage, viewbox);
                            Pen2 tilePen = new Pen2(tile, (float)data.StrokeThickness);
                            draw2D.StrokeRectangle(tilePen, new RectangleF(path.EnsurePoints()[0], pathSize));
                        }
                        else
                        {
                            draw2D.DrawImageRect(tileImage, new RectangleF(path.EnsurePoints()[0], pathSize));
                        }
                        image = null;
                    }
                }
                catch (Exception)
                {
                }
            }
            else if (data.PathStroke.Item is ColorBrushElement)
            {
                ColorBrushElement strokeColor = data.PathStroke.Item as ColorBrushElement;
                pen = new Pen2(this.CreateBrush(strokeColor.Color), this.ToPoints(data.StrokeThickness));
            }
            else if (data.PathStroke.Item is RadialGradientBrush)
            {
                RadialGradientBrush strokeGradient = data.PathStroke.Item as RadialGradientBrush;
                pen = new Pen2(this.CreateRadialGradient(strokeGradient), this.ToPoints(data.StrokeThickness));
            }
            else if (data.PathStroke.Item is VisualBrush)
            {
                VisualBrush strokeVisual = data.PathStroke.Item as VisualBrush;
                if (strokeVisual.VisualBrushVisual.Item is Glyphs)
                {
                    // A glyph visual is laid out once into a tile of the viewport size, scaled by
                    // viewport over viewbox. The tile becomes the pattern of a pen that strokes
                    // the path rectangle. Any other visual is rendered straight onto draw2D
                    // through RenderVisualBrush.
                    Glyphs visualGlyphs = strokeVisual.VisualBrushVisual.Item as Glyphs;
                    pathSize = new SizeF(path.EnsurePoints()[1].X - path.EnsurePoints()[0].X, path.EnsurePoints()[2].Y - path.EnsurePoints()[0].Y);
                    RectangleF viewport = this.ParseRectangle(strokeVisual.Viewport);
                    RectangleF viewbox = this.ParseRectangle(strokeVisual.Viewbox);
                    MeasuredText glyphFont = this.CreateFont(visualGlyphs);
                    LayoutItem3 tile = new LayoutItem3(new SizeF(viewport.Width, viewport.Height));
                    CloneableNode glyphBrush = this.CreateBrush(visualGlyphs.Fill);
                    tile.GetBuilder().ApplyScale((float)(viewport.Width / viewbox.Width), (float)(viewport.Height / viewbox.Height));
                    tile.GetBuilder().DrawString(visualGlyphs.UnicodeString, glyphFont, glyphBrush, default(PointF));
                    Pen2 tilePen = new Pen2(tile, (float)data.StrokeThickness);
                    draw2D.StrokeRectangle(tilePen, new RectangleF(path.EnsurePoints()[0], pathSize));
                }
                else
                {
                    this.RenderVisualBrush(strokeVisual, draw2D);
                }
            }
        }
        if (data.Fill != null)
        {
            if (data.Fill.Contains("staticResource"))
            {
                data.PathFill = this.FindResource(data.Fill) as BrushHolder;
            }
            else if (data.Fill.Contains("DynamicResource"))
            {
                // A DynamicResource fill is read from the text after "ContextColor ". With exactly
                // five comma-separated values, it pushes a state on the page record, switches it
                // to CMYK and builds the color from values 1 to 4; value 0 is not used. Any other
                // count leaves brush null, so nothing is filled. Convert.ToSingle parses with the
                // invariant culture.
                string[] colorParts = Regex.Split(Regex.Split(data.Fill, "ContextColor ")[1], ",");
                float[] colorValues = new float[colorParts.Length];
                if (colorValues.Length == 5)
                {
                    this.page.GetCurrentRecord().PushState();
                    this.page.GetCurrentRecord().SetColorMode(ColorSpace3.CMYK);
                    for (int index = 0; index < colorParts.Length; index++)
                    {
                        colorValues[index] = Convert.ToSingle(colorParts[index], CultureInfo.InvariantCulture);
                    }
                    brush = new ColorStyle(new DeviceColor(colorValues[1], colorValues[2], colorValues[3], colorValues[4]));
                }
                else
                {
                    brush = null;
                }
            }
            else
            {
                // A literal color with alpha 0 leaves brush null, so a fully transparent fill
                // paints nothing.
                Color fillColor = this.ParseColor(data.Fill);
                // With "Opacity=" in the text, A/256 is written first. "Opacity=0.5,1,0,0" parses
                // to alpha 128, which writes 0.5 here and then 128/255 ≈ 0.502 below.
                if (data.Fill.Contains("Opacity="))
                {
                    double opacity = (fillColor.A < 255) ? (fillColor.A / 256.0) : 1.0;
                    if (opacity < 1.0)
                    {
                        draw2D.WriteFontSize((float)opacity);
                    }
                }
                if (fillColor.A != 0)
                {
                    brush = new ColorStyle((DeviceColor)fillColor);
                }
                if (fillColor.A < 255 && fillColor.A > 0)
                {
                    float alpha = fillColor.A / 255f;
                    draw2D.WriteFontSize(alpha);
                }
            }
        }
        // An image opacity mask is loaded only when there is no Fill attribute. It is converted to
        // an 8-bit indexed image and later attached only to an image fill whose physical size
        // matches exactly.
        if (data.PathOpacityMask != null && data.Fill == null && data.PathOpacityMask.Item is ImageBrush)
        {
            ImageBrush maskBrush = data.PathOpacityMask.Item as ImageBrush;
            maskReader = new IndexedImageReader(new FrameImage(FrameImage.ConvertToIndexed8(Image.FromStream(this.package.OpenStream(maskBrush.ImageSource)))));
            maskSize = new SizeF(maskReader.Image().GetPhysicalSize().Width, maskReader.Image().GetPhysicalSize().Height);
        }
        if (data.PathFill != null)
        {
            if (data.PathFill.Item is ImageBrush)
            {
                // The brush transform is applied inside its own state, which is popped once the
                // image is drawn, so it does not carry over to the rest of the path.
                RenderContext fillState = draw2D.PushState();
                ImageBrush fillBrush = data.PathFill.Item as ImageBrush;
                if (!string.IsNullOrEmpty(fillBrush.Transform))
                {
                    this.ApplyTransform(fillBrush.Transform);
                }
                try
                {
                    image = Image.FromStream(this.package.OpenStream(fillBrush.ImageSource));
                    SizeF imageSize = new SizeF(this.ToPoints((double)image.Size.Width), this.ToPoints((double)image.Size.Height));
                    if (path != null)
                    {
                        pathSize = new SizeF(path.EnsurePoints()[1].X - path.EnsurePoints()[0].X, path.EnsurePoints()[2].Y - path.EnsurePoints()[0].Y);
                    }
                    LayoutItem3 tile = new LayoutItem3(imageSize);
                    RectangleF viewport = RectangleF.Empty;
                    RectangleF viewbox = RectangleF.Empty;
                    if (!string.IsNullOrEmpty(fillBrush.Viewport))
                    {
                        viewport = this.ParseRectangle(fillBrush.Viewport);
                    }
                    if (!string.IsNullOrEmpty(fillBrush.Viewbox))
                    {
                        viewbox = this.ParseRectangle(fillBrush.Viewbox);
                    }
                    // A TileMode other than 0 paints through a pattern or directly. Each such fill
                    // raises tiledImageCount, and from then on RenderGlyphs folds run transforms
                    // into origin and size instead of applying them.
                    if ((int)fillBrush.TileMode != 0)
                    {
                        this.tiledImageCount++;
                        FrameImage tileImage = ImageSource2.Create(image) as FrameImage;
                        // The mask is attached only when its physical size equals the image's; a
                        // mask of any other size is ignored.
                        if (maskReader != null && maskSize == new SizeF(tileImage.GetPhysicalSize().Width, tileImage.GetPhysicalSize().Height))
                        {
                            tileImage.SetFrameProvider((ContainerState)maskReader);
                        }
                        // When the current x-scale is below 1, the viewport shrinks by the current
                        // x and y scale; scale 0.5 turns a 200×100 viewport into 100×50.
                        if (draw2D.GetTextMatrix().GetMatrix().Elements[0] < 1f)
                        {
                            viewport.Size = new SizeF(viewport.Width * draw2D.GetTextMatrix().GetMatrix().Elements[0], viewport.Height * draw2D.GetTextMatrix().GetMatrix().Elements[3]);
                        }
                        // A viewport of 0.75 or less in either direction skips the pattern and
                        // draws the image once into the path rectangle.
                        if (viewport.Width > 0.75f && viewport.Height > 0.75f)
                        {
                            // A brush transform with positive x and y scale resizes viewport and
                            // viewbox by the current matrix scale, and gives the tile its own
                            // matrix converted with ToPdfTransform. A non-positive scale leaves
                            // the tile without that matrix. The transform text needs six
                            // comma-separated values.
                            if (fillBrush.ImageBrushTransform != null)
                            {
                                float[] values = new float[6];
                                string[] parts = fillBrush.ImageBrushTransform.MatrixTransform.Matrix.Split(this.separators);
                                for (int index = 0; index < values.Length; index++)
                                {
                                    values[index] = XamlCanvasRenderer.ParseFloat(parts[index]);
                                }
                                if (values[0] > 0f && values[3] > 0f)
                                {
                                    viewport.Size = new SizeF(viewport.Width * draw2D.GetTextMatrix().GetMatrix().Elements[0], viewport.Height * draw2D.GetTextMatrix().GetMatrix().Elements[3]);
                                    viewbox.Size = new SizeF(viewbox.Width * draw2D.GetTextMatrix().GetMatrix().Elements[0], viewbox.Height * draw2D.GetTextMatrix().GetMatrix().Elements[3]);
                                    tile = new LayoutItem3(viewport, this.page);
                                    Matrix brushMatrix = new Matrix(values[0], values[1], values[2], values[3], values[4], values[5]);
                                    tile.SetLayout(this.ToPdfTransform(brushMatrix));
                                }
                                else
                                {
                                    tile = new LayoutItem3(viewport, this.page);
                                }
                            }
                            else
                            {
                                tile = new LayoutItem3(viewport, this.page);
                            }
                            // Inside the tile, the image is drawn at the viewport position minus
                            // the viewbox origin and at the image's pixel size. A viewport at
                            // (0,0) with a viewbox at (10,10) places the image at (-10,-10).
                            tile.GetBuilder().ApplyScale(viewport.Width / viewbox.Width, viewport.Height / viewbox.Height);
                            viewport.X -= viewbox.X;
                            viewport.Y -= viewbox.Y;
                            viewport.Width = (float)tileImage.GetPixelWidth();
                            viewport.Height = (float)tileImage.GetPixelHeight();
                            tile.GetBuilder().DrawImageRect(tileImage, viewport);
                            draw2D.FillRectangle(tile, new RectangleF(path.EnsurePoints()[0], pathSize));
                        }
                        else
                        {
                            draw2D.DrawImageRect(tileImage, new RectangleF(path.EnsurePoints()[0], pathSize));
                        }
                        // image is cleared so the final image route does not draw it a second
                        // time.
                        image = null;
                    }
                    else if ((int)fillBrush.TileMode == 0 && fillBrush.Viewbox != null && fillBrush.Viewport != null)
                    {
                        // An untiled image fill with both viewbox and viewport falls back to the
                        // viewport size when the path size is empty.
                        if (pathSize.Width == 0f || pathSize.Height == 0f)
                        {
                            pathSize = new SizeF(viewport.Width, viewport.Height);
                        }
                        // Cropping is tried only when DpiConverter.CurrentDpi is not 144 and the
                        // image resolution is not 96. The viewbox is converted to image pixels
                        // with a converter at the image's resolution. If width or height differs
                        // from the image by more than 3 pixels, only that area is cropped, drawn
                        // into the viewport, and image is cleared. Otherwise image is kept for the
                        // final image route.
                        if (DpiConverter.CurrentDpi != 144f && image.HorizontalResolution != 96f)
                        {
                            DpiConverter imageDpi = new DpiConverter(image.HorizontalResolution);
                            int tolerance = 3;
                            RectangleF sourceArea = imageDpi.ToBase(viewbox, MeasureUnit2.Point);
                            bool widthMatches = sourceArea.Width >= image.Width - tolerance && sourceArea.Width <= image.Width + tolerance;
                            bool heightMatches = sourceArea.Height >= image.Height - tolerance && sourceArea.Height <= image.Height + tolerance;
                            if (!widthMatches || !heightMatches)
                            {
                                ImageSource2 cropped = ImageSource2.Create(this.CropBitmap(image as Bitmap, new Rectangle((int)sourceArea.X, (int)sourceArea.Y, (int)sourceArea.Width, (int)sourceArea.Height)));
                                if (cropped != null)
                                {
                                    draw2D.DrawImageRect(cropped, viewport);
                                    image = null;
                                }
                            }
                        }
                    }
                }
                catch (Exception)
                {
                }
                // fillState is popped even when the image code threw, because the catch above
                // swallows the exception.
                draw2D.RestoreState(fillState);
            }
            else if (data.PathFill.Item is ColorBrushElement)
            {
                ColorBrushElement fillColorElement = data.PathFill.Item as ColorBrushElement;
                // A solid color element is parsed with ColorTranslator.FromHtml rather than
                // ParseColor.
                brush = new ColorStyle((DeviceColor)ColorTranslator.FromHtml(fillColorElement.Color));
            }
            else if (data.PathFill.Item is LinearGradientBrush2)
            {
                LinearGradientBrush2 fillGradient = data.PathFill.Item as LinearGradientBrush2;
                brush = this.CreateLinearGradient(fillGradient);
            }
            else if (data.PathFill.Item is RadialGradientBrush)
            {
                RadialGradientBrush fillGradient = data.PathFill.Item as RadialGradientBrush;
                brush = this.CreateRadialGradient(fillGradient);
            }
            else if (data.PathFill.Item is VisualBrush)
            {
                VisualBrush fillVisual = data.PathFill.Item as VisualBrush;
                // visualState is kept in a field. A later degenerate path pops it, if it is still
                // pushed, and draws along visualViewport, and the tiled branch pops it only when
                // it was pushed on draw2D.
                this.visualState = draw2D.PushState();
                RectangleF viewport = RectangleF.Empty;
                RectangleF viewbox = RectangleF.Empty;
                if (!string.IsNullOrEmpty(fillVisual.Viewport))
                {
                    viewport = this.ParseRectangle(fillVisual.Viewport);
                }
                if (!string.IsNullOrEmpty(fillVisual.Viewbox))
                {
                    viewbox = this.ParseRectangle(fillVisual.Viewbox);
                }
                this.visualViewport = viewport;
                // An untiled visual brush draws straight onto draw2D: the canvas is scaled by
                // viewport over viewbox, moved by the viewport minus the viewbox origin, and the
                // visual is drawn there before the state is popped. The path itself is not painted
                // afterwards, because the final route skips visual-brush fills.
                if ((int)fillVisual.TileMode == 0 && fillVisual.Viewbox != null && fillVisual.Viewport != null)
                {
                    draw2D.ApplyScale(viewport.Width / viewbox.Width, viewport.Height / viewbox.Height);
                    viewport.X -= viewbox.X;
                    viewport.Y -= viewbox.Y;
                    draw2D.MoveTo(viewport.X, viewport.Y);
                    this.RenderVisualBrush(fillVisual, draw2D);
                    if (this.visualState != null)
                    {
                        draw2D.RestoreState(this.visualState);
                        this.visualState = null;
                    }
                }
                else
                {
                    // A tiled visual is rendered into a tile of the viewport size, scaled by
                    // viewport over viewbox, with the brush Transform set as the tile's layout
                    // after CopyLayoutOnClone. The tile then fills the path.
                    LayoutItem3 tile = new LayoutItem3(new SizeF(viewport.Width, viewport.Height));
                    tile.GetBuilder().ApplyScale((float)(viewport.Width / viewbox.Width), (float)(viewport.Height / viewbox.Height));
                    this.RenderVisualBrush(fillVisual, tile.GetBuilder());
                    if (fillVisual.Transform != null)
                    {
                        tile.CopyLayoutOnClone = true;
                        tile.SetLayout(this.ParseTransform(fillVisual.Transform));
                    }
                    // A nested RenderPath inside the visual may have replaced visualState with a
                    // state pushed on the tile's builder, or cleared it. The stored state is
                    // popped only when it belongs to draw2D.
                    if (this.visualState != null && object.ReferenceEquals(draw2D, this.visualState.Canvas()))
                    {
                        draw2D.RestoreState(this.visualState);
                        this.visualState = null;
                    }
                    draw2D.FillPath(tile, path);
                }
            }
        }
        if (data.Opacity < 1.0)
        {
            draw2D.WriteFontSize((float)data.Opacity);
        }
        if (data.Clip != null)
        {
            BezierPath clipPath = this.ParsePathData(data.Clip);
            draw2D.ClipPath(clipPath);
        }
        // The line join is mapped again, this time by name. Each XpsLineJoin name must exist in
        // LineJoinKind, or Enum.Parse throws ArgumentException.
        if (pen != null)
        {
            pen.EndCap((LineJoinKind)Enum.Parse(typeof(LineJoinKind), Enum.GetName(typeof(XpsLineJoin), data.StrokeLineJoin)));
        }
        // The start cap is also mapped by name, except for Triangle, which is not mapped.
        if (pen != null && data.StrokeStartLineCap != XpsLineCap.Triangle)
        {
            pen.StartCap((LineCapKind)Enum.Parse(typeof(LineCapKind), Enum.GetName(typeof(XpsLineCap), data.StrokeStartLineCap)));
        }
        // The link route runs when a navigate URI is set and ApplyTransform has run at least once
        // on this instance; the path is then not painted. The rectangle spans from point 0 to
        // point 2, both scaled by the x and y scale of currentTransform, which is only the last
        // transform applied. Points (10,10) and (110,60) with scale 2 give location (20,20) and
        // size 200×100.
        if (data.FixedPageNavigateUri != null && this.currentTransform != null)
        {
            TextLabel link;
            if (path != null)
            {
                pathSize = new SizeF((path.EnsurePoints()[2].X - path.EnsurePoints()[0].X) * this.currentTransform.GetMatrix().Elements[0], (path.EnsurePoints()[2].Y - path.EnsurePoints()[0].Y) * this.currentTransform.GetMatrix().Elements[3]);
                PointF location = new PointF(path.EnsurePoints()[0].X * this.currentTransform.GetMatrix().Elements[0], path.EnsurePoints()[0].Y * this.currentTransform.GetMatrix().Elements[3]);
                link = new TextLabel(new RectangleF(location, pathSize));
            }
            else
            {
                link = new TextLabel(default(RectangleF));
            }
            link.SetUri(data.FixedPageNavigateUri);
            // The annotation gets a transparent color, so only the clickable area is added to the
            // page.
            link.SetColor(new DeviceColor(Color.Transparent));
            this.page.EnsureAnnotations().Add(link);
        }
        else if (data.PathFill != null && data.PathFill.Item is ImageBrush && image != null && path.GetPointCount() > 0)
        {
            // This is the untiled image left over from the fill branch. scaleY is element 3 of the
            // brush transform, or 0 when the brush has none.
            ImageBrush fillBrush = data.PathFill.Item as ImageBrush;
            float scaleY = 0f;
            if (fillBrush.ImageBrushTransform != null)
            {
                scaleY = XamlCanvasRenderer.ParseFloat(fillBrush.ImageBrushTransform.MatrixTransform.Matrix.Split(this.separators)[3]);
            }
            FrameImage frame = null;
            // IsImageCached sets imageKey as a side effect, and both the lookup and the Add below
            // use that key, so it must run first. Images that encode to the same key share one
            // frame, and the context is marked with UsesCachedImage.
            if (this.IsImageCached(image))
            {
                frame = this.GetFontCache().GetFontRegistry()[this.imageKey] as FrameImage;
                this.GetContext().UsesCachedImage = true;
            }
            else
            {
                frame = ImageSource2.Create(image) as FrameImage;
                this.GetFontCache().GetFontRegistry().Add(this.imageKey, frame);
            }
            if (maskReader != null && maskSize == new SizeF(frame.GetPhysicalSize().Width, frame.GetPhysicalSize().Height))
            {
                frame.SetFrameProvider((ContainerState)maskReader);
            }
            // A path traced upwards gives a negative height. With a non-negative brush y-scale,
            // the height is made positive and the top moves up: point 0 at y 100 and point 2 at y
            // 40 give a 60-high rectangle starting at y 40.
            if (pathSize.Height < 0f && scaleY >= 0f)
            {
                pathSize.Height = -pathSize.Height;
                draw2D.DrawImageRect(frame, new RectangleF(new PointF(path.EnsurePoints()[0].X, path.EnsurePoints()[0].Y - pathSize.Height), pathSize));
            }
            else
            {
                draw2D.DrawImageRect(frame, new RectangleF(new PointF(path.EnsurePoints()[0].X, path.EnsurePoints()[0].Y), pathSize));
            }
            // The stroke is drawn after the image so it lies on top.
            if (pen != null)
            {
                draw2D.StrokePath(pen, path);
            }
        }
        else if (data.PathOpacityMask != null && data.Fill != null && data.Data == null)
        {
            // A mask with Fill but no Data draws only a tiled image mask. The image is tinted to
            // the fill color while keeping its alpha, re-encoded as PNG in memory and drawn into
            // the viewport. An untiled mask draws nothing.
            if (data.PathOpacityMask.Item is ImageBrush)
            {
                RenderContext maskState = draw2D.PushState();
                ImageBrush maskBrush = data.PathOpacityMask.Item as ImageBrush;
                if (!string.IsNullOrEmpty(maskBrush.Transform))
                {
                    this.ApplyTransform(maskBrush.Transform);
                }
                image = Image.FromStream(this.package.OpenStream(maskBrush.ImageSource));
                RectangleF viewport = RectangleF.Empty;
                if (!string.IsNullOrEmpty(maskBrush.Viewport))
                {
                    viewport = this.ParseRectangle(maskBrush.Viewport);
                }
                if (draw2D.GetTextMatrix().GetMatrix().Elements[0] < 1f)
                {
                    viewport.Size = new SizeF(viewport.Width * draw2D.GetTextMatrix().GetMatrix().Elements[0], viewport.Height * draw2D.GetTextMatrix().GetMatrix().Elements[3]);
                }
                if ((int)maskBrush.TileMode != 0)
                {
                    Bitmap tinted = new Bitmap(image);
                    Color maskColor = this.ParseColor(data.Fill);
                    Bitmap untinted = tinted;
                    tinted = this.TintBitmap(tinted, maskColor);
                    untinted.Dispose();
                    MemoryStream memoryStream = new MemoryStream();
                    tinted.Save(memoryStream, ImageFormat.Png);
                    tinted.Dispose();
                    FrameImage maskImage = ImageSource2.Create(Image.FromStream(memoryStream) as Bitmap) as FrameImage;
                    draw2D.DrawImageRect(maskImage, viewport);
                    memoryStream.Dispose();
                }
                draw2D.RestoreState(maskState);
            }
        }
        else
        {
            // This is the default route. A partly transparent solid brush writes its alpha again
            // before painting.
            if (brush is ColorStyle)
            {
                ColorStyle colorStyle = brush as ColorStyle;
                if (colorStyle.GetColor().GetAlphaByte() < 255 && colorStyle.GetColor().GetAlphaByte() > 0)
                {
                    float alpha = colorStyle.GetColor().GetAlphaByte() / 255f;
                    draw2D.WriteFontSize(alpha);
                }
            }
            // A four-point path whose point 0 equals point 3 and point 1 equals point 2 traces a
            // line out and back. When a visual brush state exists, it is popped and pen draws from
            // (viewport X, viewport height) to (viewport width, viewport height) of the stored
            // visual viewport.
            bool isDegenerate = false;
            if (path.GetPointCount() == 4 && path.EnsurePoints()[0] == path.EnsurePoints()[3] && path.EnsurePoints()[1] == path.EnsurePoints()[2])
            {
                isDegenerate = true;
            }
            if (isDegenerate && this.visualState != null)
            {
                draw2D.RestoreState(this.visualState);
                this.visualState = null;
                draw2D.DrawLineSegment(pen, this.visualViewport.X, this.visualViewport.Height, this.visualViewport.Width, this.visualViewport.Height);
            }
            else if (data.PathFill == null || !(data.PathFill.Item is VisualBrush))
            {
                // Pen and brush are passed as they are, and either may be null when the path has
                // no stroke or a transparent fill. Paths filled with a visual brush are left out
                // here because the brush branch already drew them.
                draw2D.PaintPath(pen, brush, path);
            }
        }
        // Pops the state pushed at the start of the method.
        draw2D.RestoreState(savedState);
    }

    /// <summary>
    /// Encodes the image into a key through the font cache, stores it in imageKey for the caller,
    /// and reports whether the registry already holds that key. The font cache must have been set.
    /// </summary>
    private bool IsImageCached(Image image)
    {
        this.imageKey = this.GetFontCache().EncodeImage(image);
        return this.GetFontCache().GetFontRegistry().ContainsKey(this.imageKey);
    }

    /// <summary>
    /// Returns a new bitmap in which every pixel takes the given color's red, green and blue but
    /// keeps its own alpha. The matrix zeroes the three color rows, passes the alpha row through
    /// and adds the tint in the translation row: a pixel with alpha 0.4 becomes the tint at alpha
    /// 0.4. The tint color's own alpha is not used, and the caller owns the result.
    /// </summary>
    private Bitmap TintBitmap(Bitmap source, Color color)
    {
        Bitmap bitmap = new Bitmap(source.Width, source.Height);
        Graphics graphics = Graphics.FromImage(bitmap);
        try
        {
            float red = color.R / 255f;
            float green = color.G / 255f;
            float blue = color.B / 255f;
            ColorMatrix colorMatrix = new ColorMatrix(new float[][]
            {
                new float[5],
                new float[5],
                new float[5],
                new float[] { 0f, 0f, 0f, 1f, 0f },
                new float[] { red, green, blue, 0f, 1f }
            });
            ImageAttributes imageAttributes = new ImageAttributes();
            imageAttributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
            graphics.SmoothingMode = SmoothingMode.Default;
            graphics.DrawImage(source, new Rectangle(0, 0, source.Width, source.Height), 0, 0, source.Width, source.Height, GraphicsUnit.Pixel, imageAttributes);
        }
        finally
        {
            if (graphics != null)
            {
                ((IDisposable)graphics).Dispose();
            }
        }
        return bitmap;
    }

    /// <summary>
    /// Draws a visual brush's content onto draw2D. A brush keyed "rtt" draws nothing, and the brush
    /// Transform is applied first through ApplyTransform. The visual comes from the inline element
    /// or from a staticResource reference. Canvas, Glyphs and Path2 visuals go to RenderCanvas,
    /// RenderGlyphs and RenderPath; a null or any other visual draws nothing.
    /// </summary>
    private void RenderVisualBrush(VisualBrush tilebrush, PageCanvas draw2D)
    {
        if (tilebrush.Key != null && tilebrush.Key == "rtt")
        {
            return;
        }
        if (tilebrush.Transform != null)
        {
            this.ApplyTransform(tilebrush.Transform);
        }
        object visual = null;
        if (tilebrush.VisualBrushVisual != null)
        {
            visual = tilebrush.VisualBrushVisual.Item;
        }
        else if (!string.IsNullOrEmpty(tilebrush.Visual) && tilebrush.Visual.Contains("staticResource"))
        {
            visual = this.FindResource(tilebrush.Visual);
        }
        if (visual != null)
        {
            if (visual is Canvas)
            {
                this.RenderCanvas(visual as Canvas, draw2D);
                return;
            }
            if (visual is Glyphs)
            {
                this.RenderGlyphs(visual as Glyphs, draw2D);
                return;
            }
            if (visual is Path2)
            {
                this.RenderPath(visual as Path2, draw2D);
            }
        }
    }

    /// <summary>
    /// Builds a linear gradient brush. Start and end points are converted to points, and the stops
    /// are normalised by CollectGradientStops so the ramp runs from offset 0 to offset 1.
    /// </summary>
    private GradientBrush2 CreateLinearGradient(LinearGradientBrush2 gradient)
    {
        PathDataTokenizer startTokenizer = new PathDataTokenizer(gradient.StartPoint);
        PointF parsed;
        startTokenizer.TryReadPoint(out parsed);
        PointF startPoint = new PointF(this.ToPoints((double)parsed.X), this.ToPoints((double)parsed.Y));
        PathDataTokenizer endTokenizer = new PathDataTokenizer(gradient.EndPoint);
        endTokenizer.TryReadPoint(out parsed);
        PointF endPoint = new PointF(this.ToPoints((double)parsed.X), this.ToPoints((double)parsed.Y));
        List<object> offsets;
        List<DeviceColor> colors;
        this.CollectGradientStops(gradient.LinearGradientBrushGradientStops, out offsets, out colors);
        // The offsets are boxed floats. They are turned back into numbers through ToString and
        // ParseFloat, both using the invariant culture's number text.
        float[] weights = new float[offsets.Count];
        int index = 0;
        foreach (object offset in offsets)
        {
            weights[index] = XamlCanvasRenderer.ParseFloat(((float)offset).ToString(CultureInfo.InvariantCulture));
            index++;
        }
        // The brush is created with the first and last stop colors as its end colors, and the full
        // stop list is attached afterwards through a ColorRamp.
        GradientBrush2 result = new GradientBrush2(startPoint, endPoint, colors[0], colors[colors.Count - 1]);
        // Pad maps to AnchorFlags.Both. Repeat and Reflect both map to AnchorFlags.None.
        if (gradient.SpreadMethod == XpsSpreadMethod.Pad)
        {
            result.SetAnchorFlags(AnchorFlags.Both);
        }
        else if (gradient.SpreadMethod == XpsSpreadMethod.Repeat)
        {
            result.SetAnchorFlags(AnchorFlags.None);
        }
        else if (gradient.SpreadMethod == XpsSpreadMethod.Reflect)
        {
            result.SetAnchorFlags(AnchorFlags.None);
        }
        ColorRamp ramp = new ColorRamp(result);
        ramp.SetWeights(weights);
        ramp.SetStops(colors.ToArray());
        result.SetColorBlend(ramp);
        return result;
    }

    /// <summary>
    /// Builds a radial gradient brush. Center and gradient origin are converted to points, while
    /// RadiusX and RadiusY are passed as given. Stops and spread handling follow
    /// CreateLinearGradient.
    /// </summary>
    private PathShape CreateRadialGradient(RadialGradientBrush gradient)
    {
        float radiusX = (float)gradient.RadiusX;
        float radiusY = (float)gradient.RadiusY;
        PathDataTokenizer originTokenizer = new PathDataTokenizer(gradient.GradientOrigin);
        PointF parsed;
        originTokenizer.TryReadPoint(out parsed);
        PointF gradientOrigin = new PointF(this.ToPoints((double)parsed.X), this.ToPoints((double)parsed.Y));
        PathDataTokenizer centerTokenizer = new PathDataTokenizer(gradient.Center);
        centerTokenizer.TryReadPoint(out parsed);
        PointF center = new PointF(this.ToPoints((double)parsed.X), this.ToPoints((double)parsed.Y));
        List<object> offsets;
        List<DeviceColor> colors;
        this.CollectGradientStops(gradient.RadialGradientBrushGradientStops, out offsets, out colors);
        float[] weights = new float[offsets.Count];
        int index = 0;
        foreach (object offset in offsets)
        {
            weights[index] = XamlCanvasRenderer.ParseFloat(((float)offset).ToString(CultureInfo.InvariantCulture));
            index++;
        }
        PathShape result = new PathShape(center, radiusX, gradientOrigin, radiusY, colors[0], colors[colors.Count - 1]);
        if (gradient.SpreadMethod == XpsSpreadMethod.Pad)
        {
            result.SetEndpointFlags(AnchorFlags.Both);
        }
        else if (gradient.SpreadMethod == XpsSpreadMethod.Repeat)
        {
            result.SetEndpointFlags(AnchorFlags.None);
        }
        else if (gradient.SpreadMethod == XpsSpreadMethod.Reflect)
        {
            result.SetEndpointFlags(AnchorFlags.None);
        }
        ColorRamp ramp = new ColorRamp(result);
        ramp.SetWeights(weights);
        ramp.SetStops(colors.ToArray());
        result.SetGeometry(ramp);
        return result;
    }

    /// <summary>
    /// Builds a BezierPath from a PathGeometry element. Its Transform is applied to the context
    /// first, so it stays in effect until the caller's state is popped. A Figures string is parsed
    /// by ParsePathData. Otherwise each PathFigure is walked from its StartPoint through polyline,
    /// arc and cubic Bezier segments. A null geometry, or one with neither Figures nor PathFigure,
    /// returns null, and figures with no points give an empty BezierPath.
    /// </summary>
    private BezierPath BuildPathGeometry(PathGeometry pathGeometry)
    {
        BezierPath result = null;
        if (pathGeometry == null)
        {
            return result;
        }
        if (pathGeometry.Transform != null)
        {
            this.ApplyTransform(pathGeometry.Transform);
        }
        if (pathGeometry.Figures != null)
        {
            result = this.ParsePathData(pathGeometry.Figures);
        }
        else if (pathGeometry.PathFigure != null)
        {
            // One GraphicsPath collects all figures. Each figure's start point and segment points
            // go through ParsePoint, so they are in points.
            PathFigure[] figures = pathGeometry.PathFigure;
            GraphicsPath path = new GraphicsPath();
            for (int figureIndex = 0; figureIndex < figures.Length; figureIndex++)
            {
                PathFigure figure = figures[figureIndex];
                PointF startPoint = this.ParsePoint(figure.StartPoint);
                PointF current = startPoint;
                foreach (object segment in figure.Items)
                {
                    if (segment is PolyLineSegment)
                    {
                        // The Points text is a space-separated list of "x,y" pairs. Each point is
                        // joined to the previous one and becomes the new current point.
                        foreach (string pointText in (segment as PolyLineSegment).Points.Split(' '))
                        {
                            PointF next = this.ParsePoint(pointText);
                            path.AddLine(current, next);
                            current = next;
                        }
                    }
                    else if (segment is ArcSegment)
                    {
                        ArcSegment arc = segment as ArcSegment;
                        PointF arcEnd = this.ParsePoint(arc.Point);
                        PointF arcSize = this.ParsePoint(arc.Size);
                        // Clockwise gives false and Counterclockwise gives true. This value is
                        // passed to ComputeArcBeziers as its sweep argument, matching path-data
                        // sweep flags other than 1.
                        bool counterClockwise = false;
                        if (arc.SweepDirection == XpsRotationDirection.Clockwise)
                        {
                            counterClockwise = false;
                        }
                        else if (arc.SweepDirection == XpsRotationDirection.Counterclockwise)
                        {
                            counterClockwise = true;
                        }
                        // Size is read as a point, with x as radiusX and y as radiusY, and
                        // converted by ParsePoint. RotationAngle is in degrees.
                        List<PointF> arcPoints = this.ComputeArcBeziers(current, arcEnd, arcSize.X, arcSize.Y, (double)(float)arc.RotationAngle, arc.IsLargeArc, counterClockwise);
                        if (arcPoints.Count == 0)
                        {
                            if (arc.IsStroked)
                            {
                                path.AddLine(startPoint, arcEnd);
                            }
                            startPoint = arcEnd;
                        }
                        else if (arcPoints.Count > 0)
                        {
                            // A non-stroked arc adds nothing to the path but still moves current
                            // to its end, so the next segment starts there.
                            if (arc.IsStroked)
                            {
                                path.AddBeziers(arcPoints.ToArray());
                            }
                            current = arcPoints[arcPoints.Count - 1];
                            arcPoints.Clear();
                        }
                    }
                    else if (!(segment is PolyQuadraticBezierSegment) && segment is PolyBezierSegment)
                    {
                        // Quadratic Bezier segments are excluded by the type test and add nothing.
                        PolyBezierSegment bezier = segment as PolyBezierSegment;
                        List<PointF> bezierPoints = new List<PointF>();
                        string[] pointTexts = bezier.Points.Split(' ');
                        // current is PointF.Empty only after a closed figure or when it lies at
                        // (0,0). In that case the figure's start point is used as the first Bezier
                        // point.
                        if (current != PointF.Empty)
                        {
                            bezierPoints.Add(current);
                        }
                        else
                        {
                            bezierPoints.Add(startPoint);
                        }
                        foreach (string pointText in pointTexts)
                        {
                            bezierPoints.Add(this.ParsePoint(pointText));
                        }
                        // AddBeziers needs 3n+1 points, so Points must hold a multiple of three
                        // points or GDI+ throws. A non-stroked segment still advances current.
                        if (bezier.IsStroked)
                        {
                            path.AddBeziers(bezierPoints.ToArray());
                        }
                        current = bezierPoints[bezierPoints.Count - 1];
                        bezierPoints.Clear();
                    }
                }
                // A closed figure is closed, a new figure is started, and current is reset.
                if (figure.IsClosed)
                {
                    path.CloseFigure();
                    path.StartFigure();
                    current = PointF.Empty;
                }
            }
            // The fill mode of this GraphicsPath is never set here, so its default, Alternate, is
            // what gets mapped.
            if (path.PointCount > 0)
            {
                result = new BezierPath(path.PathPoints, path.PathTypes);
                FillMode2 fillRule;
                if (path.FillMode != FillMode.Alternate)
                {
                    fillRule = FillMode2.Winding;
                }
                else
                {
                    fillRule = FillMode2.Alternate;
                }
                result.SetLineStyle(fillRule);
                result.CloseFigures();
            }
            else if (result == null)
            {
                result = new BezierPath();
            }
        }
        return result;
    }

    /// <summary>
    /// Parses an "x,y" pair and converts it to points. Text without a comma throws
    /// IndexOutOfRangeException.
    /// </summary>
    private PointF ParsePoint(string text)
    {
        string[] parts = text.Split(',');
        PointF point = new PointF(XamlCanvasRenderer.ParseFloat(parts[0]), XamlCanvasRenderer.ParseFloat(parts[1]));
        return this.ToPoints(point);
    }

    /// <summary>
    /// Parses "x,y,width,height" and converts all four values to points; the size comes from the
    /// third and fourth values.
    /// </summary>
    private RectangleF ParseRectangle(string text)
    {
        string[] parts = text.Split(',');
        PointF location = new PointF(XamlCanvasRenderer.ParseFloat(parts[0]), XamlCanvasRenderer.ParseFloat(parts[1]));
        PointF extent = new PointF(XamlCanvasRenderer.ParseFloat(parts[2]), XamlCanvasRenderer.ParseFloat(parts[3]));
        location = this.ToPoints(location);
        extent = this.ToPoints(extent);
        SizeF size = new SizeF(extent.X, extent.Y);
        return new RectangleF(location, size);
    }

    /// <summary>
    /// Builds parallel lists of offsets (boxed floats, kept sorted) and colors from the stops, then
    /// adjusts them so the list starts at 0 and ends at 1. At least one stop is needed: with none,
    /// offsets[0] throws. Example: stops -0.5 red and 0.5 blue become 0 at the RGB midpoint of red
    /// and blue, 0.5 blue and 1 blue.
    /// </summary>
    private void CollectGradientStops(GradientStop[] collection, out List<object> offsets, out List<DeviceColor> colors)
    {
        offsets = new List<object>();
        colors = new List<DeviceColor>();
        float offset = -1f;
        int firstIndex;
        int lastIndex;
        DeviceColor color = DeviceColor.GetEmpty();
        foreach (GradientStop stop in collection)
        {
            offset = (float)stop.Offset;
            color = new DeviceColor(this.ParseColor(stop.Color));
            firstIndex = offsets.IndexOf(offset);
            lastIndex = offsets.LastIndexOf(offset);
            // A new offset is added and the list sorted, then its color is inserted at the
            // offset's new index, which keeps both lists parallel.
            if (firstIndex == -1 && firstIndex == lastIndex)
            {
                offsets.Add(offset);
                offsets.Sort();
                firstIndex = offsets.IndexOf(offset);
                colors.Insert(firstIndex, color);
                continue;
            }
            // A second stop at an existing offset goes after the first (LastIndexOf after
            // sorting), which produces a hard color step.
            if (firstIndex > -1 && firstIndex == lastIndex)
            {
                offsets.Add(offset);
                offsets.Sort();
                lastIndex = offsets.LastIndexOf(offset);
                colors.Insert(lastIndex, color);
            }
            else if (firstIndex > -1 && firstIndex != lastIndex)
            {
                // A third or later stop at the same offset replaces the last of the pair, so at
                // most two stops per offset remain: 0.5 red, 0.5 green and 0.5 blue leave red then
                // blue at 0.5.
                lastIndex = offsets.LastIndexOf(offset);
                offsets.RemoveAt(lastIndex);
                colors.RemoveAt(lastIndex);
                offsets.Insert(lastIndex, offset);
                colors.Insert(lastIndex, color);
            }
        }
        object below;
        object above;
        int removeIndex;
        if (!offsets.Contains(0f))
        {
            // When every offset is above 0, a 0 stop with the first color is put in front.
            if ((float)offsets[0] > 0f)
            {
                offsets.Insert(0, 0f);
                color = colors[0];
                colors.Insert(0, color);
            }
            below = offsets.FindLast(new Predicate<object>(XamlCanvasRenderer.IsBelowZero));
            above = offsets.Find(new Predicate<object>(XamlCanvasRenderer.IsAboveZero));
            // When stops lie on both sides of 0, all negative stops are replaced by one 0 stop.
            // Its color is the halfway blend (InterpolateColor at 0.5 in RGB) of the last negative
            // and the first positive stop, however far each lies from 0.
            if (below != null && above != null)
            {
                DeviceColor lowColor = colors[offsets.IndexOf(below)];
                DeviceColor highColor = colors[offsets.IndexOf(above)];
                DeviceColor blended = SampleMath.InterpolateColor(0.5, lowColor, highColor, ColorSpace3.RGB);
                while (below != null)
                {
                    removeIndex = offsets.IndexOf(below);
                    offsets.RemoveAt(removeIndex);
                    colors.RemoveAt(removeIndex);
                    below = offsets.Find(new Predicate<object>(XamlCanvasRenderer.IsBelowZero));
                }
                offsets.Insert(0, 0f);
                colors.Insert(0, blended);
            }
            below = offsets.FindLast(new Predicate<object>(XamlCanvasRenderer.IsBelowZero));
            above = offsets.Find(new Predicate<object>(XamlCanvasRenderer.IsAboveZero));
            // When only negative stops remain, they are replaced by a single 0 stop in the color
            // of the last stop.
            if (below != null && above == null)
            {
                DeviceColor lastColor = colors[colors.Count - 1];
                while (below != null)
                {
                    removeIndex = offsets.IndexOf(below);
                    offsets.RemoveAt(removeIndex);
                    colors.RemoveAt(removeIndex);
                    below = offsets.Find(new Predicate<object>(XamlCanvasRenderer.IsBelowZero));
                }
                offsets.Insert(0, 0f);
                colors.Insert(0, lastColor);
            }
        }
        // The 1 end mirrors the 0 end. Offsets all below 1 get a 1 stop with the last color. Stops
        // on both sides of 1 have those above 1 replaced by a midpoint-colored 1 stop. Stops only
        // above 1 become one 1 stop with the first color.
        if (!offsets.Contains(1f))
        {
            if ((float)offsets[offsets.Count - 1] < 1f)
            {
                int count = offsets.Count;
                offsets.Add(1f);
                color = colors[count - 1];
                colors.Add(color);
            }
            below = offsets.FindLast(new Predicate<object>(XamlCanvasRenderer.IsBelowOne));
            above = offsets.Find(new Predicate<object>(XamlCanvasRenderer.IsAboveOne));
            if (above != null && below != null)
            {
                DeviceColor lowColor = colors[offsets.IndexOf(below)];
                DeviceColor highColor = colors[offsets.IndexOf(above)];
                DeviceColor blended = SampleMath.InterpolateColor(0.5, lowColor, highColor, ColorSpace3.RGB);
                while (above != null)
                {
                    removeIndex = offsets.IndexOf(above);
                    offsets.RemoveAt(removeIndex);
                    colors.RemoveAt(removeIndex);
                    above = offsets.Find(new Predicate<object>(XamlCanvasRenderer.IsAboveOne));
                }
                offsets.Add(1f);
                colors.Add(blended);
            }
            below = offsets.FindLast(new Predicate<object>(XamlCanvasRenderer.IsBelowOne));
            above = offsets.Find(new Predicate<object>(XamlCanvasRenderer.IsAboveOne));
            if (above != null && below == null)
            {
                DeviceColor firstColor = colors[0];
                while (above != null)
                {
                    removeIndex = offsets.IndexOf(above);
                    offsets.RemoveAt(removeIndex);
                    colors.RemoveAt(removeIndex);
                    above = offsets.Find(new Predicate<object>(XamlCanvasRenderer.IsAboveOne));
                }
                offsets.Add(1f);
                colors.Add(firstColor);
            }
        }
    }

    /// <summary>
    /// These predicates unbox each entry as float. Every entry added by CollectGradientStops is a
    /// float, so the casts hold.
    /// </summary>
    private static bool IsBelowZero(object value)
    {
        return (float)value < 0f;
    }

    private static bool IsAboveZero(object value)
    {
        return (float)value > 0f;
    }

    private static bool IsBelowOne(object value)
    {
        return (float)value < 1f;
    }

    private static bool IsAboveOne(object value)
    {
        return (float)value > 1f;
    }

    /// <summary>
    /// Resolves a staticResource reference. The key is the text left after stripping the braces and
    /// the word staticResource. The search covers the current canvas's resources, then each
    /// ancestor through m_parent until one matches, then the page's FixedPageResources when no
    /// canvas dictionary held the key. Brushes come back wrapped in a BrushHolder; PathGeometry
    /// and MatrixTransform come back as they are. Callers dereference the result without a null
    /// check, so every referenced key must resolve.
    /// </summary>
    private object FindResource(string key)
    {
        key = key.Trim(new char[] { '{', '}' }).Replace("staticResource", string.Empty);
        object resource = null;
        int pageIndex = this.page.GetDocument().GetPages().IndexOf(this.page);
        object[] resources = null;
        if (this.currentCanvas != null)
        {
            resources = this.GetResourceItems(this.currentCanvas.CanvasResources);
            resource = this.FindResourceByKey(resources, key);
        }
        if (this.currentCanvas != null && resource == null)
        {
            Canvas parent = this.currentCanvas;
            // m_parent links are set by RenderCanvas, so the ancestor walk only reaches canvases
            // that have been rendered as nested children.
            while (parent.m_parent != null)
            {
                parent = parent.m_parent as Canvas;
                resources = this.GetResourceItems(parent.CanvasResources);
                resource = this.FindResourceByKey(resources, key);
                if (resource != null)
                {
                    break;
                }
            }
        }
        // The page-level dictionary is taken from the package contents at pageIndex.
        if (resource == null && this.package.GetContents()[pageIndex].FixedPageResources != null)
        {
            resources = this.GetResourceItems(this.package.GetContents()[pageIndex].FixedPageResources);
            resource = this.FindResourceByKey(resources, key);
        }
        return resource;
    }

    /// <summary>
    /// Returns the items of a resource dictionary. A dictionary with a Source but no Items is read
    /// from that package part, deserialised as ResourceDictionary and stored back on the holder, so
    /// each external dictionary is read only once. A null holder or dictionary returns null.
    /// </summary>
    private object[] GetResourceItems(ResourcesHolder holder)
    {
        if (holder != null)
        {
            ResourceDictionary dictionary = holder.ResourceDictionary;
            if (dictionary != null && dictionary.Items == null && dictionary.Source != null && dictionary.Source != string.Empty)
            {
                TextReader textReader = new StreamReader(this.package.ReadConcatenated(dictionary.Source));
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(ResourceDictionary));
                XmlReaderSettings settings = new XmlReaderSettings();
                // DTD processing is ignored and no XmlResolver is set, so the reader does not
                // fetch DTDs or external entities named in the part.
                settings.DtdProcessing = DtdProcessing.Ignore;
                settings.XmlResolver = null;
                settings.CloseInput = true;
                using (XmlReader xmlReader = XmlReader.Create(textReader, settings))
                {
                    dictionary = (ResourceDictionary)xmlSerializer.Deserialize(xmlReader);
                }
                holder.ResourceDictionary = dictionary;
            }
        }
        if (holder == null || holder.ResourceDictionary == null)
        {
            return null;
        }
        return holder.ResourceDictionary.Items;
    }

    /// <summary>
    /// Returns the first resource whose Key equals key. The five brush types are wrapped in a new
    /// BrushHolder whose Item callers test by type. Geometries and matrix transforms are returned
    /// directly, and any other type never matches.
    /// </summary>
    private object FindResourceByKey(object[] resources, string key)
    {
        BrushHolder holder = new BrushHolder();
        if (resources != null && resources.Length != 0)
        {
            for (int index = 0; index < resources.Length; index++)
            {
                object result = resources[index];
                if (result is ColorBrushElement && (result as ColorBrushElement).Key == key)
                {
                    holder.Item = result;
                    return holder;
                }
                if (result is ImageBrush && (result as ImageBrush).Key == key)
                {
                    holder.Item = result;
                    return holder;
                }
                if (result is VisualBrush && (result as VisualBrush).Key == key)
                {
                    holder.Item = result;
                    return holder;
                }
                if (result is LinearGradientBrush2 && (result as LinearGradientBrush2).Key == key)
                {
                    holder.Item = result;
                    return holder;
                }
                if (result is RadialGradientBrush && (result as RadialGradientBrush).Key == key)
                {
                    holder.Item = result;
                    return holder;
                }
                if (result is PathGeometry && (result as PathGeometry).Key == key)
                {
                    return result as PathGeometry;
                }
                if (result is MatrixTransform && (result as MatrixTransform).Key == key)
                {
                    return result as MatrixTransform;
                }
            }
        }
        return null;
    }

    /// <summary>
    /// Draws a canvas and its children in document order. A state is pushed on the context, not on
    /// draw2D, and ApplyCanvasTransforms adds the transforms and clip. The canvas becomes
    /// currentCanvas for resource lookups while its children are drawn. Nested canvas opacities
    /// collect in opacityStack, and each path or glyph run writes the product of that stack and the
    /// canvas's own opacity. A child of any other type throws NotImplementedException naming its
    /// type.
    /// </summary>
    public void RenderCanvas(Canvas data, PageCanvas draw2D)
    {
        RenderContext savedState = this.GetContext().PushState();
        this.ApplyCanvasTransforms(data);
        // The canvas is linked to the enclosing canvas so that FindResource can climb through
        // ancestors. The link stays on the object after rendering.
        if (this.currentCanvas != null)
        {
            data.m_parent = this.currentCanvas;
        }
        this.currentCanvas = data;
        if (data.Opacity < 1.0)
        {
            this.GetContext().WriteFontSize((float)data.Opacity);
        }
        if (data.Items != null)
        {
            // The canvas's own opacity is read before the loop because the child branches
            // overwrite data.Opacity with the combined value.
            float opacity = (float)data.Opacity;
            foreach (object item in data.Items)
            {
                if (item is Canvas)
                {
                    // The canvas's opacity is on the stack only while the nested canvas is drawn.
                    // Remove deletes the first equal value, which is equivalent for a stack of
                    // plain numbers.
                    this.opacityStack.Add(opacity);
                    this.RenderCanvas((Canvas)item, draw2D);
                    this.opacityStack.Remove(opacity);
                }
                else if (item is Path2)
                {
                    // The stack is multiplied into combined and then multiplied by this canvas's
                    // opacity. For an outer canvas at 0.5 containing an inner one at 0.8, the
                    // stack inside the inner canvas holds 0.5, so its paths set its Opacity to 0.4
                    // and pass 0.4 to WriteFontSize.
                    float combined = 1f;
                    for (int index = 0; index < this.opacityStack.Count; index++)
                    {
                        combined = this.opacityStack[index] * combined;
                    }
                    this.currentCanvas.Opacity = (double)(combined * opacity);
                    this.GetContext().WriteFontSize((float)data.Opacity);
                    this.RenderPath((Path2)item, draw2D);
                }
                else if (item is Glyphs)
                {
                    float combined = 1f;
                    for (int index = 0; index < this.opacityStack.Count; index++)
                    {
                        combined = this.opacityStack[index] * combined;
                    }
                    this.currentCanvas.Opacity = (double)(combined * opacity);
                    this.GetContext().WriteFontSize((float)data.Opacity);
                    this.RenderGlyphs((Glyphs)item, draw2D);
                }
                else
                {
                    throw new NotImplementedException(item.GetType().ToString());
                }
            }
        }
        // currentCanvas returns to the parent, so later siblings look up resources in the
        // enclosing canvas again.
        this.currentCanvas = (Canvas)this.currentCanvas.m_parent;
        this.GetContext().RestoreState(savedState);
    }

    /// <summary>
    /// Applies a canvas's RenderTransform element first, then its RenderTransform attribute, each
    /// multiplied into the context's matrix, and finally clips the context to the canvas Clip. A
    /// null canvas throws.
    /// </summary>
    public void ApplyCanvasTransforms(Canvas data)
    {
        if (data == null)
        {
            throw new System.ArgumentNullException("data");
        }
        if (data.CanvasRenderTransform != null)
        {
            this.ApplyTransform(data.CanvasRenderTransform.MatrixTransform.Matrix);
        }
        if (data.RenderTransform != null)
        {
            this.ApplyTransform(data.RenderTransform);
        }
        if (data.Clip != null)
        {
            BezierPath clippingRegion = this.ParsePathData(data.Clip);
            this.GetContext().ClipPath(clippingRegion);
        }
    }

    /// <summary>
    /// Writes the converted matrix to the context without multiplying it into GetTextMatrix and
    /// without changing currentTransform, unlike ApplyTransform.
    /// </summary>
    public void RenderTransformString(string matrix, PageCanvas draw2D)
    {
        Matrix parsed = this.ParseMatrix(matrix);
        MatrixTransform3 transform = this.ToPdfTransform(parsed);
        this.GetContext().WriteTextMatrix(transform);
    }

    /// <summary>
    /// Parses the matrix, which may be a resource reference, converts it with ToPdfTransform,
    /// multiplies it into the context's tracked matrix and writes it out. The image-fill and mask
    /// code reads scales from that tracked matrix. currentTransform is overwritten, so it holds
    /// only the most recent matrix and not the product.
    /// </summary>
    public void ApplyTransform(string matrix)
    {
        MatrixTransform3 transform = this.ParseTransform(matrix);
        this.GetContext().GetTextMatrix().Multiply(transform);
        this.GetContext().WriteTextMatrix(transform);
        this.currentTransform = transform;
    }

    /// <summary>
    /// A staticResource reference is resolved to a MatrixTransform whose Matrix text is parsed.
    /// Inline text is parsed directly.
    /// </summary>
    private MatrixTransform3 ParseTransform(string matrix)
    {
        Matrix parsed = null;
        if (matrix.Contains("staticResource"))
        {
            MatrixTransform resource = this.FindResource(matrix) as MatrixTransform;
            parsed = this.ParseMatrix(resource.Matrix);
        }
        else
        {
            parsed = this.ParseMatrix(matrix);
        }
        return this.ToPdfTransform(parsed);
    }

    /// <summary>
    /// Conjugates the matrix with a vertical flip (scale 1,-1 on both sides). Scales stay the same,
    /// the two off-diagonal terms and the y translation change sign: 1,0,0,1,10,20 becomes
    /// 1,0,0,1,10,-20.
    /// </summary>
    private MatrixTransform3 ToPdfTransform(Matrix matrix)
    {
        MatrixTransform3 source = new MatrixTransform3();
        MatrixTransform3 result = new MatrixTransform3();
        source.SetMatrix(matrix);
        result.Scale(1f, -1f);
        result.Multiply(source);
        result.Scale(1f, -1f);
        return result;
    }

    /// <summary>
    /// Reads the first six comma-separated values. Fewer than six throws IndexOutOfRangeException.
    /// Only the two translation values go through ToPoints; the four linear terms are used
    /// unchanged.
    /// </summary>
    private Matrix ParseMatrix(string matrix)
    {
        if (matrix == null)
        {
            throw new System.ArgumentNullException("matrix");
        }
        float[] values = new float[6];
        string[] parts = matrix.Split(this.separators);
        for (int index = 0; index < values.Length; index++)
        {
            values[index] = XamlCanvasRenderer.ParseFloat(parts[index]);
        }
        return new Matrix(values[0], values[1], values[2], values[3], this.ToPoints((double)values[4]), this.ToPoints((double)values[5]));
    }

    /// <summary>
    /// Returns a font for the run at its em size in points and sets glyphMap to that font's glyph
    /// map, which the glyph lookups in RenderGlyphs and DrawGlyphRun read. Fonts from a URI are
    /// cached in the package resources, except on the route with no Unicode text. The method
    /// returns null when neither FontUri nor DeviceFontName is set.
    /// </summary>
    private MeasuredText CreateFont(Glyphs data)
    {
        PdfFont2 font = null;
        float size = this.ToPoints(data.FontRenderingEmSize);
        if (data.UnicodeString != null)
        {
            TextValue.IsRightToLeft(data.UnicodeString);
        }
        if (data.FontUri != null)
        {
            // A cached font is wrapped again at this run's size. When its text contains one
            // resolved string and BidiLevel equals another, the size is cut by 27.5%, so 20
            // becomes 14.5.
            if (this.package.GetResources().ContainsKey(data.FontUri))
            {
                font = this.package.GetResources()[data.FontUri];
                if (font.GetText().Contains(StringResolver.Decode(-76001909)) && data.BidiLevel == StringResolver.Decode(-75684756))
                {
                    float reducedSize = size - size * 0.275f;
                    font = new PdfFont2(font, reducedSize, true);
                }
                else
                {
                    font = new PdfFont2(font, size, true);
                }
                this.glyphMap = font.GetGlyphMap();
            }
            else if (data.UnicodeString != null)
            {
                // The font part must come back as a MemoryStream, or the cast throws
                // InvalidCastException.
                Stream stream = (MemoryStream)this.package.OpenEntry(data.FontUri);
                stream.Position = 0L;
                BinaryReader binReader = new BinaryReader(stream);
                FontSubsetter2 subsetter = new FontSubsetter2(binReader);
                string unicodeString = data.UnicodeString;
                ushort[] charTypes = new ushort[unicodeString.Length];
                KernelNativeMethods.GetStringTypeExW(2048u, CharClasses.CT_TYPE2, unicodeString, unicodeString.Length, charTypes);
                // Text with right-to-left characters is routed through a GDI+ memory font. Bold
                // and italic flags come from the subsetter's render state.
                if (this.ContainsRightToLeft(charTypes))
                {
                    bool isBold = subsetter.GetRenderState().IsBold();
                    bool isItalic = subsetter.GetRenderState().IsItalic();
                    stream.Position = 0L;
                    int length = (int)stream.Length;
                    // The font bytes are copied into unmanaged memory for AddMemoryFont. The block
                    // is not freed: the shared collection reads it for as long as it holds the font.
                    IntPtr fontData = Marshal.AllocCoTaskMem(length);
                    byte[] buffer = new byte[length];
                    stream.Read(buffer, 0, length);
                    Marshal.Copy(buffer, 0, fontData, length);
                    this.GetPrivateFonts().AddMemoryFont(fontData, length);
                    FontStyle style = FontStyle.Regular;
                    if (isBold)
                    {
                        style |= FontStyle.Bold;
                    }
                    if (isItalic)
                    {
                        style |= FontStyle.Italic;
                    }
                    // The family is found by the font's name in the shared private collection;
                    // when no name matches, the first family is used.
                    int familyIndex = this.FindFamilyIndex(subsetter.GetRenderState().FontName);
                    // The GDI+ font is created at size 1. The real size is passed separately to
                    // PdfFont2.
                    Font systemFont = new Font(this.GetPrivateFonts().Families[familyIndex], 1f, style);
                    if (systemFont.Name.Contains(StringResolver.Decode(-76001909)) && data.BidiLevel == StringResolver.Decode(-75684756))
                    {
                        float reducedSize = size - size * 0.275f;
                        font = new PdfFont2(systemFont, reducedSize, true);
                    }
                    else
                    {
                        font = new PdfFont2(systemFont, size, true);
                    }
                    this.glyphMap = font.GetGlyphMap();
                    this.package.GetResources().Add(data.FontUri, font);
                    stream.Dispose();
                    binReader.Close();
                    subsetter.Release();
                }
                else
                {
                    stream.Position = 0L;
                    // When the package has already loaded a font with this name, the new font's
                    // widths are compared with cached fonts of the same full name before choosing
                    // which object to keep.
                    if (this.package.LoadedFontNames.Count > 0)
                    {
                        bool identical = true;
                        if (this.package.LoadedFontNames.Contains(subsetter.GetRenderState().FontName))
                        {
                            PdfFont2 existing = null;
                            // A fresh id is taken from FontCounter, and the counter advances even
                            // when this candidate is not kept.
                            int fontId = this.package.FontCounter;
                            this.package.FontCounter = fontId + 1;
                            PdfFont2 candidate = new PdfFont2(stream, size, fontId.ToString(), this.styleStack.IsVisible());
                            foreach (KeyValuePair<string, PdfFont2> entry in this.package.GetResources())
                            {
                                // identical stays true when no cached font shares the full name or
                                // when every width matches. It turns false on a different width
                                // count or the first differing width.
                                if (entry.Value.GetContainer().FullName == subsetter.GetRenderState().FullName)
                                {
                                    existing = entry.Value;
                                    if (candidate.GetContainer().GetWidths().GetValues().GetCount() == existing.GetContainer().GetWidths().GetValues().GetCount())
                                    {
                                        for (int index = 0; index < candidate.GetContainer().GetWidths().GetValues().GetCount(); index++)
                                        {
                                            if (candidate.GetContainer().GetWidths()[index] != existing.GetContainer().GetWidths()[index])
                                            {
                                                identical = false;
                                                break;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        identical = false;
                                    }
                                }
                            }
                            stream.Position = 0L;
                            // Either way the font gets the id just taken, because FontCounter
                            // minus one equals fontId. Identical widths build a second font from
                            // the rewound stream; differing widths keep the candidate.
                            if (!identical)
                            {
                                font = candidate;
                            }
                            else
                            {
                                font = new PdfFont2(stream, size, (this.package.FontCounter - 1).ToString(), this.styleStack.IsVisible());
                            }
                            this.glyphMap = font.GetGlyphMap();
                        }
                        else
                        {
                            font = new PdfFont2(stream, size, this.styleStack.IsVisible());
                        }
                        this.glyphMap = font.GetGlyphMap();
                    }
                    else
                    {
                        font = new PdfFont2(stream, size, this.styleStack.IsVisible());
                    }
                    this.glyphMap = font.GetGlyphMap();
                    // The font's name is recorded and the font cached under its URI, and the
                    // method returns here rather than at the end.
                    this.package.LoadedFontNames.Add(font.GetContainer().FontName);
                    this.package.GetResources().Add(data.FontUri, font);
                    return font;
                }
            }
            else if (data.UnicodeString == null)
            {
                // A font used only through glyph indices is built from its part on every call and
                // is not cached.
                MemoryStream fontStream = (MemoryStream)this.package.OpenEntry(data.FontUri);
                fontStream.Position = 0L;
                font = new PdfFont2(fontStream, size, this.styleStack.IsVisible());
                this.glyphMap = font.GetGlyphMap();
            }
        }
        else if (data.DeviceFontName != null)
        {
            // A device font is created through GDI+ by name, with bold or italic taken from the
            // style simulations.
            font = new PdfFont2(new Font(data.DeviceFontName, size, this.ToFontStyle(data.StyleSimulations)), true, false, this.styleStack.IsVisible());
            this.glyphMap = font.GetGlyphMap();
        }
        return font;
    }

    /// <summary>
    /// Turns a fill value into a brush. Null returns null. A staticResource resolves to a solid or
    /// gradient brush, and other resource brush types give the transparent brush from
    /// ColorBrushCache. A DynamicResource is parsed as in RenderPath. Any other text is a color
    /// parsed with ColorTranslator.FromHtml.
    /// </summary>
    private CloneableNode CreateBrush(string value)
    {
        if (value == null)
        {
            return null;
        }
        if (value.Contains("staticResource"))
        {
            CloneableNode brush = ColorBrushCache.GetTransparent();
            BrushHolder holder = this.FindResource(value) as BrushHolder;
            if (holder.Item is ColorBrushElement)
            {
                brush = new ColorStyle((DeviceColor)this.ParseColor((holder.Item as ColorBrushElement).Color));
            }
            else if (holder.Item is LinearGradientBrush2)
            {
                brush = this.CreateLinearGradient(holder.Item as LinearGradientBrush2);
            }
            else if (holder.Item is RadialGradientBrush)
            {
                brush = this.CreateRadialGradient(holder.Item as RadialGradientBrush);
            }
            return brush;
        }
        // With exactly five values, this pushes a state on the page record, switches it to CMYK
        // and uses values 1 to 4. Any other count returns null.
        if (value.Contains("DynamicResource"))
        {
            CloneableNode brush = ColorBrushCache.GetTransparent();
            string[] colorParts = Regex.Split(Regex.Split(value, "ContextColor ")[1], ",");
            float[] colorValues = new float[colorParts.Length];
            if (colorValues.Length == 5)
            {
                this.page.GetCurrentRecord().PushState();
                this.page.GetCurrentRecord().SetColorMode(ColorSpace3.CMYK);
                for (int index = 0; index < colorParts.Length; index++)
                {
                    colorValues[index] = Convert.ToSingle(colorParts[index], CultureInfo.InvariantCulture);
                }
                brush = new ColorStyle(new DeviceColor(colorValues[1], colorValues[2], colorValues[3], colorValues[4]));
            }
            else
            {
                brush = null;
            }
            return brush;
        }
        return new ColorStyle(new DeviceColor(ColorTranslator.FromHtml(value)));
    }

    /// <summary>
    /// Maps the style simulations to a GDI+ FontStyle; no simulation gives Regular.
    /// </summary>
    private FontStyle ToFontStyle(XpsFontStyleSimulation simulation)
    {
        FontStyle style = FontStyle.Regular;
        switch (simulation)
        {
            case XpsFontStyleSimulation.BoldItalicSimulation:
                style = FontStyle.Bold | FontStyle.Italic;
                break;
            case XpsFontStyleSimulation.BoldSimulation:
                style = FontStyle.Bold;
                break;
            case XpsFontStyleSimulation.ItalicSimulation:
                style = FontStyle.Italic;
                break;
        }
        return style;
    }

    /// <summary>
    /// Every coordinate, length and font size conversion in the renderer goes through here and the
    /// point overload below.
    /// </summary>
    private float ToPoints(double value)
    {
        return this.dpiConverter.FromBase((float)value, MeasureUnit2.Point);
    }

    private PointF ToPoints(PointF point)
    {
        float x = this.ToPoints((double)point.X);
        return new PointF(x, this.ToPoints((double)point.Y));
    }

    /// <summary>
    /// Searches the shared private font collection for an exact family name and returns 0 when
    /// nothing matches.
    /// </summary>
    private int FindFamilyIndex(string name)
    {
        for (int index = 0; index < this.GetPrivateFonts().Families.Length; index++)
        {
            if (this.GetPrivateFonts().Families[index].Name == name)
            {
                return index;
            }
        }
        return 0;
    }

    /// <summary>
    /// Accepts either three or four comma-separated channels or an HTML-style color. With four
    /// values the first is alpha; with three, alpha is 1. Each channel of exactly 1.0 becomes 255,
    /// and any other channel is multiplied by 256 and truncated: 0.5 gives 128 and 0.999 gives 255.
    /// 1.0 is handled separately because 256 is outside 0–255 and Color.FromArgb would throw. A
    /// list of only two parts throws IndexOutOfRangeException.
    /// </summary>
    private Color ParseColor(string value)
    {
        string[] parts = value.Replace("Opacity=", string.Empty).Split(new char[] { ',' });
        Color color = Color.Empty;
        if (parts != null && parts.Length > 1)
        {
            int index = 0;
            double[] channels = new double[4];
            if (parts.Length == 4)
            {
                channels[0] = XamlCanvasRenderer.ParseDouble(parts[index++]);
            }
            else
            {
                channels[0] = 1.0;
            }
            channels[1] = XamlCanvasRenderer.ParseDouble(parts[index++]);
            channels[2] = XamlCanvasRenderer.ParseDouble(parts[index++]);
            channels[3] = XamlCanvasRenderer.ParseDouble(parts[index++]);
            color = Color.FromArgb((int)((channels[0] == 1.0) ? 255.0 : (channels[0] * 256.0)), (int)((channels[1] == 1.0) ? 255.0 : (channels[1] * 256.0)), (int)((channels[2] == 1.0) ? 255.0 : (channels[2] * 256.0)), (int)((channels[3] == 1.0) ? 255.0 : (channels[3] * 256.0)));
            return color;
        }
        return ColorTranslator.FromHtml(value);
    }

    /// <summary>
    /// Parses with the invariant culture and NumberStyles.Any, returning 0 when parsing fails.
    /// Under those settings a comma is a thousands separator, so "0,5" would read as 5. For it-IT
    /// and de-DE, commas are first turned into points, so "0,5" reads as 0.5.
    /// </summary>
    internal static float ParseFloat(string text)
    {
        float result = 0f;
        if (CultureInfo.CurrentCulture.ToString() == "it-IT")
        {
            text = text.Replace(',', '.');
        }
        else if (CultureInfo.CurrentCulture.ToString() == "de-DE")
        {
            text = text.Replace(',', '.');
        }
        if (float.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, out result))
        {
            result = float.Parse(text, CultureInfo.InvariantCulture);
        }
        return result;
    }

    /// <summary>
    /// Parses with the invariant culture and NumberStyles.Any and returns 0 when parsing fails.
    /// Commas are not replaced here.
    /// </summary>
    internal static double ParseDouble(string text)
    {
        double result = 0.0;
        if (double.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, out result))
        {
            result = double.Parse(text, CultureInfo.InvariantCulture);
        }
        return result;
    }

    /// <summary>
    /// Places a run one character at a time. Each character becomes a label with font, brush,
    /// layout and, for simulated bold, the bold pen, and starts where the previous label ended or
    /// at its left edge plus the advance. Advances come from a resolved component cluster width,
    /// from the advance field of a ':' entry, or from the measured character width. Characters
    /// beyond the number of entries are drawn afterwards as one string.
    /// </summary>
    private void DrawGlyphRun(Glyphs glyphs, PointF origin, string[] indices, List<string> inputList, MeasuredText font, CloneableNode brush, Pen2 boldPen, Paragraph2 sf, bool boldSimulation, List<string> componentFinal, float descent)
    {
        RectangleF bounds;
        float advance = 0f;
        PlacedItem placed = null;
        LabelElement label = new LabelElement();
        int componentIndex = 0;
        int runLength;
        // runLength is the smaller of the character count and the entry count. With 5 characters
        // and 3 entries, 3 are placed here and extraCount 2 are drawn after the loop.
        int extraCount = inputList.Count - indices.Length;
        if (extraCount < 0)
        {
            runLength = inputList.Count;
        }
        else
        {
            runLength = indices.Length;
        }
        for (int index = 0; index < runLength; index++)
        {
            label.Text(inputList[index]);
            label.Encoding(font);
            label.Format(brush);
            if (boldSimulation)
            {
                label.Fill(boldPen);
            }
            label.Layout(sf);
            // From the second character on, x is the previous label's left edge plus the current
            // advance, or its right edge when the advance is 0.
            if (placed != null && advance != 0f)
            {
                bounds = placed.Bounds();
                origin.X = bounds.Left + advance;
            }
            else if (placed != null)
            {
                bounds = placed.Bounds();
                origin.X = bounds.Right;
            }
            this.context.UseAutoSize = false;
            bool resolved = false;
            // A component is resolved only when the entry contains the component's text and a 'u'.
            // componentIndex advances after each such match, whether or not the glyph resolves.
            if (componentFinal != null && componentFinal.Count > componentIndex && indices[index] != null && indices[index].Contains(componentFinal[componentIndex]) && indices[index].Length > 0 && indices[index].Contains("u"))
            {
                int glyphCode = int.Parse(componentFinal[componentIndex], CultureInfo.InvariantCulture);
                GlyphCell cell = this.glyphMap.LookupCodeGlyph(glyphCode);
                if (cell.Flags == 32 || cell.Flags == -1 || glyphCode == cell.Flags)
                {
                    if (this.glyphMap.GetResolvedGlyphMap().ContainsKey(glyphCode))
                    {
                        cell = this.glyphMap.GetResolvedGlyphMap()[glyphCode];
                        resolved = true;
                        advance = cell.Cluster;
                        float baseSize = font.GetBaseSize();
                        // The cluster width is in thousandths of the base size: a width of 500 at
                        // base size 12 gives an advance of 6.
                        advance *= 0.001f * baseSize;
                    }
                }
                componentIndex++;
            }
            // An entry with ':' is overwritten in the caller's array by its text after the first
            // comma, or by an empty string when it has no comma. The advance is that value
            // truncated to an integer, times the em size over 100, then passed through ToPoints.
            // With ",50" and em size 16 the advance is 8 before conversion.
            if (indices[index].Length > 0 && indices[index].Contains(":"))
            {
                indices[index] = indices[index].Contains(",") ? indices[index].Split(',')[1] : string.Empty;
                if (indices[index] != string.Empty)
                {
                    advance = (float)((int)float.Parse(indices[index], CultureInfo.InvariantCulture) * glyphs.FontRenderingEmSize / 100.0);
                }
                advance = this.ToPoints((double)advance);
            }
            else if (indices[index] != null && !resolved && (indices[index].Length == 0 || !indices[index].Contains(":")))
            {
                // Any other entry that was not resolved uses the character's own measured width.
                advance = font.MeasureChar(inputList[index].ToCharArray()[0], sf);
            }
            // An advance wider than the character's natural width creates a label sized to the
            // advance, provided the baseline lies above the page height minus the descent. A
            // baseline in that area otherwise draws the label at its natural size. A baseline
            // below it draws with DrawString and moves x by the advance itself.
            if (advance > 0f && advance > font.MeasureChar(inputList[index].ToCharArray()[0], sf) && this.baselineY < this.page.GetSize().Height - descent)
            {
                placed = label.CreateSized(this.page, origin, advance, new ImageDescriptor());
            }
            else if (this.baselineY < this.page.GetSize().Height - descent)
            {
                placed = label.Draw(this.page, origin);
            }
            else
            {
                this.context.DrawString(label.Text(), font, boldPen, brush, origin, sf);
                origin.X += advance;
            }
        }
        // After the loop, x moves past the last placed label so that any remaining characters
        // follow it.
        if (advance > 0f && placed != null)
        {
            bounds = placed.Bounds();
            origin.X = bounds.X + advance;
        }
        else if (placed != null)
        {
            bounds = placed.Bounds();
            origin.X = bounds.Right;
        }
        string remaining = string.Empty;
        if (extraCount > 0)
        {
            int start = indices.Length;
            for (int offset = 0; offset < extraCount; offset++)
            {
                remaining += inputList[start + offset];
            }
            if (!boldSimulation)
            {
                this.context.DrawString(remaining, font, brush, origin, sf);
                return;
            }
            this.context.DrawString(remaining, font, boldPen, brush, origin, sf);
        }
    }

    /// <summary>
    /// Does nothing. The instance holds references only, so nothing is released here.
    /// </summary>
    public void Dispose()
    {
    }

    /// <summary>
    /// The page's current drawing record, on which state pushes, matrix writes and clips are made.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PageCanvas context;

    /// <summary>
    /// Supplies the page size, the document for page lookup and the annotation list for links.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfPage4 page;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DpiConverter dpiConverter;

    /// <summary>
    /// The document package, which serves font, image and resource parts and caches fonts by URI.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PackageReader3 package;

    /// <summary>
    /// The last matrix passed to ApplyTransform, used to scale link rectangles; it is not the
    /// accumulated product.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private MatrixTransform3 currentTransform;

    /// <summary>
    /// The canvas currently being drawn, the starting point for resource lookups.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Canvas currentCanvas;

    /// <summary>
    /// The baseline y of the current glyph run in points, compared with the page height when text
    /// is placed.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float baselineY;

    /// <summary>
    /// Set by ParsePathData when the parsed data had an L segment; RenderGlyphs reads it after
    /// parsing a clip.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool hasLineSegments;

    /// <summary>
    /// The glyph map of the font most recently made by CreateFont; index lookups use it, so
    /// CreateFont must run first.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private FontSubsetter2 glyphMap;

    /// <summary>
    /// The viewport of the last visual-brush fill, used to draw a degenerate line path.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RectangleF visualViewport;

    /// <summary>
    /// The state pushed for the last visual-brush fill; later paths may pop it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RenderContext visualState;

    /// <summary>
    /// The key set by IsImageCached and read straight after it to look up or store an image frame.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string imageKey;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfDocument2 fontCache;

    /// <summary>
    /// The number of tiled image fills drawn so far; once it is non-zero, RenderGlyphs folds
    /// transforms into origin and size.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int tiledImageCount;

    /// <summary>
    /// Splits matrix texts on commas in ParseMatrix and in the brush-transform readers.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private char[] separators = new char[]
    {
        ','
    };

    /// <summary>
    /// Its IsVisible value is passed into each PdfFont2 created from a font stream or a device font
    /// name.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private FlagHolder styleStack = new FlagHolder();

    /// <summary>
    /// The opacities of the enclosing nested canvases, multiplied together for each path and glyph
    /// run drawn.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private List<float> opacityStack = new List<float>();
}
