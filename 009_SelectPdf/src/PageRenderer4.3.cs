/*
 * Turns page drawing operands into renderer state and draws text with it. The colour setters put
 * brush objects into the top layer's OutlineStyle or FillStyle slots, and ResolveOperator maps a
 * colour-space operand to a ColorParser. ParseContentStream rebuilds the PropertyBag3 in assm from
 * flat key/value tokens, storing each recognised entry under one canonical key. RenderTextRun
 * finds the font named by the top layer and loads an ImageDrawer with that font's maps and the
 * current transforms and brushes. It draws the run, advances the shared cursor and may record a
 * TextPlacement in TextRuns. RenderContent walks a text array: numbers shift the pivot, and each
 * character of a string runs its glyph program through Render(), with resources and transforms
 * swapped in and restored around the call.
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
    /// Hands the parsed colour element to the top layer's OutlineStyle slot. AddStrokeElement is
    /// the counterpart and hands its element to FillStyle.
    /// </summary>
    private void AddFillElement(ColorParser element)
    {
        GetTopLayer().OutlineStyle(element);
    }

    private void AddStrokeElement(ColorParser element)
    {
        GetTopLayer().FillStyle(element);
    }

    /// <summary>
    /// Gives FillStyle a ColorBrushProvider first, then calls SetColorStroke, which also passes a
    /// solid brush of the same colour to FillStyle. The two fill variants below follow the same
    /// two-call order, each with a different provider object.
    /// </summary>
    private void SetStrokeColor(Color color)
    {
        GetTopLayer().FillStyle(new ColorBrushProvider());
        SetColorStroke(color);
    }

    private void SetFillColor(Color color)
    {
        GetTopLayer().FillStyle(new GradientFill());
        SetColorStroke(color);
    }

    private void SetStrokePattern(Color color)
    {
        GetTopLayer().FillStyle(new PenBrushFactory());
        SetColorStroke(color);
    }

    /// <summary>
    /// Mirrors the FillStyle setters above for the OutlineStyle slot: a provider object is passed
    /// first, then ApplyColorBrush passes a solid brush of the colour.
    /// </summary>
    private void ApplyStrokeColor(Color color)
    {
        GetTopLayer().OutlineStyle(new ColorBrushProvider());
        ApplyColorBrush(color);
    }

    private void ApplyFillColor(Color color)
    {
        GetTopLayer().OutlineStyle(new GradientFill());
        ApplyColorBrush(color);
    }

    private void ApplyFillPattern(Color color)
    {
        GetTopLayer().OutlineStyle(new PenBrushFactory());
        ApplyColorBrush(color);
    }

    /// <summary>
    /// A solid brush of the colour is passed, so only the colour reaches
    /// OutlineStyle.
    /// </summary>
    private void ApplyColorBrush(Color color)
    {
        GetTopLayer().OutlineStyle(new SolidBrush(color));
    }

    private void AddBrushFill(Brush brush)
    {
        GetTopLayer().OutlineStyle(brush);
    }

    private void AddBrushStroke(Brush brush)
    {
        GetTopLayer().FillStyle(brush);
    }

    private void SetColorStroke(Color color)
    {
        GetTopLayer().FillStyle(new SolidBrush(color));
    }

    /// <summary>
    /// Needs at least one operand; an empty array makes operands[0] throw. The first operand, with
    /// a marker text removed, is tried as a colour-space name that ColorParser knows. If it is not
    /// one, the name is looked up in resources, where an ObjectWrapper2 context may be an array, a
    /// name or a dictionary. Returns currentElement, which keeps its earlier value when neither
    /// branch matches.
    /// </summary>
    private ColorParser ResolveOperator(string[] operands)
    {
        if (ColorParser.IsSupported(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)))
        {
            currentElement = ColorParser.CreateByName(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty));
            if (operands[0].Replace(StringResolver.Decode(-75671065), string.Empty) == StringResolver.Decode(-75622437))
            {
                _ = resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)];
            }
        }
        else if (resources.Contains(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)) && resources[
                     operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is ObjectWrapper2)
        {
            ObjectWrapper2 wrapper = resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as ObjectWrapper2;

            ObjectArray2 array = wrapper.Context() as ObjectArray2;
            if (array != null)
            {
                // The array's first element must be a PdfName, because its name selects the
                // parser; the whole array is passed along as its parameters.
                this.currentElement = ColorParser.CreateBound((array[0] as PdfName).GetName(), array);
            }

            PdfName name = wrapper.Context() as PdfName;
            if (name != null)
            {
                currentElement = ColorParser.CreateByName(name.GetName());
            }

            PropertyBag3 dictionary = wrapper.Context() as PropertyBag3;
            if (dictionary != null)
            {
                // A dictionary context is bound under one fixed colour-space name, with the
                // dictionary as its parameters.
                currentElement = ColorParser.CreateBound(StringResolver.Decode(-75622490), dictionary);
            }
        }

        return currentElement;
    }

    /// <summary>
    /// Writes the six components of the top transform into the first six NumericValue entries of
    /// the given array, in the order M11, M12, M21, M22, M31, M32, and returns that same array. It
    /// needs at least six numeric entries.
    /// </summary>
    private ObjectArray2 ReadMatrixOperands(ObjectArray2 operands)
    {
        (operands[0] as NumericValue).SetValue((float)GetTopTransform().M11());
        (operands[1] as NumericValue).SetValue((float)GetTopTransform().M12());
        (operands[2] as NumericValue).SetValue((float)GetTopTransform().M21());
        (operands[3] as NumericValue).SetValue((float)GetTopTransform().M22());
        (operands[4] as NumericValue).SetValue((float)GetTopTransform().M31());
        (operands[5] as NumericValue).SetValue((float)GetTopTransform().M32());
        return operands;
    }

    /// <summary>
    /// Tokens alternate key, value, so an odd count makes tokens[index + 1] throw, and a repeated
    /// key makes Dictionary.Add throw. The first character of each key is cut off: "/W" becomes
    /// "W". Each call replaces assm with a new bag, and keys that match no branch are dropped.
    /// </summary>
    private void ParseContentStream(List<string> tokens)
    {
        Dictionary<string, string> entries = new Dictionary<string, string>();
        for (int index = 0; index < tokens.Count; index += 2)
        {
            entries.Add(tokens[index].Substring(1, tokens[index].Length - 1), tokens[index + 1]);
        }

        assm = new PropertyBag3();
        foreach (var entry in entries)
        {
            string key = entry.Key;
            if (key == null)
            {
                continue;
            }

            // Each recognised entry accepts two spellings of its key but always stores under the
            // second one, so readers of assm need only one name per entry.
            if (key == "H" || key == StringResolver.Decode(-75600938))
            {
                assm.SetFloat(StringResolver.Decode(-75600938), ParseNumber(entry.Value));
                continue;
            }

            if (key == "W" || key == StringResolver.Decode(-75600934))
            {
                assm.SetFloat(StringResolver.Decode(-75600934), ParseNumber(entry.Value));
                continue;
            }

            if (key == StringResolver.Decode(-75942974) || key == StringResolver.Decode(-75600925))
            {
                assm.SetFloat(StringResolver.Decode(-75600925), ParseNumber(entry.Value));
                continue;
            }

            // Boolean entry: one exact value text gives true, and any other value gives false.
            if (key == StringResolver.Decode(-75621420) || key == StringResolver.Decode(-75942952))
            {
                if (entry.Value == StringResolver.Decode(-75673253))
                {
                    assm.SetBool(StringResolver.Decode(-75621420), true);
                    continue;
                }
                else
                {
                    assm.SetBool(StringResolver.Decode(-75621420), false);
                    continue;
                }
            }

            // The value's first character is dropped before comparing. Two spellings store the
            // same text, and two other names each store a replacement text. Otherwise, a resource
            // with that name whose wrapper context is an array is stored as it is. A value that
            // matches none of these leaves the entry unset.
            if (key == StringResolver.Decode(-75522340) || key == StringResolver.Decode(-75526015))
            {
                if (entry.Value.Substring(1) == StringResolver.Decode(-75501184) ||
                    entry.Value.Substring(1) == StringResolver.Decode(-75501072))
                {
                    assm.SetKeyText(StringResolver.Decode(-75522340), StringResolver.Decode(-75501072));
                    continue;
                }
                else if (entry.Value.Substring(1) == StringResolver.Decode(-75684942))
                {
                    assm.SetKeyText(StringResolver.Decode(-75522340), StringResolver.Decode(-75501138));
                    continue;
                }
                else if (entry.Value.Substring(1) == StringResolver.Decode(-75501121))
                {
                    assm.SetKeyText(StringResolver.Decode(-75522340), StringResolver.Decode(-75501238));
                    continue;
                }
                else if (resources.Contains(entry.Value.Replace(StringResolver.Decode(-75671065), string.Empty)))
                {
                    ObjectArray2 transferArray =
                        (resources[entry.Value.Replace(StringResolver.Decode(-75671065), string.Empty)] as ObjectWrapper2)
                        .Context() as ObjectArray2;
                    assm.SetEntry(StringResolver.Decode(-75522340), transferArray);
                    continue;
                }

                continue;
            }

            // Two delimiter texts are removed and the rest is split on spaces and newlines. For
            // example, a remainder of "3 2\n0" gives parts "3", "2" and "0", stored as the float
            // array [3, 2, 0].
            if (key == "D" || key == StringResolver.Decode(-75621460))
            {
                string numbers = entry.Value;
                numbers = numbers.Replace(StringResolver.Decode(-75684667), string.Empty);
                numbers = numbers.Replace(StringResolver.Decode(-75684651), string.Empty);
                string[] parts = numbers.Split(new char[] { ' ', '\n' },
                    StringSplitOptions.RemoveEmptyEntries);
                float[] values = new float[parts.Length];
                for (int part = 0; part < parts.Length; part++)
                {
                    values[part] = ParseNumber(parts[part]);
                }

                ObjectArray2 valueArray = new ObjectArray2(values);
                assm.SetEntry(StringResolver.Decode(-75621460), valueArray);
                continue;
            }

            // ParseFontOperands supplies four integers, defaulting to 0, 1, 1 and 0, plus a flag
            // text. They go into a nested PropertyBag3. The boolean is written only when the raw
            // value contains that flag's key name.
            if (key == StringResolver.Decode(-75525966))
            {
                string flagText = string.Empty;
                int first, second, third, fourth;
                ParseFontOperands(entry.Value, out first, out second, out third, out fourth, out flagText);
                PropertyBag3 settings = new PropertyBag3();
                settings.SetInt(StringResolver.Decode(-75502442), first);
                settings.SetInt(StringResolver.Decode(-75601060), second);
                settings.SetInt(StringResolver.Decode(-75601709), third);
                settings.SetInt(StringResolver.Decode(-75685090), fourth);
                if (entry.Value.Contains(StringResolver.Decode(-75601042)))
                {
                    if (flagText == StringResolver.Decode(-75673253))
                    {
                        settings.SetBool(StringResolver.Decode(-75601042), true);
                    }
                    else
                    {
                        settings.SetBool(StringResolver.Decode(-75601042), false);
                    }
                }

                assm.SetEntry(StringResolver.Decode(-75600998), settings);
                continue;
            }

            // If the value contains a list marker it is split on single spaces and each piece is
            // trimmed by position. The first piece loses two characters, the last loses its first
            // and final character, and middle pieces lose one. For example, pieces "xxA", "xB" and
            // "xCx" become names A, B and C. With only one piece, the first-piece rule is the one
            // that applies.
            if (key == "F" || key == StringResolver.Decode(-75501114))
            {
                ObjectArray2 filters = new ObjectArray2();
                string[] names = new string[2];

                if (entry.Value.Contains(StringResolver.Decode(-75665965)))
                {
                    names = entry.Value.Split(' ');
                    for (int nameIndex = 0; nameIndex < names.Length; nameIndex++)
                    {
                        if (nameIndex == 0)
                        {
                            names[nameIndex] = names[nameIndex].Substring(2);
                        }
                        else if (nameIndex == names.Length - 1)
                        {
                            names[names.Length - 1] = names[names.Length - 1].Substring(1,
                                names[names.Length - 1].Length - 2);
                        }
                        else
                        {
                            names[nameIndex] = names[nameIndex].Substring(1);
                        }

                        // Only one name is rewritten in the list form, while the single-name form
                        // below rewrites seven.
                        if (names[nameIndex] == StringResolver.Decode(-75582451))
                        {
                            names[nameIndex] = StringResolver.Decode(-75501101);
                        }

                        PdfName filterName = new PdfName(names[nameIndex]);
                        filters.Add(filterName);
                    }
                }
                else
                {
                    // A single name loses its first character, then StripDelimiters removes every
                    // '/' and ']' still in it.
                    names[0] = entry.Value.Substring(1);
                    names[0] = StripDelimiters(names[0]);

                    if (names[0] == StringResolver.Decode(-75582451))
                    {
                        names[0] = StringResolver.Decode(-75501101);
                    }
                    else if (names[0] == StringResolver.Decode(-75942959))
                    {
                        names[0] = StringResolver.Decode(-75621404);
                    }
                    else if (names[0] == StringResolver.Decode(-75942929))
                    {
                        names[0] = StringResolver.Decode(-75573546);
                    }
                    else if (names[0] == StringResolver.Decode(-75518807))
                    {
                        names[0] = StringResolver.Decode(-75518809);
                    }
                    else if (names[0] == StringResolver.Decode(-75522974))
                    {
                        names[0] = StringResolver.Decode(-75573535);
                    }
                    else if (names[0] == StringResolver.Decode(-75575629))
                    {
                        names[0] = StringResolver.Decode(-75518874);
                    }
                    else if (names[0] == StringResolver.Decode(-75573544))
                    {
                        names[0] = StringResolver.Decode(-75601014);
                    }

                    filters.Add(new PdfName(names[0]));
                }

                assm.SetEntry(StringResolver.Decode(-75501114), filters);
                continue;
            }
        }
    }

    /// <summary>
    /// Removes every '/' and ']' anywhere in the text, not only at the ends: "a/b]" becomes "ab".
    /// Text without either character is returned as it is.
    /// </summary>
    private string StripDelimiters(string text)
    {
        char[] delimiters = new char[] { '/', ']' };

        for (int index = 0; index < delimiters.Length; index++)
        {
            if (text.Contains(delimiters[index].ToString()))
            {
                text = text.Replace(delimiters[index].ToString(), string.Empty);
            }
        }

        return text;
    }

    /// <summary>
    /// Cuts two characters from each end, so text shorter than four characters throws. The rest is
    /// split on spaces and newlines and scanned for five keywords, each followed by its value.
    /// Defaults hold for absent keywords, but int.TryParse sets its output to 0 when the value does
    /// not parse, even where the default was 1. A keyword in the last position makes
    /// tokens[++index] throw.
    /// </summary>
    private void ParseFontOperands(string text, out int first, out int second, out int third, out int fourth, out string flagText)
    {
        first = 0;
        third = 1;
        second = 1;
        fourth = 0;
        flagText = string.Empty;
        text = text.Remove(0, 2);
        text = text.Remove(text.Length - 2, 2);

        char[] separators = new char[] { ' ', '\n' };
        string[] tokens = text.Split(separators);

        int index = 0;
        while (index < tokens.Length)
        {
            string token = tokens[index];

            if (token == StringResolver.Decode(-75942939))
            {
                // After a value is read, continue leaves index on the value's own position. The
                // value is then tested against the keywords once before index++ moves past it. For
                // example, keyword then "5" sets first to 5, then "5" is checked and skipped.
                int.TryParse(tokens[++index], out first);
                continue;
            }
            else if (token == StringResolver.Decode(-75943030))
            {
                int.TryParse(tokens[++index], out fourth);
                continue;
            }
            else if (token == StringResolver.Decode(-75943037))
            {
                int.TryParse(tokens[++index], out second);
                continue;
            }
            else if (token == StringResolver.Decode(-75943022))
            {
                int.TryParse(tokens[++index], out third);
                continue;
            }
            else if (token == StringResolver.Decode(-75942996))
            {
                flagText = tokens[++index];
                continue;
            }

            index++;
        }
    }

    /// <summary>
    /// operands[0] is x and operands[1] is y. MoveTextNegated(-y) negates again, so the layer
    /// extent becomes y itself. For example, ["10", "-12"] sets the extent to -12 and translates by
    /// (10, -12).
    /// </summary>
    private void ApplyTextOffset(string[] operands)
    {
        MoveTextNegated(-ParseNumber(operands[1]));
        ApplyTranslation(ParseNumber(operands[0]), ParseNumber(operands[1]));
    }

    private void MoveTextNegated(float value)
    {
        SetTopLayerExtent(-value);
    }

    /// <summary>
    /// The first operand containing the marker becomes the top layer's text, with the marker
    /// stripped, and the operand right after it is parsed as the offset. If no operand has the
    /// marker, index ends at the array length and operands[index + 1] throws.
    /// </summary>
    private void ParseOffsetOperands(string[] operands)
    {
        int index;
        for (index = 0; index < operands.Length; index++)
        {
            if (operands[index].Contains(StringResolver.Decode(-75671065)))
            {
                SetTopLayerText(operands[index].Replace(StringResolver.Decode(-75671065), string.Empty));

                break;
            }
        }

        SetTopLayerOffset(ParseNumber(operands[index + 1]));
    }

    /// <summary>
    /// Does nothing when the top layer's resource name is not a key in resources. Otherwise the
    /// font's size is synced to the top layer width, and the run is drawn either by an ImageDrawer
    /// or by RenderText. The cursor advance asrk and the scale transform are updated, and a
    /// TextPlacement is recorded only when the decoded text passes the check further down.
    /// </summary>
    private void RenderTextRun(string[] parts, string operatorName)
    {
        string text = string.Join(string.Empty, parts);
        if (!resources.Contains(GetTopLayerText()))
        {
            return;
        }

        EmbeddedFont2 font = resources[GetTopLayerText()] as EmbeddedFont2;
        {
            font.SetCidMode(resources.AllSameKind());
            if (font.GetFontSize() != GetTopLayerWidth())
            {
                font.SetFontSize(GetTopLayerWidth());
            }

            // The raw operand text is encoded as UTF-16LE, and the loop keeps every second byte
            // from offset 0: the low byte of each code unit, keyed by its position. For example,
            // "AB" gives bytes 41 00 42 00 and the map {0: 0x41, 1: 0x42}. For characters above
            // 0xFF only the low byte is kept.
            byte[] rawBytes =
                Encoding.Unicode.GetBytes(font.ParseTextOperandRaw(text, resources.AllSameKind()));

            Dictionary<int, int> glyphCodes = new Dictionary<int, int>();
            for (int code = 0, offset = 0; offset < rawBytes.Length; code++, offset += 2)
            {
                glyphCodes.Add(code, rawBytes[offset]);
            }

            text = font.ParseTextOperand(text, resources.AllSameKind());
            // The drawer gets the decoded text. The assignments that follow copy the font's maps
            // and metrics and the top layer's transforms, offsets and render settings, so the
            // drawer does not read the renderer's state itself.
            ImageDrawer drawer = new ImageDrawer(text, GetTopOffset());
            drawer.GlyphCodes = glyphCodes;
            drawer.SetFontName(font.GetFontName());
            drawer.SetFontStyle(font.GetFontStyle());
            drawer.SetFont(font.GetFont());
            drawer.SetFontSize(GetTopLayerWidth());
            drawer.SetCharSpacing(asri);
            drawer.SetBaseFontName(font.GetBaseFontName());
            drawer.GlyphIndexMap = font.GetGlyphIndexMap();
            drawer.ScaleFactor = font.ScaleFactor;
            drawer.RenderFlag = asry;
            drawer.SharedCharNames = font.GetSharedCharNames();
            drawer.IsFilled = IsFilled;
            drawer.HasClipPath = HasClipPath;
            Dictionary<int, int> glyphIndexMap = font.GetGlyphIndexMap();
            drawer.UseSymbolEncoding = font.UseSymbolEncoding;
            drawer.HasToUnicode = font.HasToUnicode;
            drawer.IsCompositeFont = font.IsCompositeFont();
            drawer.CodeToNameMap = font.GetCodeToNameMap();
            drawer.GidToCodeMap = font.GetGidToCodeMap();
            drawer.NameToCodeMap = font.GetNameToCodeMap();
            drawer.GlyphEncoding = font.GetGlyphEncoding();
            drawer.SourceFont = font;
            drawer.DefaultWidth = font.DefaultWidth;
            drawer.Transform = GetTopTransform();
            drawer.Scale = GetTopScale();
            drawer.LayerIndex = GetTopLayerIndex();
            drawer.Offset = GetTopOffset();
            drawer.BaseOffset = GetTopOffset();
            drawer.ResourceName = GetTopLayerText();
            drawer.CodeToGidMap = font.GetCodeToGidMap();
            drawer.TopFontSize = GetTopFontSize();
            drawer.SetEncodingName(font.GetEncodingName());
            drawer.Ascent = GetTopLayerAscent();
            drawer.SetRenderMode(assb);
            drawer.FontFiles = assl;
            drawer.BoundsX = assr;
            drawer.BoundsY = asss;
            drawer.Properties = assn;
            if (font.GetFontInfo() != null)
            {
                drawer.FontFlags = font.GetFontInfo().IntValue();
            }

            // Symbol-encoded fonts also pass their symbol and string maps. Each GlyphModel is
            // added to assf only once, however many runs use it.
            if (font.UseSymbolEncoding)
            {
                drawer.UseSymbolEncoding = true;
                drawer.SymbolMap = font.SymbolMap;
                drawer.StringMap = font.GetStringMap();
                drawer.GlyphModel = font.GlyphModel;
                drawer.CodeToGidMap = font.GetCodeToGidMap();
                if (!assf.Contains(drawer.GlyphModel))
                {
                    assf.Add(drawer.GlyphModel);
                }
            }

            // A missing stroke or fill brush falls back to solid black. When a stroke brush exists
            // it is passed to the drawer in every render mode.
            if (GetStrokeBrush() != null)
            {
                if (drawer.GetRenderMode() == 3)
                {
                    drawer.SetStrokeBrush(GetStrokeBrush());
                }
                else
                {
                    drawer.SetStrokeBrush(GetStrokeBrush());
                }
            }
            else
            {
                drawer.SetStrokeBrush(new SolidBrush(Color.Black));
            }

            if (GetFillBrush() != null)
            {
                drawer.SetFillBrush(GetFillBrush());
            }
            else
            {
                drawer.SetFillBrush(new SolidBrush(Color.Black));
            }

            drawer.SetOffsetY(GetTopLayer().OffsetY());
            drawer.SetOffsetX(GetTopLayer().OffsetX());

            if (PendingNewLine)
            {
                PendingNewLine = false;
            }

            AffineTransform lineTransform;
            // Every font except one config name is drawn through ImageDrawer. That one name is
            // rendered by RenderText on the graphics object directly.
            if (font.Config.GetName() != StringResolver.Decode(-75517621))
            {
                // While asro is set, the run starts at GetCursorPosition(), and asro is then
                // cleared. Later runs start at the previous X plus asrk, the advance that Draw
                // returned. For example, a run at X = 100 that returns 42 puts the next run at X =
                // 142. Y is raised by the layer width in both cases.
                if (asro)
                {
                    asro = false;
                    CurrentPoint = GetCursorPosition();
                    asrk = drawer.Draw(GetGraphics(),
                        new PointF(CurrentPoint.X, CurrentPoint.Y - GetTopLayerWidth()), asri, glyphIndexMap,
                        font.GetHeightScale(),
                        font.SymbolMap, font.GetStringMap(), font.GlyphOptions, out lineTransform);
                    // The drawer's text elements are moved into assp and then cleared. Only this
                    // first-run path also keeps the drawer in assq, and only when asrr is set.
                    assp.AddRange(drawer.TextElements);
                    if (asrr)
                    {
                        assq.Add(drawer);
                    }

                    drawer.TextElements.Clear();
                }
                else
                {
                    CurrentPoint = new PointF(CurrentPoint.X + asrk, CurrentPoint.Y);
                    asrk = drawer.Draw(GetGraphics(), new PointF(CurrentPoint.X, CurrentPoint.Y - GetTopLayerWidth()), asri, glyphIndexMap,
                        font.GetHeightScale(), font.SymbolMap, font.GetStringMap(), font.GlyphOptions,
                        out lineTransform);

                    assp.AddRange(drawer.TextElements);
                    drawer.TextElements.Clear();
                }
            }
            else
            {
                // Sets the graphics transform to the top offset's six components, then translates
                // by the pivot's M32 in Y. astf is reset before RenderText. The pivot and font are
                // saved first and restored afterwards, so the rendering cannot change them for
                // later runs. The identity lineTransform then becomes the top scale.
                AffineTransform savedPivot = GetTopPivot();
                EmbeddedFont2 savedFont = font;
                Graphics graphics = GetGraphics();
                AffineTransform offset = GetTopOffset();
                float m11 = (float)offset.M11();
                offset = GetTopOffset();
                float m12 = (float)offset.M12();
                offset = GetTopOffset();
                float m21 = (float)offset.M21();
                offset = GetTopOffset();
                float m22 = (float)offset.M22();
                offset = GetTopOffset();
                float dx = (float)offset.M31();
                offset = GetTopOffset();
                graphics.Transform =
                    new Matrix(m11, m12, m21, m22, dx, (float)offset.M32());

                Graphics translatedGraphics = GetGraphics();
                float offsetX = 0f;
                offset = GetTopPivot();
                translatedGraphics.TranslateTransform(offsetX, (float)offset.M32());
                astf = 0f;
                RenderText(font, text);
                SetTopPivot(savedPivot);
                font = savedFont;

                lineTransform = AffineTransform.Identity();
            }

            SetTopScale(lineTransform);

            // When the font allows decoding, a non-empty code-to-name map is used first, else a
            // non-empty string map resolves escapes. Otherwise the drawer's text is used as it is.
            string displayText = drawer.Text;
            if (!font.SkipDecoding)
            {
                if (font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0)
                {
                    displayText = font.DecodeWithMap(displayText);
                }
                else if (font.GetStringMap() != null && font.GetStringMap().Count > 0)
                {
                    displayText = font.ResolveEscapes(displayText);
                }
            }

            // The Origin value is converted from the base unit into points. The non-rotated
            // placement below shifts Y by this amount.
            DpiConverter converter = new DpiConverter();
            float originOffset = converter.FromBase(Origin, MeasureUnit2.Point);

            // A placement is recorded only for text that contains one of three marker texts or
            // that IsAdjustmentToken accepts.
            if ((displayText.Contains(StringResolver.Decode(-75586000)) || displayText.Contains(StringResolver.Decode(-75666535)) ||
                 IsAdjustmentToken(displayText) ||
                 displayText.Contains(StringResolver.Decode(-75585586))))
            {
                float fontHeight = 0f;
                {
                    AffineTransform textMatrix;
                    textMatrix = default(AffineTransform);
                    // Only M11, M22 and M32 are set; the other components keep their default
                    // values. M11 is the layer width scaled by the font-size percentage, M22 is
                    // the negated width, and M32 is the width plus the layer index. For example,
                    // width 12 and font size 50 give M11 = 6 and M22 = -12.
                    textMatrix.SetM11(GetTopLayerWidth() * (GetTopFontSize() / 100f));
                    textMatrix.SetM22(-GetTopLayerWidth());
                    textMatrix.SetM32(GetTopLayerWidth() + GetTopLayerIndex());

                    AffineTransform renderMatrix = textMatrix * GetTopPivot() * GetTopTransform();

                    // The measuring size is |M11| when the matrix is unrotated, or |M12| when only
                    // the cross terms are set, as in a 90° turn. For example, M11 = -9 gives 9. If
                    // neither pair is fully nonzero the size stays 0, and System.Drawing's Font
                    // constructor rejects a size of 0 with an ArgumentException.
                    if (renderMatrix.M11() != 0 && renderMatrix.M22() != 0)
                    {
                        fontHeight = (float)renderMatrix.M11();
                        fontHeight = Math.Abs(fontHeight);
                    }
                    else if (renderMatrix.M12() != 0 && renderMatrix.M21() != 0)
                    {
                        fontHeight = (float)renderMatrix.M12();
                        fontHeight = Math.Abs(fontHeight);
                    }

                    Font measureFont = new Font(GetTopLayerText(), fontHeight);

                    SizeF textSize = GetGraphics().MeasureString(displayText, measureFont);
                    measureFont.Dispose();

                    GetTopLayerExtent();

                    AffineTransform position = GetTopTransform() * GetTopPivot();
                    AffineTransform pivot = GetTopPivot();
                    // A pivot with both shear terms set takes its position from the pivot with the
                    // axes swapped. For example, pivot translation (50, 200) gives position (200,
                    // -50) and TextOrigin (200, 50). Otherwise the render matrix translation is
                    // used, multiplied by a Y translation of -originOffset.
                    if (pivot.M12() != 0 && GetTopPivot().M21() != 0)
                    {
                        AffineTransform rotatedPivot = GetTopPivot();
                        position.SetM31(rotatedPivot.M32());
                        rotatedPivot = GetTopPivot();
                        position.SetM32(-rotatedPivot.M31());
                    }
                    else
                    {
                        position.SetM31(renderMatrix.M31());
                        position.SetM32(renderMatrix.M32());
                        position *= new AffineTransform(1, 0, 0, 1, 0, -originOffset);
                    }

                    TextOrigin = new PointF((float)position.M31(), -(float)position.M32());

                    // The loop keeps only the last match, and the text stays empty when nothing
                    // matches. For adjustment tokens, or text that contains one marker, the text
                    // is replaced by a fixed prefix followed by the whole display text.
                    Regex tokenPattern = new Regex(StringResolver.Decode(-75585595),
                        RegexOptions.Compiled | RegexOptions.IgnoreCase);
                    string matchedText = string.Empty;

                    foreach (Match match in tokenPattern.Matches(displayText))
                    {
                        matchedText = match.Value;
                    }

                    if (IsAdjustmentToken(drawer.Text) || displayText.Contains(StringResolver.Decode(-75664277)))
                    {
                        matchedText = StringResolver.Decode(-75585539) + displayText;
                    }

                    // Records the run with asqr, the matched text, the computed origin and the
                    // size measured with the measuring font, for later extraction from TextRuns.
                    TextPlacement placement =
                        new TextPlacement(asqr, matchedText, new PointF(TextOrigin.X, TextOrigin.Y), textSize.Width, textSize.Height);

                    TextRuns.Add(placement);
                }
            }
        }
    }

    /// <summary>
    /// The adjustment is in thousandths of the font size: shift = -(adjustment × 0.001 × width ×
    /// fontSize / 100). For example, 250 with width 12 and font size 100 gives -3. If moving
    /// (shift, 0) through the pivot changes X, the pivot's M31 takes the new X; otherwise M32 takes
    /// the new Y. astf accumulates every shift.
    /// </summary>
    private void ShiftTextPosition(double adjustment)
    {
        double shift =
            -(adjustment *
                        0.001 * GetTopLayerWidth() *
                        (double)GetTopFontSize() / 100.0);

        PointD origin = GetTopLayer().Pivot.TransformPoint(new PointD(0, 0));
        PointD shifted = GetTopLayer().Pivot.TransformPoint(new PointD(shift, 0));
        bool movesHorizontally = origin.GetX() != shifted.GetX();

        if (movesHorizontally)
        {
            GetTopLayer().Pivot.SetM31(shifted.GetX());
        }
        else
        {
            GetTopLayer().Pivot.SetM32(shifted.GetY());
        }

        astf += (float)shift;
    }

    /// <summary>
    /// Numeric items shift the pivot and refresh the top scale. Other items lose their last
    /// character, and each remaining character is drawn either by running its glyph program or,
    /// when no program exists, by advancing the pivot. An empty non-numeric item makes Remove
    /// throw.
    /// </summary>
    private void RenderContent(EmbeddedFont2 font, List<string> items)
    {
        for (int itemIndex = 0; itemIndex < items.Count; itemIndex++)
        {
            string item = items[itemIndex];

            MemoryStream glyphStream;

            double adjustment;
            if (double.TryParse(item, out adjustment))
            {
                ShiftTextPosition(adjustment);
                SetTopScale(GetTopPivot());
            }
            else
            {
                item = item.Remove(item.Length - 1, 1);
                {
                    for (int position = 0; position < item.Length; position++)
                    {
                        // Set for each character: asth holds the layer's positive OffsetY for a
                        // space, and 0 for every other character.
                        if (item[position] == ' ' && GetTopLayer().OffsetY() > 0)
                        {
                            asth = GetTopLayer().OffsetY();
                        }
                        else
                        {
                            asth = 0;
                        }

                        // The character is mapped to a glyph name. When GlyphStreams has no entry
                        // for that name, GetGlyphName's form of it is tried instead.
                        string glyphName = font.MapGlyphText(item[position].ToString());

                        if (!font.GlyphStreams.ContainsKey(glyphName))
                        {
                            glyphName = EmbeddedFont2.GetGlyphName(glyphName);
                        }

                        if (font.GlyphStreams != null && font.GlyphStreams.ContainsKey(glyphName))
                        {
                            astg = glyphName + font.GetEncodingHint();

                            // The decoded glyph program is copied into a fresh MemoryStream, and
                            // the bytes of a fixed terminator text are appended after it before
                            // parsing.
                            byte[] terminator = TextValue.ToBytes(StringResolver.Decode(-75751888));

                            glyphStream = new MemoryStream();
                            PdfStream2 glyphProgram = font.GlyphStreams[glyphName];

                            glyphProgram.DecodeOnRead = true;
                            glyphProgram.ApplyFilterChain();
                            glyphProgram.GetStream().WriteTo(glyphStream);
                            glyphStream.Write(terminator, 0, terminator.Length);

                            // The top transform, the top matrix and the GraphicsStack reference
                            // are saved here and put back after the glyph is drawn, whether or not
                            // Render ran.
                            bool applyGlyphMatrix = false;
                            AffineTransform savedTransform = GetTopTransform();
                            Matrix savedMatrix = GetTopMatrix();
                            AffineTransform glyphTransform = GetTopPivot() * GetTopTransform();

                            Stack<DrawingStyle> savedStack = GraphicsStack;

                            // When the font dictionary holds a six-number array under this key, it
                            // becomes assw and is multiplied onto pivot × transform. asta keeps
                            // the result's M11, which later scales the advance for glyphs without
                            // a program. All six entries must be NumericValue.
                            if (font.GetFontDictionary().ContainsKey2(StringResolver.Decode(-75590643)))
                            {
                                ObjectArray2 fontMatrix =
                                    font.GetFontDictionary().GetValue(StringResolver.Decode(-75590643)) as ObjectArray2;
                                assw = new AffineTransform((fontMatrix[0] as NumericValue).FloatValue(),
                                    (fontMatrix[1] as NumericValue).FloatValue(), (fontMatrix[2] as NumericValue).FloatValue(),
                                    (fontMatrix[3] as NumericValue).FloatValue(), (fontMatrix[4] as NumericValue).FloatValue(),
                                    (fontMatrix[5] as NumericValue).FloatValue()
                                );
                                glyphTransform = assw * glyphTransform;
                                asta = (float)glyphTransform.M11();
                            }

                            if (glyphStream != null)
                            {
                                ContentParser parser = new ContentParser(glyphStream.ToArray());

                                astb = parser.Parse();

                                string operatorText;

                                // Scans the parsed operators. One exact operator sets astj. The
                                // characters in asqt are stripped, and if the trimmed text is
                                // either of two operator names, the glyph matrix will be applied.
                                for (int child = 0; child < astb.GetChildren().Count; child++)
                                {
                                    operatorText =
                                        astb.GetChildren()[child].GetText();

                                    if (operatorText == StringResolver.Decode(-75668017))
                                    {
                                        astj = true;
                                    }

                                    foreach (char ignored in asqt)
                                    {
                                        if (operatorText.Contains(ignored.ToString()))
                                        {
                                            operatorText = operatorText.Replace(ignored.ToString(), string.Empty);
                                        }
                                    }

                                    if (operatorText.Trim() == StringResolver.Decode(-75525908) ||
                                        operatorText.Trim() == StringResolver.Decode(-75525979))
                                    {
                                        applyGlyphMatrix = true;
                                    }
                                }

                                // While Render runs, resources points at the font's own resources,
                                // so names in the glyph program resolve there. The page resources
                                // are restored right after. astd, aste and astc are set for Render
                                // to read.
                                PropertyBag previousResources = resources;
                                resources = font.Resources;
                                astd = new TransformStack(GetTopOffset());
                                aste = font;
                                astc = true;

                                // The combined glyph transform replaces both the top
                                // AffineTransform and the top System.Drawing Matrix, so both views
                                // of the state agree during Render.
                                if (applyGlyphMatrix)
                                {
                                    SetTopTransform(new AffineTransform(
                                        (float)glyphTransform.M11(), (float)glyphTransform.M12(),
                                        (float)glyphTransform.M21(), (float)glyphTransform.M22(),
                                        (float)glyphTransform.M31(), (float)glyphTransform.M32()));

                                    SetTopMatrix(new Matrix(
                                        (float)glyphTransform.M11(), (float)glyphTransform.M12(),
                                        (float)glyphTransform.M21(), (float)glyphTransform.M22(),
                                        (float)glyphTransform.M31(), (float)glyphTransform.M32()));
                                }

                                Render();

                                resources = previousResources;

                                // After a glyph drawn with its matrix, the pivot is reset to
                                // ClipMatrix.
                                if (applyGlyphMatrix)
                                {
                                    SetTopPivot(ClipMatrix);
                                }
                            }

                            SetTopTransform(savedTransform);
                            SetTopMatrix(savedMatrix);

                            GraphicsStack = savedStack;
                        }
                        else
                        {
                            // Glyphs without a program advance the pivot instead. The spacing is
                            // SpaceMatrix.M11, or |M21 - M31| when M11 is 0, multiplied by asta.
                            // For example, M21 = 2 and M31 = 5 give 3, and with asta = 0.012 the
                            // distance is 0.036.
                            float spacing;
                            if (SpaceMatrix.M11() == 0)
                            {
                                spacing = (float)(SpaceMatrix.M21() - SpaceMatrix.M31());
                                if (spacing < 0)
                                {
                                    spacing = -spacing;
                                }
                            }
                            else
                            {
                                spacing = (float)SpaceMatrix.M11();
                            }

                            SetTopPivot(
                                OffsetByDistance(GetTopPivot(), spacing * asta, true)
                            );
                        }
                    }
                }
            }
        }
    }
}
