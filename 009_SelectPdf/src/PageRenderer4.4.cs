/*
 * Turns text-showing operators into drawing calls and recorded text positions, all through one
 * shared renderer state. EmitTextRun, EmitSpacedText and EmitCharRun follow the same path: look up
 * the current font in resources, keep its size in step, pass an ImageDrawer the font maps and the
 * top-of-stack transforms, then either let the drawer draw or replay glyph content streams through
 * RenderText or RenderContent. Each drawer call returns a value kept in asrk, and the next run
 * starts that far to the right. AdvanceLine sets asro, so the next run restarts at the cursor
 * position instead. The colour, rectangle, clip and spacing handlers set the fields that the
 * emitters read.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

internal sealed partial class PageRenderer4
{
    /// <summary>
    /// Draws each character of c by running its glyph content stream from the font's aris
    /// dictionary as a nested page render, then moves the top pivot on by an advance width.
    /// Transform, matrix and graphics stack are saved per character and restored at the end of each
    /// loop pass.
    /// </summary>
    private void RenderText(EmbeddedFont2 a, string c)
    {
        for (int i = 0; i < c.Length; i++)
        {
            char ch = c[i];
            string glyphName = a.MapGlyphText(ch.ToString());
            // When aris lacks the mapped name, the name is passed through
            // EmbeddedFont2.GetGlyphName as a fallback lookup key. When aris is null, every
            // character is skipped further down.
            if (a.aris != null)
            {
                if (!a.aris.ContainsKey(glyphName))
                    glyphName = EmbeddedFont2.GetGlyphName(glyphName);
            }
            string hexName = string.Empty;
            string hexKey = string.Empty;
            // This hex-name lookup only runs for single-character input, which is how
            // EmitSpacedText calls this method. The string map is looked up with the character
            // code as a decimal string (for example "65" for 'A'); a missing entry leaves the hex
            // name empty.
            if (c.Length == 1)
            {
                Dictionary<string, string> stringMap = a.GetStringMap();
                int code = c.ToCharArray()[0];
                if (!stringMap.TryGetValue(code.ToString(), out hexName))
                    hexName = string.Empty;
                // Only a seven-character value with the given prefix is parsed. The raw value is
                // kept in hexKey so that the glyph stream can be fetched under that key later.
                if (hexName.Length == 7 && hexName.ToLowerInvariant().StartsWith(StringResolver.Decode(-75509702)))
                {
                    hexKey = hexName;
                    hexName = a.ParseHexChar(hexName);
                }
                else
                    hexName = string.Empty;
            }
            if (a.aris == null)
                continue;
            // The character is skipped unless aris holds the glyph name or the parsed hex name
            // equals it. In the second case the stream is read under hexKey.
            if (!a.aris.ContainsKey(glyphName) && hexName != glyphName)
                continue;

            astg = glyphName + a.GetEncodingHint();
            MemoryStream destination = new MemoryStream();
            PdfStream2 glyphStream;
            if (hexName == glyphName && hexKey != string.Empty)
                glyphStream = a.aris[hexKey];
            else
                glyphStream = a.aris[glyphName];
            byte[] bytes = TextValue.aclb(StringResolver.Decode(-75751888));
            // The stream's filters are applied before it is copied, so the parser receives decoded
            // content. The resolved trailing bytes are appended after the glyph content.
            glyphStream.arpl = true;
            glyphStream.ApplyFilterChain();
            glyphStream.GetStream().WriteTo((Stream)destination);
            destination.Write(bytes, 0, bytes.Length);
            bool data = false;
            AffineTransform savedTransform = GetTopTransform();
            Matrix savedMatrix = GetTopMatrix();
            // Combined matrix for this glyph: the pivot premultiplied onto the current transform.
            // The font's six-number matrix entry, when present, is multiplied in front of it.
            AffineTransform matrix3 = GetTopPivot() * GetTopTransform();
            Stack<DrawingStyle> bnbStack = GraphicsStack;
            if (a.GetFontDictionary().ContainsKey2(StringResolver.Decode(-75590643)))
            {
                ObjectArray2 field = a.GetFontDictionary().GetValue(StringResolver.Decode(-75590643)) as ObjectArray2;
                // All six array entries must be NumericValue. With a font matrix scaling by 0.001
                // and a combined M11 of 12 (no shear), asta becomes 0.012. When the entry is
                // absent, asta keeps whatever value it held before.
                assw = new AffineTransform((field[0] as NumericValue).FloatValue(), (field[1] as NumericValue).FloatValue(), (field[2] as NumericValue).FloatValue(), (field[3] as NumericValue).FloatValue(), (field[4] as NumericValue).FloatValue(), (field[5] as NumericValue).FloatValue());
                matrix3 = assw * matrix3;
                asta = (float)matrix3.M11();
            }
            if (destination != null)
            {
                ContentParser parser = new ContentParser(destination.ToArray());
                astb = parser.Parse();
                // Scans the parsed operators. astj is set when one matches a resolved constant.
                // data is set when, once the characters in asqt are stripped, one matches either
                // of two other constants, and it decides below whether the glyph matrix is
                // installed.
                for (int index = 0; index < astb.GetChildren().Count; index++)
                {
                    string str3 = astb.GetChildren()[index].zlc();
                    if (str3 == StringResolver.Decode(-75668017))
                        astj = true;
                    char[] chArray = asqt;
                    for (int index2 = 0; index2 < chArray.Length; index2++)
                    {
                        char ch2 = chArray[index2];
                        if (str3.Contains(ch2.ToString()))
                            str3 = str3.Replace(ch2.ToString(), string.Empty);
                    }
                    if (str3.Trim() == StringResolver.Decode(-75525908) || str3.Trim() == StringResolver.Decode(-75525979))
                        data = true;
                }
                // Resources are switched to the font's own arir only for the nested Render call
                // and restored afterwards. Without the restore, later page operators would look up
                // names in the font's resources.
                PropertyBag savedResources = resources;
                resources = a.arir;
                astd = new TransformStack(GetTopOffset());
                aste = a;
                astc = true;
                // Only glyphs flagged by data get the combined glyph matrix installed as both the
                // top transform and the top Matrix before rendering. For the same glyphs, the
                // pivot is reset to ClipMatrix afterwards.
                if (data)
                {
                    SetTopTransform(new AffineTransform((float)matrix3.M11(), (float)matrix3.M12(), (float)matrix3.M21(), (float)matrix3.M22(), (float)matrix3.M31(), (float)matrix3.M32()));
                    SetTopMatrix(new Matrix((float)matrix3.M11(), (float)matrix3.M12(), (float)matrix3.M21(), (float)matrix3.M22(), (float)matrix3.M31(), (float)matrix3.M32()));
                }
                Render();
                resources = savedResources;
                if (data)
                    SetTopPivot(ClipMatrix);
            }
            // Advance after drawing: one named glyph moves the pivot by assy's X times asta. A
            // matching character moves it by SpaceMatrix.M11 times asta, but only when data was
            // not set.
            if (glyphName == StringResolver.Decode(-75561101))
            {
                float advance = (float)assy.GetX();
                SetTopPivot(OffsetByDistance(GetTopPivot(), (float)(advance * asta), true));
            }
            else
            {
                ch = c[i];
                if (ch.ToString() == StringResolver.Decode(-75665965) && !data)
                {
                    float spaceWidth = (float)SpaceMatrix.M11();
                    SetTopPivot(OffsetByDistance(GetTopPivot(), (float)(spaceWidth * asta), true));
                }
            }
            // Restores the state saved before rendering. GraphicsStack gets back the reference
            // captured at the start of this pass.
            SetTopTransform(savedTransform);
            SetTopMatrix(savedMatrix);
            GraphicsStack = bnbStack;
        }
    }

    /// <summary>
    /// Shows one text string with the current font. It records the drawn elements in assp, and
    /// records a TextPlacement in TextRuns when the decoded text matches any of the checked
    /// patterns. Parameter c is not read.
    /// </summary>
    private void EmitTextRun(string[] a, string c)
    {
        string str1 = string.Join(string.Empty, a);
        // Returns without drawing when the current layer's font name is not a key in resources.
        if (!resources.Contains(GetTopLayerText()))
            return;
        (resources[GetTopLayerText()] as EmbeddedFont2).SetCidMode(resources.AllSameKind());
        if ((resources[GetTopLayerText()] as EmbeddedFont2).GetFontSize() != GetTopLayerWidth())
            (resources[GetTopLayerText()] as EmbeddedFont2).SetFontSize(GetTopLayerWidth());
        EmbeddedFont2 font = resources[GetTopLayerText()] as EmbeddedFont2;
        str1 = font.ParseTextOperand(str1, resources.AllSameKind());
        ImageDrawer drawer = new ImageDrawer(str1, GetTopOffset());
        drawer.agua(font.GetFontName());
        drawer.agua(font.GetFontStyle());
        drawer.agua(font.GetFont());
        drawer.agua(GetTopLayerWidth());
        // asri, which SetCharSpacing sets, goes to the drawer both here and as a numeric argument
        // of the draw call.
        drawer.aguh(asri);
        drawer.agug(font.GetBaseFontName());
        drawer.agsq = font.GetGlyphIndexMap();
        drawer.agsr = font.ScaleFactor;
        drawer.aguh(str1);
        drawer.agsu = IsFilled;
        drawer.agsv = HasClipPath;
        drawer.agss = asse;
        drawer.agtc = font.GetSharedCharNames();
        Dictionary<int, int> glyphIndexMap = font.GetGlyphIndexMap();
        drawer.agrr = font.UseSymbolEncoding;
        drawer.agrs = font.arhy;
        drawer.agst = font.IsCompositeFont();
        drawer.agsw = font.GetCodeToNameMap();
        drawer.agrq = font.GetNameToCodeMap();
        drawer.agtd = font.GetGlyphEncoding();
        drawer.agtf = font;
        drawer.agti = font.arik;
        drawer.agrj = GetTopTransform();
        drawer.agri = GetTopScale();
        drawer.agrh = GetTopLayerIndex();
        drawer.agrk = GetTopOffset();
        drawer.agrg = GetTopOffset();
        drawer.agrn = GetTopLayerText();
        drawer.agsz = font.GetCodeToGidMap();
        drawer.agra = GetTopFontSize();
        drawer.aguf(font.GetEncodingName());
        drawer.agtk = GetTopLayerAscent();
        drawer.agua(assb);
        drawer.agtl = assl;
        drawer.agtp = assr;
        drawer.agtq = asss;
        drawer.agts = assn;
        if (font.GetFontInfo() != null)
            drawer.agtj = font.GetFontInfo().IntValue();
        // For symbol-encoded fonts the drawer also gets the string map and ariz. assf collects
        // each distinct ariz value once.
        if (font.UseSymbolEncoding)
        {
            drawer.agrr = true;
            drawer.agsx = font.aria;
            drawer.agsy = font.GetStringMap();
            drawer.agrt = font.ariz;
            if (!assf.Contains(drawer.agrt))
                assf.Add(drawer.agrt);
        }
        if (GetStrokeBrush() != null)
        {
            // When line spacing is not 1, its value is stored in assc first. ResolveColor reads
            // assc as the alpha for RGB and gray colours, so the stroke brush is rebuilt with that
            // alpha before it is handed to the drawer.
            if (GetLayerLineSpacing() != 1f)
            {
                assc = GetLayerLineSpacing();
                ApplyColorBrush(ResolveColor(FontArgs, StringResolver.Decode(-75586029), FontName));
                drawer.agua(GetStrokeBrush());
            }
            else
                drawer.agua(GetStrokeBrush());
        }
        else
            drawer.agua(new SolidBrush(Color.Black));
        if (GetFillBrush() != null)
            drawer.aguf(GetFillBrush());
        drawer.aguf(GetTopLayer().OffsetY());
        drawer.agug(GetTopLayer().OffsetX());
        // An indent width of 100 leaves the drawer's agte untouched. Any other value is passed as
        // a fraction, for example 80 becomes 0.8.
        if (GetIndentWidth() != 100f)
            drawer.agte = GetIndentWidth() / 100f;
        if (PendingNewLine)
            PendingNewLine = false;
        AffineTransform glyphTransform = default(AffineTransform);
        // Fonts whose Config.afab() differs from the resolved constant are drawn by the
        // ImageDrawer. Fonts that match are replayed glyph by glyph through RenderText.
        if (font.Config.afab() != StringResolver.Decode(-75517621))
        {
            // asro is set by AdvanceLine. The first run after it starts at the cursor position and
            // clears the flag. Later runs start at CurrentPoint.X plus asrk, the value returned by
            // the previous draw call.
            if (asro)
            {
                asro = false;
                CurrentPoint = GetCursorPosition();
                // The drawing origin is raised by a quarter of the layer extent: with an extent of
                // 20 and a cursor Y of 100, the drawer starts at Y 95. Its elements are copied
                // into assp and then cleared from the drawer. assq keeps the drawer itself only
                // when asrr is set.
                asrk = drawer.agua(GetGraphics(), new PointF(CurrentPoint.X, CurrentPoint.Y + -GetTopLayerExtent() / 4f), (double)asri, glyphIndexMap, (double)font.GetHeightScale(), font.aria, font.GetStringMap(), font.arib, out glyphTransform);
                assp.AddRange((IEnumerable<TextElement4>)drawer.agto);
                if (asrr)
                    assq.Add(drawer);
                drawer.agto.Clear();
            }
            else
            {
                CurrentPoint = new PointF(CurrentPoint.X + asrk, CurrentPoint.Y);
                asrk = drawer.agua(GetGraphics(), new PointF(CurrentPoint.X, CurrentPoint.Y + -GetTopLayerExtent() / 4f), (double)asri, glyphIndexMap, (double)font.GetHeightScale(), font.aria, font.GetStringMap(), font.arib, out glyphTransform);
                assp.AddRange((IEnumerable<TextElement4>)drawer.agto);
                drawer.agto.Clear();
            }
        }
        else
        {
            AffineTransform savedPivot = GetTopPivot();
            EmbeddedFont2 savedFont = font;
            Graphics graphics = GetGraphics();
            // The Graphics transform is replaced with the top offset matrix, then shifted by the
            // pivot's Y translation. This happens before the glyph streams are rendered, and astf
            // is reset to 0.
            graphics.Transform = new Matrix((float)GetTopOffset().M11(), (float)GetTopOffset().M12(), (float)GetTopOffset().M21(), (float)GetTopOffset().M22(), (float)GetTopOffset().M31(), (float)GetTopOffset().M32());
            GetGraphics().TranslateTransform(0f, (float)GetTopPivot().M32());
            astf = 0f;
            RenderText(font, str1);
            // Only the pivot is restored after the glyph replay. The Graphics transform set above
            // stays in place.
            SetTopPivot(savedPivot);
            font = savedFont;
        }
        // On the glyph-replay path the out value was never assigned, so the top scale is set to a
        // default AffineTransform.
        SetTopScale(glyphTransform);
        string text = drawer.agrw;
        // Unless arhs is set, the drawer's text is decoded through the code-to-name map when it
        // has entries, otherwise through the string map.
        if (!font.arhs)
        {
            if (font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0)
                text = font.DecodeWithMap(text);
            else if (font.GetStringMap() != null && font.GetStringMap().Count > 0)
                text = font.ResolveEscapes(text);
        }
        DpiConverter converter = new DpiConverter();
        float baseline = converter.FromBase(Origin, MeasureUnit2.Point);
        // Each text run here ends by calling AdvanceLine, which moves asqy.Y down and sets asro
        // for the next run.
        AdvanceLine();
        if (text.Contains(StringResolver.Decode(-75586000)) || text.Contains(StringResolver.Decode(-75666535)) || IsAdjustmentToken(text) || text.Contains(StringResolver.Decode(-75585586)))
        {
            // Font size for measuring is pivot M11 times layer width. For example, a pivot scale
            // of 2 and a width of 10 give a 20-point GDI+ font named after the layer text.
            float size = (float)GetTopPivot().M11() * GetTopLayerWidth();
            Font font2 = new Font(GetTopLayerText(), size);
            SizeF sizeF = GetGraphics().MeasureString(text, font2);
            font2.Dispose();
            // Position is transform times pivot, shifted down by the baseline converted to points.
            // The Y axis is then negated and lowered by the font size to get TextOrigin.
            AffineTransform position = GetTopTransform() * GetTopPivot();
            position *= new AffineTransform(1d, 0d, 0d, 1d, 0d, -baseline);
            TextOrigin = new PointF((float)position.M31(), -((float)position.M32() + size));
            Regex regex = new Regex(StringResolver.Decode(-75585595), RegexOptions.IgnoreCase | RegexOptions.Compiled);
            string empty = string.Empty;
            // Only the last regex match is kept. When the text is an adjustment token or contains
            // the second constant, the whole text with a prefix replaces it.
            foreach (object match in regex.Matches(text))
                empty = ((Match)match).Value;
            if (IsAdjustmentToken(drawer.agrw) || text.Contains(StringResolver.Decode(-75664277)))
                empty = StringResolver.Decode(-75585539) + text;
            TextPlacement placement = new TextPlacement(asqr, empty, new PointF(TextOrigin.X, TextOrigin.Y), sizeF.Width, sizeF.Height);
            TextRuns.Add(placement);
        }
    }

    /// <summary>
    /// Works like EmitTextRun but sets none of the fill, clip or alpha options on the drawer, never
    /// calls AdvanceLine, and records no TextPlacement.
    /// </summary>
    private void EmitSpacedText(string[] a, string c)
    {
        string str1 = string.Join(string.Empty, a);
        if (!resources.Contains(GetTopLayerText()))
            return;
        (resources[GetTopLayerText()] as EmbeddedFont2).SetCidMode(resources.AllSameKind());
        if ((resources[GetTopLayerText()] as EmbeddedFont2).GetFontSize() != GetTopLayerWidth())
            (resources[GetTopLayerText()] as EmbeddedFont2).SetFontSize(GetTopLayerWidth());
        EmbeddedFont2 font = resources[GetTopLayerText()] as EmbeddedFont2;
        str1 = font.ParseTextOperand(str1, resources.AllSameKind());
        ImageDrawer drawer = new ImageDrawer(str1, GetTopOffset());
        drawer.agua(font.GetFontName());
        drawer.agua(font.GetFontStyle());
        drawer.agua(GetTopLayerWidth());
        drawer.aguh(asri);
        drawer.agua(font.GetFont());
        drawer.agug(font.GetBaseFontName());
        drawer.agsq = font.GetGlyphIndexMap();
        drawer.agsr = font.ScaleFactor;
        drawer.aguh(str1);
        drawer.agss = asse;
        drawer.agtc = font.GetSharedCharNames();
        Dictionary<int, int> glyphIndexMap = font.GetGlyphIndexMap();
        drawer.agrr = font.UseSymbolEncoding;
        drawer.agrs = font.arhy;
        drawer.agst = font.IsCompositeFont();
        drawer.agsw = font.GetCodeToNameMap();
        drawer.agrq = font.GetNameToCodeMap();
        drawer.agtd = font.GetGlyphEncoding();
        drawer.agtf = font;
        drawer.agti = font.arik;
        drawer.agrj = GetTopTransform();
        drawer.agri = GetTopScale();
        drawer.agrh = GetTopLayerIndex();
        drawer.agrk = GetTopOffset();
        drawer.agrg = GetTopOffset();
        drawer.agrn = GetTopLayerText();
        drawer.agsz = font.GetCodeToGidMap();
        drawer.agra = GetTopFontSize();
        drawer.aguf(font.GetEncodingName());
        drawer.agtk = GetTopLayerAscent();
        drawer.agua(assb);
        drawer.agtl = assl;
        drawer.agtp = assr;
        drawer.agtq = asss;
        drawer.agts = assn;
        if (font.GetFontInfo() != null)
            drawer.agtj = font.GetFontInfo().IntValue();
        if (font.UseSymbolEncoding)
        {
            drawer.agrr = true;
            drawer.agsx = font.aria;
            drawer.agsy = font.GetStringMap();
            drawer.agrt = font.ariz;
            if (!assf.Contains(drawer.agrt))
                assf.Add(drawer.agrt);
        }
        if (GetStrokeBrush() != null)
            drawer.agua(GetStrokeBrush());
        else
            drawer.agua(new SolidBrush(Color.Black));
        if (GetFillBrush() != null)
            drawer.aguf(GetFillBrush());
        drawer.aguf(GetTopLayer().OffsetY());
        drawer.agug(GetTopLayer().OffsetX());
        if (GetIndentWidth() != 100f)
            drawer.agte = GetIndentWidth() / 100f;
        if (PendingNewLine)
            PendingNewLine = false;
        AffineTransform glyphTransform = default(AffineTransform);
        if (font.Config.afab() != StringResolver.Decode(-75517621))
        {
            if (asro)
            {
                asro = false;
                CurrentPoint = GetCursorPosition();
                asrk = drawer.agua(GetGraphics(), new PointF(CurrentPoint.X, CurrentPoint.Y + -GetTopLayerExtent() / 4f), (double)asri, glyphIndexMap, (double)font.GetHeightScale(), font.aria, font.GetStringMap(), font.arib, out glyphTransform);
                assp.AddRange((IEnumerable<TextElement4>)drawer.agto);
                drawer.agto.Clear();
            }
            else
            {
                CurrentPoint = new PointF(CurrentPoint.X + asrk, CurrentPoint.Y);
                asrk = drawer.agua(GetGraphics(), new PointF(CurrentPoint.X, CurrentPoint.Y + -GetTopLayerExtent() / 4f), (double)asri, glyphIndexMap, (double)font.GetHeightScale(), font.aria, font.GetStringMap(), font.arib, out glyphTransform);
                assp.AddRange((IEnumerable<TextElement4>)drawer.agto);
                drawer.agto.Clear();
            }
        }
        else
        {
            // Replay path: the joined operands lose their first and last character (for example
            // "(ab)" becomes "ab"), which needs at least two characters. Each remaining character
            // is sent to RenderText on its own, so RenderText's single-character hex-name lookup
            // applies to every character.
            str1 = string.Join(string.Empty, a);
            str1 = str1.Substring(1, str1.Length - 2);
            AffineTransform savedPivot = GetTopPivot();
            EmbeddedFont2 savedFont = font;
            string glyphs = str1;
            for (int index = 0; index < glyphs.Length; index++)
            {
                char ch = glyphs[index];
                RenderText(font, ch.ToString());
            }
            SetTopPivot(savedPivot);
            font = savedFont;
        }
        SetTopScale(glyphTransform);
    }

    /// <summary>
    /// Shows a glyph run from the list built by font.arkk, passes per-position character codes to
    /// the drawer, and on the matching font kind replays the glyphs through RenderContent. When the
    /// decoded text matches the checked patterns, a TextPlacement is recorded as well.
    /// </summary>
    private void EmitCharRun(string[] a, string c)
    {
        List<string> glyphs = new List<string>();
        string str1 = string.Join(string.Empty, a);
        if (!resources.Contains(GetTopLayerText()))
            return;
        (resources[GetTopLayerText()] as EmbeddedFont2).SetCidMode(resources.AllSameKind());
        if ((resources[GetTopLayerText()] as EmbeddedFont2).GetFontSize() != GetTopLayerWidth())
            (resources[GetTopLayerText()] as EmbeddedFont2).SetFontSize(GetTopLayerWidth());
        EmbeddedFont2 font = resources[GetTopLayerText()] as EmbeddedFont2;
        List<float> widths = null;
        glyphs = font.arkk(str1, resources.AllSameKind());
        // The parsed operand is encoded as UTF-16 little-endian, and only the low byte of each
        // code unit is kept. Position 0 maps to 0x41 for both 'A' and U+0141, so codes above 255
        // lose their high byte.
        byte[] bytes = Encoding.Unicode.GetBytes(font.ParseTextOperandRaw(str1, resources.AllSameKind()));
        Dictionary<int, int> charCodes = new Dictionary<int, int>();
        int position = 0;
        for (int offset = 0; offset < bytes.Length; offset += 2)
        {
            charCodes.Add(position, (int)bytes[offset]);
            position++;
        }
        ImageDrawer drawer = new ImageDrawer(str1, GetTopOffset());
        drawer.agua(font.GetFontName());
        drawer.agua(font.GetFontStyle());
        drawer.agua(font.GetFont());
        drawer.agua(GetTopLayerWidth());
        drawer.aguh(asri);
        drawer.agta = charCodes;
        drawer.agug(font.GetBaseFontName());
        drawer.agsq = font.GetGlyphIndexMap();
        drawer.agsr = font.ScaleFactor;
        drawer.agua(assb);
        drawer.agsu = IsFilled;
        drawer.agsv = HasClipPath;
        drawer.agtc = font.GetSharedCharNames();
        Dictionary<int, int> glyphIndexMap = font.GetGlyphIndexMap();
        drawer.agtb = font.GetGidToCodeMap();
        drawer.agrr = font.UseSymbolEncoding;
        drawer.agrs = font.arhy;
        drawer.agst = font.IsCompositeFont();
        drawer.agsw = font.GetCodeToNameMap();
        drawer.agrq = font.GetNameToCodeMap();
        drawer.agsh = font.ariy;
        drawer.agtd = font.GetGlyphEncoding();
        drawer.agtf = font;
        drawer.agti = font.arik;
        drawer.agrj = GetTopTransform();
        drawer.agri = GetTopScale();
        drawer.agrh = GetTopLayerIndex();
        drawer.agrk = GetTopOffset();
        drawer.agrg = GetTopOffset();
        drawer.agrn = GetTopLayerText();
        drawer.agsz = font.GetCodeToGidMap();
        drawer.agra = GetTopFontSize();
        drawer.aguf(font.GetEncodingName());
        drawer.agtk = GetTopLayerAscent();
        drawer.agua(assb);
        drawer.agtl = assl;
        drawer.agtp = assr;
        drawer.agtq = asss;
        drawer.agts = assn;
        // assu is set when the font's raw name equals a resolved constant. It is never cleared
        // here.
        if (font.GetRawFontName() == StringResolver.Decode(-75517404))
            assu = true;
        if (font.GetFontInfo() != null)
            drawer.agtj = font.GetFontInfo().IntValue();
        if (font.UseSymbolEncoding)
        {
            drawer.agrr = true;
            drawer.agsx = font.aria;
            drawer.agsy = font.GetStringMap();
            drawer.agrt = font.ariz;
            if (!assf.Contains(drawer.agrt))
                assf.Add(drawer.agrt);
        }
        if (GetStrokeBrush() != null)
        {
            // When drawer.agun() returns 3, the stroke brush is passed unchanged. Otherwise, if
            // UseAlphaBrush is set, the drawer's brush colour gets an alpha from line spacing,
            // clamped to 0..1. A value of 1 gives 255, and 0.5 gives floor(127.5) = 127. Both
            // brushes must be SolidBrush for these casts to succeed.
            if (drawer.agun() == 3)
                drawer.agua(GetStrokeBrush());
            else
            {
                drawer.agua(GetStrokeBrush());
                if (UseAlphaBrush)
                {
                    Color color = ((SolidBrush)GetStrokeBrush()).Color;
                    float alpha = Math.Max(0f, Math.Min(1f, GetLayerLineSpacing()));
                    int alphaValue = (int)Math.Floor((double)(alpha == 1f ? 255f : alpha * 255f));
                    ((SolidBrush)drawer.agui()).Color = Color.FromArgb(alphaValue, (int)color.R, (int)color.G, (int)color.B);
                }
            }
        }
        else
            drawer.agua(new SolidBrush(Color.Black));
        if (GetFillBrush() != null)
            drawer.aguf(GetFillBrush());
        drawer.aguf(GetTopLayer().OffsetY());
        drawer.agug(GetTopLayer().OffsetX());
        if (PendingNewLine)
            PendingNewLine = false;
        AffineTransform glyphTransform = default(AffineTransform);
        if (font.Config.afab() != StringResolver.Decode(-75517621))
        {
            if (asro)
            {
                asro = false;
                CurrentPoint = GetCursorPosition();
                // This run is drawn one full layer width above the cursor Y, where the other
                // emitters use a quarter of the extent. widths is passed as null.
                asrk = drawer.agua(GetGraphics(), new PointF(CurrentPoint.X, CurrentPoint.Y - GetTopLayerWidth()), glyphs, widths, (double)asri, glyphIndexMap, (double)font.GetHeightScale(), font.aria, font.GetStringMap(), font.arib, out glyphTransform);
                assp.AddRange((IEnumerable<TextElement4>)drawer.agto);
                if (asrr)
                    assq.Add(drawer);
                drawer.agto.Clear();
            }
            else
            {
                CurrentPoint = new PointF(CurrentPoint.X + asrk, CurrentPoint.Y);
                asrk = drawer.agua(GetGraphics(), new PointF(CurrentPoint.X, CurrentPoint.Y - GetTopLayerWidth()), glyphs, widths, (double)asri, glyphIndexMap, (double)font.GetHeightScale(), font.aria, font.GetStringMap(), font.arib, out glyphTransform);
                assp.AddRange((IEnumerable<TextElement4>)drawer.agto);
                drawer.agto.Clear();
            }
        }
        else
        {
            AffineTransform savedPivot = GetTopPivot();
            EmbeddedFont2 savedFont = font;
            Graphics graphics = GetGraphics();
            graphics.Transform = new Matrix((float)GetTopOffset().M11(), (float)GetTopOffset().M12(), (float)GetTopOffset().M21(), (float)GetTopOffset().M22(), (float)GetTopOffset().M31(), (float)GetTopOffset().M32());
            GetGraphics().TranslateTransform(0f, (float)GetTopPivot().M32());
            astf = 0f;
            RenderContent(font, glyphs);
            SetTopPivot(savedPivot);
            font = savedFont;
        }
        SetTopScale(glyphTransform);
        string text = drawer.agrw;
        if (!font.arhs)
        {
            if (font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0)
                text = font.DecodeWithMap(text);
            else if (font.GetStringMap() != null && font.GetStringMap().Count > 0)
                text = font.ResolveEscapes(text);
        }
        DpiConverter converter = new DpiConverter();
        float baseline = converter.FromBase(Origin, MeasureUnit2.Point);
        if (text.Contains(StringResolver.Decode(-75586000)) || text.Contains(StringResolver.Decode(-75666535)) || IsAdjustmentToken(text) || text.Contains(StringResolver.Decode(-75585586)))
        {
            float size = 0f;
            // Font size comes from the pivot's scale when M11 and M22 are both non-zero, and from
            // M12 when the pivot is rotated (M12 and M21 non-zero). A non-positive factor falls
            // back to the plain layer width. For a 90-degree pivot with M12 = 1 and a width of 10,
            // size is 10. When neither pair is non-zero, size stays 0.
            if (GetTopPivot().M11() != 0d && GetTopPivot().M22() != 0d)
            {
                size = (float)GetTopPivot().M11() * GetTopLayerWidth();
                if (GetTopPivot().M11() <= 0d)
                    size = GetTopLayerWidth();
            }
            else if (GetTopPivot().M12() != 0d && GetTopPivot().M21() != 0d)
            {
                size = (float)GetTopPivot().M12() * GetTopLayerWidth();
                if (GetTopPivot().M12() <= 0d)
                    size = GetTopLayerWidth();
            }
            Font font2 = new Font(GetTopLayerText(), size);
            SizeF sizeF = GetGraphics().MeasureString(text, font2);
            font2.Dispose();
            AffineTransform origin = GetTopTransform() * GetTopPivot();
            // For a rotated pivot the origin takes the pivot's Y translation as X and its negated
            // X translation as Y, with no baseline shift. Otherwise it takes the pivot's own
            // translation, shifted down by the baseline.
            if (GetTopPivot().M12() != 0d && GetTopPivot().M21() != 0d)
            {
                origin.SetM31(GetTopPivot().M32());
                origin.SetM32(-GetTopPivot().M31());
            }
            else
            {
                origin.SetM31(GetTopPivot().M31());
                origin.SetM32(GetTopPivot().M32());
                origin *= new AffineTransform(1d, 0d, 0d, 1d, 0d, -baseline);
            }
            TextOrigin = new PointF((float)origin.M31(), -((float)origin.M32() + size));
            Regex regex = new Regex(StringResolver.Decode(-75585595), RegexOptions.IgnoreCase | RegexOptions.Compiled);
            string empty = string.Empty;
            foreach (object match in regex.Matches(text))
                empty = ((Match)match).Value;
            if (IsAdjustmentToken(drawer.agrw) || text.Contains(StringResolver.Decode(-75664277)))
                empty = StringResolver.Decode(-75585539) + text;
            TextPlacement placement;
            // When CurrentPoint.Y minus extent minus layer width is exactly 0 (for example Y 30,
            // extent 20, width 10), the placement uses CurrentPoint, asrk as width and the layer
            // width as height. Otherwise it uses TextOrigin and the measured string size.
            if (CurrentPoint.Y + (-GetTopLayerExtent() - GetTopLayerWidth()) != 0f)
                placement = new TextPlacement(asqr, empty, new PointF(TextOrigin.X, TextOrigin.Y), sizeF.Width, sizeF.Height);
            else
                placement = new TextPlacement(asqr, empty, new PointF(CurrentPoint.X, CurrentPoint.Y), asrk, GetTopLayerWidth());
            TextRuns.Add(placement);
        }
    }

    /// <summary>
    /// Returns false for null or empty input. Otherwise it returns whether the pattern matches,
    /// building the regex anew on every call.
    /// </summary>
    public bool IsAdjustmentToken(string a)
    {
        Regex regex = new Regex(StringResolver.Decode(-75585635), RegexOptions.IgnorePatternWhitespace);
        bool result = false;
        if (string.IsNullOrEmpty(a))
            result = false;
        else
            result = regex.IsMatch(a);
        return result;
    }

    /// <summary>
    /// Builds a colour from operand strings for the colour-space name e. RGB needs three operands
    /// and gray needs one, and both take their alpha from assc. CMYK needs four and is converted by
    /// CmykToRgb with full opacity. Any other name or operand count returns opaque black.
    /// </summary>
    private Color ResolveColor(string[] a, string c, string e)
    {
        float red = 0f;
        float green = 0f;
        float blue = 0f;
        float alpha = 1f;
        if (e == StringResolver.Decode(-75501184) && a.Length == 3)
        {
            red = ParseNumber(a[0]);
            green = ParseNumber(a[1]);
            blue = ParseNumber(a[2]);
            alpha = assc;
        }
        else if (e == StringResolver.Decode(-75500866) && a.Length == 1)
        {
            // Gray is forced to 0 when the operand contains the resolved constant or when assk is
            // set. Otherwise the operand is parsed as the level.
            float gray = !a[0].Contains(StringResolver.Decode(-75671065)) ? (!assk ? ParseNumber(a[0]) : 0f) : 0f;
            blue = gray;
            green = gray;
            red = gray;
            alpha = assc;
        }
        else if (e == StringResolver.Decode(-75501238) && a.Length == 4)
        {
            float cyan;
            // float.TryParse leaves 0 in the out value when a string does not parse, so bad CMYK
            // parts count as 0.
            float.TryParse(a[0], out cyan);
            float magenta;
            float.TryParse(a[1], out magenta);
            float yellow;
            float.TryParse(a[2], out yellow);
            float black;
            float.TryParse(a[3], out black);
            return CmykToRgb(cyan, magenta, yellow, black);
        }
        // Channels in 0..1 scale to bytes by truncation: 0.5 gives 127 and 1 gives 255.
        return Color.FromArgb((int)(byte)(alpha * 255f), (int)(byte)(red * 255f), (int)(byte)(green * 255f), (int)(byte)(blue * 255f));
    }

    /// <summary>
    /// Maps CMYK in 0..1 to RGB with one quadratic polynomial per channel. Every term vanishes at
    /// zero ink, so (0,0,0,0) gives white. With only k = 1, red is 255 - 21.86 - 189.48, about
    /// 43.66, giving 43; green gives 46 and blue 52.
    /// </summary>
    private Color CmykToRgb(float c, float m, float y, float k)
    {
        float red = (float)(c * (-4.387332384609988 * c + 54.48615194189176 * m + 18.82290502165302 * y + 212.25662451639585 * k + -285.2331026137004)
            + m * (1.7149763477362134 * m - 5.6096736904047315 * y + -17.873870861415444 * k - 5.497006427196366)
            + y * (-2.5217340131683033 * y - 21.248923337353073 * k + 17.5119270841813)
            + k * (-21.86122147463605 * k - 189.48180835922747) + 255d);
        float green = (float)(c * (8.841041422036149 * c + 60.118027045597366 * m + 6.871425592049007 * y + 31.159100130055922 * k + -79.2970844816548)
            + m * (-15.310361306967817 * m + 17.575251261109482 * y + 131.35250912493976 * k - 190.9453302588951)
            + y * (4.444339102852739 * y + 9.8632861493405 * k - 24.86741582555878)
            + k * (-20.737325471181034 * k - 187.80453709719578) + 255d);
        float blue = (float)(c * (0.8842522430003296 * c + 8.078677503112928 * m + 30.89978309703729 * y - 0.23883238689178934 * k + -14.183576799673286)
            + m * (10.49593273432072 * m + 63.02378494754052 * y + 50.606957656360734 * k - 112.23884253719248)
            + y * (0.03296041114873217 * y + 115.60384449646641 * k + -193.58209356861505)
            + k * (-22.33816807309886 * k - 180.12613974708367) + 255d);
        // Each channel is clamped to 0..255 before the int cast drops the fraction.
        int r = (int)(red > 255f ? 255f : red < 0f ? 0f : red);
        int g = (int)(green > 255f ? 255f : green < 0f ? 0f : green);
        int b = (int)(blue > 255f ? 255f : blue < 0f ? 0f : blue);
        return Color.FromArgb(255, r, g, b);
    }

    /// <summary>
    /// Moves the line position asqy.Y down and sets asro, so the next text run restarts at the
    /// cursor instead of continuing after the last one.
    /// </summary>
    private void AdvanceLine()
    {
        asro = true;
        EmbeddedFont2 font = resources[GetTopLayerText()] as EmbeddedFont2;
        Font lineFont = new Font(ImageDrawer.agum(font.GetFontName()), GetTopLayerWidth(), font.GetFontStyle());
        // Both branches add the extent's absolute value: an extent of 12 or of -12 adds 12. When
        // the extent is 0, the layer-width-sized font's Size is added instead.
        if (-GetTopLayerExtent() != 0f)
            asqy.Y = -GetTopLayerExtent() < 0f ? asqy.Y - -GetTopLayerExtent() : asqy.Y + -GetTopLayerExtent();
        else
            asqy.Y += lineFont.Size;
        lineFont.Dispose();
    }

    /// <summary>
    /// Takes four numeric operands, which float.Parse must accept. When astv is clear, it appends a
    /// closed four-corner subpath to the current path. When astv is set, it adds a rectangle to the
    /// clip list asrd and merges it into the bounds asre.
    /// </summary>
    private void DrawRectangle(string[] a)
    {
        if (!astv)
        {
            float x = float.Parse(a[0]);
            float y = float.Parse(a[1]);
            float width = float.Parse(a[2]);
            float height = float.Parse(a[3]);
            if (x < 0f)
            {
                // A rectangle with negative x and a negative height reaching at least Origin,
                // while asst is set, is collapsed to x 0 and height 0. asst is cleared after every
                // rectangle in this branch.
                if (height < 0f && asst && -height >= Origin)
                {
                    x = 0f;
                    height = 0f;
                }
            }
            asst = false;
            MoveTo(x, y);
            AddLineTo(x + width, y);
            AddLineTo(x + width, y + height);
            AddLineTo(x, y + height);
            CloseSubpath();
            return;
        }
        // Clip branch: the operands are kept in astr, and Y and height are negated to flip the
        // axis. For 10 20 100 50 this gives left 10, top -20, width 100, height -50, normalized to
        // top -70 with height 50.
        astr = a;
        asts = true;
        float left = float.Parse(a[0]);
        float top = -float.Parse(a[1]);
        float clipWidth = float.Parse(a[2]);
        float clipHeight = -float.Parse(a[3]);
        RectangleF clip = new RectangleF(left, top, clipWidth, clipHeight);
        bool flippedY = false;
        bool flippedX = false;
        if (clipHeight < 0f)
        {
            clipHeight = -clipHeight;
            top -= clipHeight;
            flippedY = true;
        }
        if (clipWidth < 0f)
        {
            clipWidth = -clipWidth;
            left -= clipWidth;
            flippedX = true;
        }
        // The clip rectangle is rebuilt from the normalized values when either width or height
        // was negative. Otherwise it keeps the values from before normalization.
        if (flippedY | flippedX)
            clip = new RectangleF(left, top, clipWidth, clipHeight);
        // When GetBounds() is not empty, asre is intersected with the new clip. Otherwise asre is
        // replaced with the normalized rectangle.
        if (GetBounds() != RectangleF.Empty)
            asre.Intersect(clip);
        else
            asre = new RectangleF(left, top, clipWidth, clipHeight);
        // The current clip path is reset to an empty GraphicsPath, and the new rectangle path is
        // added to asrd.
        SetClipPath(new GraphicsPath());
        GraphicsPath path = new GraphicsPath();
        path.AddRectangle(clip);
        asrd.Add(path);
    }

    /// <summary>
    /// Passes the first operand, parsed as a number, to the top layer's ulk.
    /// </summary>
    private void SetWordSpacing(string[] a)
    {
        DrawingStyle style = GetTopLayer();
        style.ulk(ParseNumber(a[0]));
    }

    /// <summary>
    /// Passes the first operand to the top layer's ulj, then copies the layer's OffsetX into astt.
    /// </summary>
    private void SetLeading(string[] a)
    {
        GetTopLayer().ulj(ParseNumber(a[0]));
        astt = GetTopLayer().OffsetX();
    }

    /// <summary>
    /// The first operand becomes both asri, which the emitters pass to the drawer, and the top font
    /// size.
    /// </summary>
    private void SetCharSpacing(string[] a)
    {
        asri = ParseNumber(a[0]);
        SetTopFontSize(ParseNumber(a[0]));
    }
}
