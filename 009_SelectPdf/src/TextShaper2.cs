/*
 * Turns a string and a PDF font into encoded text pieces ready for output. Fonts that can be
 * shaped go through Uniscribe: the text is split into script runs, the runs are put in visual
 * order from their embedding levels, each run is shaped into glyph ids through a GDI font handle,
 * and the glyphs are registered with the font and encoded. When shaping gives nothing, the
 * characters are reordered with local direction rules built on Win32 character classes and then
 * encoded by character. Word splitting happens on whitespace, either over shaped glyphs mapped
 * back to characters or over the reordered text. A static 1×1 bitmap and a static Font-to-handle
 * cache are shared by all calls, while GlyphCell carries one font lookup result and
 * FontSubstitutions fills a property bag for a built-in CJK font.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;

/// <summary>
/// Text layout shaper.
/// </summary>
internal sealed class TextShaper2 {
    /// <summary>
    /// Reusable bitmap used to create a graphics object for shaping.
    /// </summary>
    private static Bitmap measureBitmap = new Bitmap(1, 1);
    /// <summary>
    /// Associates a pointer to HFONT with each Gdi+ Font.
    /// </summary>
    private static Dictionary<Font, IntPtr> fontHandles = new Dictionary<Font, IntPtr>();

    #region Public methods

    /// <summary>
    /// Prepares the text for output based on the font and paragraph settings.
    /// </summary>
    /// <param name="text">String to process.</param>
    /// <param name="font">Font used for output.</param>
    /// <param name="rightToLeft">Text runs from right to left.</param>
    /// <param name="splitWords">Text is split into words.</param>
    /// <param name="paragraph">Paragraph settings.</param>
    /// <returns>Formatted text.</returns>
    public static String[] SplitIntoTokens(String text, PdfFont2 font, bool rightToLeft, bool splitWords, Paragraph2 paragraph)
    {
        // Every entry point checks text and font first and throws ArgumentNullException; the
        // parameter name is resolved at runtime by StringResolver.
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598795));
        }

        if (font == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598400));
        }
        
        String[] splittedText = null;
        // Only fonts in Unicode mode are shaped or encoded; any other font gets the text back
        // unchanged as a single element, with no reordering and no glyph registration.
        if (font.IsUnicodeMode())
        {
            // Shaping needs a GDI+ system font and a paragraph that is not Dirty, and paragraph is
            // read here without a null check, so callers on this path pass one. Otherwise the text
            // goes through character reordering instead of glyph shaping.
            if (font.GetSystemFont() != null && !paragraph.Dirty)
            {
                splittedText = SplitByFitText(text, font, rightToLeft, splitWords, paragraph);
            }
            else
            {
                splittedText = SplitByBlankSpaceOnly(text, font, rightToLeft, splitWords, paragraph);
            }
        }
        else
        {
            splittedText = new String[1];
            splittedText[0] = text;
        }

        return splittedText;
    }

    /// <summary>
    /// Splits the text into words, using the shaped glyphs when possible.
    /// </summary>
    /// <param name="text">Text to split.</param>
    /// <param name="font">Font used for output.</param>
    /// <param name="rightToLeft">Text runs from right to left.</param>
    /// <param name="splitWords">Text is split into words.</param>
    /// <param name="paragraph">Paragraph settings.</param>
    /// <returns>Resulting text chunks.</returns>
    internal static String[] TokenizeSafe(String text, PdfFont2 font, Boolean rightToLeft, Boolean splitWords, Paragraph2 paragraph)
    {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598369));
        }

        if (font == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598358));
        }

        String[] splittedText = null;
        // canShape repeats the test made in SplitIntoTokens; when it holds and the paragraph is
        // not Dirty, the glyph path is tried first.
        bool canShape = font.IsUnicodeMode() && font.GetSystemFont() != null;
        if (canShape && !paragraph.Dirty)
        {
            // SplitByGlyphs returns null when Uniscribe fails or produces no glyphs, and that null
            // is what sends control to the fallback below.
            String[] shaped = SplitByGlyphs(text, font, rightToLeft, splitWords);
            splittedText = shaped;
        }

        // Fallback: the characters are reordered and split on whitespace, and unlike
        // SplitByBlankSpaceOnly the pieces come back without encoding or glyph registration.
        if (!canShape || splittedText == null)
        {
            splittedText = SplitByBlankSpace(text, font, rightToLeft, splitWords, paragraph);
        }

        return splittedText;
    }

    /// <summary>
    /// Maps the characters of the text to glyph indexes of the font.
    /// </summary>
    /// <param name="text">String to process.</param>
    /// <param name="font">Font used for output.</param>
    /// <param name="rightToLeft">Text runs from right to left.</param>
    /// <param name="glyphIndexes">Retrieved glyph indexes.</param>
    /// <param name="wordsInOneDocument">Not used.</param>
    /// <returns>True if method succeeds.</returns>
    internal static bool TryMapGlyphs(String text, PdfFont2 font, Boolean rightToLeft,
                                      out UInt16[] glyphIndexes, bool wordsInOneDocument)
    {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598435));
        }

        if (font == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598424));
        }

        glyphIndexes = null;
        // An empty string gives false with glyphIndexes still null, so callers must check the
        // return value before using the array.
        if (text.Length == 0) {
            return false;
        }

        // The characters first go through ArabicShaper.aghy, and its output, not the original
        // text, is looked up in the font, so the array length can differ from text.Length.
        ArabicShaper stringBuilder = new ArabicShaper();
        String strInput = stringBuilder.aghy(text.ToCharArray(), 0);

        // The font program is cast to PdfFontEmbedder, and its FontSubsetter2 reader does the
        // character-to-glyph lookup.
        FontSubsetter2 fcd = (font.GetFontProgram() as PdfFontEmbedder).GetFontReader();
        glyphIndexes = new UInt16[strInput.Length];
        int index = 0;
        // index advances only for characters whose GlyphCell is not empty, so characters without a
        // glyph are skipped and the found glyphs are packed at the front of the array.
        for (int num = 0, count = strInput.Length; num < count; num++)
        {
            char ch = strInput[num];
            GlyphCell code_point = fcd.LookupCharGlyph(ch);
            if (!code_point.IsEmpty()) {
                glyphIndexes[index++] = (UInt16)code_point.GlyphId;
            }
        }

        Array.Resize(ref glyphIndexes, index);
        return true;
    }

    /// <summary>
    /// Gets the glyph indexes of the text shaped with the system font, in visual order.
    /// </summary>
    /// <param name="text">String to process.</param>
    /// <param name="font">Font used for output.</param>
    /// <param name="rightToLeft">Text runs from right to left.</param>
    /// <param name="glyphIndexes">Retrieved glyph indexes.</param>
    /// <returns>True if method succeeds.</returns>
    internal static bool TryGetGlyphs(String text, PdfFont2 font, Boolean rightToLeft, out UInt16[] glyphIndexes)
    {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598491));
        }

        if (font == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598480));
        }

        glyphIndexes = null;
        UniscribeNative2.ScriptItem[] items = null;
        int itemCount = 0;
        // The three stages must run in this order: split the text into script runs, compute the
        // visual order from the runs' embedding levels, then shape each run in that order. If any
        // stage fails, the method returns false and glyphIndexes stays null.
        bool result = ItemizeText(text, rightToLeft, out items, out itemCount);
        if (result)
        {
            int[] visualToLogical = null;
            int[] logicalToVisual = null;
            result = GetLayoutOrder(GetBidiLevels(items, itemCount), itemCount, out visualToLogical, out logicalToVisual);
            if (result)
            {
                // GetSystemFont supplies the GDI+ Font from which ShapeRuns obtains a GDI handle.
                result = ShapeRuns(text, items, font.GetSystemFont(), itemCount, visualToLogical, out glyphIndexes);
            }
        }

        return result;
    }

    #endregion
    
    #region Private utilities

    /// <summary>
    /// Prepares the text for output with the shaped glyphs of the system font.
    /// </summary>
    /// <param name="text">String to process.</param>
    /// <param name="font">Font used for output.</param>
    /// <param name="rightToLeft">Text runs from right to left.</param>
    /// <param name="splitWords">Text is split into words.</param>
    /// <param name="paragraph">Paragraph settings.</param>
    /// <returns>Formatted text.</returns>
    private static String[] SplitByFitText(String text, PdfFont2 font, bool rightToLeft, bool splitWords, Paragraph2 paragraph)
    {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598367));
        }

        if (font == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598340));
        }

        String[] splittedText = null;
        // Without word splitting the whole text is shaped as one piece, which keeps the visual
        // order across all of its runs.
        if (!splitWords)
        {
            splittedText = new String[1];
            splittedText[0] = ShapeText(text, font, rightToLeft, paragraph);
        }
        else
        {
            // With word splitting the text is tokenized first, and each token is then registered
            // and encoded on its own through EncodeText.
            String[] tokens = TokenizeSafe(text, font, rightToLeft, splitWords, paragraph);
            String[] encoded = new String[tokens.Length];
            for (int index = 0, count = tokens.Length; index < count; index++)
            {
                encoded[index] = EncodeText(font, tokens[index], paragraph);
            }
            splittedText = encoded;
        }

        return splittedText;
    }

    /// <summary>
    /// Shapes the whole text, falling back to character reordering when no glyphs are found.
    /// </summary>
    /// <param name="text">String to process.</param>
    /// <param name="font">Font used for output.</param>
    /// <param name="rightToLeft">Text runs from right to left.</param>
    /// <param name="paragraph">Paragraph settings.</param>
    /// <returns>Encoded text.</returns>
    private static string ShapeText(String text, PdfFont2 font, bool rightToLeft, Paragraph2 paragraph)
    {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598453));
        }

        if (font == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598458));
        }

        UInt16[] glyphIndexes = null;
        bool hasGlyphs = TryGetGlyphs(text, font, rightToLeft, out glyphIndexes);
        string result;
        // A failed shaping call, a null array or an empty one all fall back to reordering and
        // encoding by character. Otherwise the glyph ids are encoded directly, so the forms
        // Uniscribe chose reach the output.
        if (!hasGlyphs || glyphIndexes == null || glyphIndexes.Length == 0)
        {
            result = ReorderBidi(text, rightToLeft, paragraph);
            result = EncodeText(font, result, paragraph);
        }
        else
        {
            result = EncodeGlyphs(font, glyphIndexes, paragraph);
        }

        return result;
    }

    /// <summary>
    /// Prepares the text for output based on provided options.
    /// Splits by a blank space after reordering the characters.
    /// </summary>
    /// <param name="text">String to process.</param>
    /// <param name="font">Font used for output.</param>
    /// <param name="rightToLeft">Text runs from right to left.</param>
    /// <param name="splitWords">Text is split into words.</param>
    /// <param name="paragraph">Paragraph settings.</param>
    /// <returns>Formatted text.</returns>
    private static String[] SplitByBlankSpaceOnly(string text, PdfFont2 font, bool rightToLeft, bool splitWords, Paragraph2 paragraph)
    {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598425));
        }

        if (font == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598414));
        }

        string reordered = null;
        // A non-zero fill setting on a non-null paragraph selects Arabic shaping through
        // ArabicShaper.aghy here and the BidiReorderer path inside ReorderBidi. With fill zero,
        // the raw text is reordered by the local rules.
        if (paragraph != null && (int)paragraph.GetFill() != 0)
        {
            ArabicShaper shaper = new ArabicShaper();
            reordered = ReorderBidi(shaper.aghy(text.ToCharArray(), 0), rightToLeft, paragraph);
        }
        else
        {
            reordered = ReorderBidi(text, rightToLeft, paragraph);
        }

        string[] splittedText = null;
        if (splitWords)
        {
            // Split with a null separator array breaks on any whitespace, and runs of whitespace
            // produce empty entries: "a  b" gives "a", "" and "b". Each piece, empty ones
            // included, is then encoded separately.
            string[] words = reordered.Split((char[])null);
            for (int index = 0, count = words.Length; index < count; index++)
            {
                words[index] = EncodeText(font, words[index], paragraph);
            }
            splittedText = words;
        }
        else
        {
            splittedText = new String[1];
            splittedText[0] = EncodeText(font, reordered, paragraph);
        }

        return splittedText;
    }

    /// <summary>
    /// Reorders the characters of the text for display.
    /// </summary>
    /// <param name="text">String to process.</param>
    /// <param name="rightToLeft">Text runs from right to left.</param>
    /// <param name="paragraph">Paragraph settings.</param>
    /// <returns>Reordered text.</returns>
    private static string ReorderBidi(string text, bool rightToLeft, Paragraph2 paragraph)
    {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598519));
        }

        string result = text;
        // A non-zero fill hands the whole job to BidiReorderer. Otherwise the direction flag picks
        // one of the two local reorderers, and both return the text unchanged when it has no
        // right-to-left or Arabic-number character.
        if (paragraph != null && (int)paragraph.GetFill() != 0)
        {
            BidiReorderer reorderer = new BidiReorderer();
            result = reorderer.ReorderText(text, rightToLeft);
        }
        else if (rightToLeft)
        {
            result = ReorderRightToLeft(text);
        }
        else
        {
            result = ReorderLeftToRight(text);
        }

        return result;
    }

    /// <summary>
    /// Breaks the text into script items.
    /// </summary>
    /// <param name="text">The text to itemize.</param>
    /// <param name="rightToLeft">Text runs from right to left.</param>
    /// <param name="items">Resulting script items.</param>
    /// <param name="count">Number of script items.</param>
    /// <returns>True if itemizing succeeded.</returns>
    private static bool ItemizeText(string text, bool rightToLeft, out UniscribeNative2.ScriptItem[] items, out int count)
    {
        // Empty or null text is reported as a failure rather than as zero items, so TryGetGlyphs
        // returns false for it.
        if (text == null || text.Length == 0)
        {
            items = null;
            count = 0;
            return false;
        }

        int maxRetries = 10;
        uint hr = 0u;
        int retries = 0;
        // The item buffer starts at text.Length + 1, raised to at least 16, and doubles after each
        // out-of-memory reply: a 5-character text tries 16, then 32, 64 and so on. The slot beyond
        // the last item is needed because ShapeRuns reads each run's end from items[index + 1].
        int maxItems = text.Length + 1;
        count = 0;
        do
        {
            UniscribeNative2.ScriptDirection control = default(UniscribeNative2.ScriptDirection);
            control.apma = 0;
            UniscribeNative2.ScriptStateBits state = default(UniscribeNative2.ScriptStateBits);
            maxItems = Math.Max(16, maxItems);
            items = new UniscribeNative2.ScriptItem[maxItems];
            if (rightToLeft)
            {
                // For right-to-left text the low bit of the initial state's aplz is set before
                // itemizing; left-to-right text leaves the state at its default.
                state.aplz |= 1;
            }

            // The runtime major version and the pointer size choose between two ScriptItemize
            // overloads. On every branch the buffer length passed is maxItems, and count receives
            // the number of items found.
            if (Environment.Version.Major == 2)
            {
                hr = IntPtr.Size == 8
                    ? UniscribeNative2.ScriptItemize(text, text.Length, maxItems, ref control, ref state, items, ref count)
                    : UniscribeNative2.ScriptItemize(text, text.Length, maxItems, ref control, ref state, ref items[0], ref count);
            }
            else
            {
                hr = UniscribeNative2.ScriptItemize(text, text.Length, maxItems, ref control, ref state, ref items[0], ref count);
            }

            // 0x8007000E: out of memory, the item buffer is too small
            if (hr != 0u && hr != 0x8007000Eu || hr != 0u && retries >= maxRetries)
            {
                items = null;
                count = 0;
                return false;
            }

            // Both counters also advance after a successful call; the loop then exits because hr
            // is zero, so the extra doubling has no effect.
            retries++;
            maxItems *= 2;
        } while (hr != 0u);

        return true;
    }

    /// <summary>
    /// Shapes each script item with the given font and collects the glyphs in visual order.
    /// </summary>
    /// <param name="text">The itemized text.</param>
    /// <param name="items">Script items of the text.</param>
    /// <param name="font">Font used for shaping.</param>
    /// <param name="count">Number of script items.</param>
    /// <param name="visualToLogical">Visual order of the items.</param>
    /// <param name="glyphIndexes">Resulting glyph indexes.</param>
    /// <returns>True if shaping succeeded.</returns>
    private static bool ShapeRuns(String text, UniscribeNative2.ScriptItem[] items, Font font, int count,
                                  int[] visualToLogical, out UInt16[] glyphIndexes)
    {
        // items must hold count + 1 entries because each run's end offset is read from the
        // following item, and visualToLogical must have exactly one entry per run.
        if (text == null || text.Length == 0 || items == null || items.Length < count + 1 || font == null
            || visualToLogical == null || visualToLogical.Length != count)
        {
            glyphIndexes = null;
            return false;
        }

        IntPtr hFont = IntPtr.Zero;
        // GDI font handles are kept per GDI+ Font in the static dictionary and reused, so ToHfont
        // runs once per Font instance.
        lock (fontHandles)
        {
            if (fontHandles.ContainsKey(font))
            {
                hFont = fontHandles[font];
            }
            else
            {
                try
                {
                    hFont = font.ToHfont();
                }
                catch
                {
                    // If ToHfont throws, a replacement Font of the same size and style is built from a
                    // family name resolved at runtime, and its handle is cached under the Font passed
                    // in.
                    hFont = new Font(StringResolver.Decode(-75598577), font.Size, font.Style).ToHfont();
                }

                fontHandles.Add(font, hFont);
            }
        }

        Graphics graphics;
        // The bitmap's lock is held for as long as each call works with its own Graphics and
        // device context over the shared bitmap.
        lock (measureBitmap)
        {
            graphics = Graphics.FromImage(measureBitmap);

            IntPtr hDC = graphics.GetHdc();
            // The handle is selected into the device context so that ScriptShape maps glyphs with this
            // font.
            GdiNativeMethods.SelectObject(hDC, hFont);

            // scriptCache starts empty and is passed by reference to every ScriptShape call, so
            // Uniscribe can keep font data between the runs of this call.
            IntPtr scriptCache = IntPtr.Zero;
            int maxRetries = 10;
            ArrayList transformedResult = new ArrayList();
            try {
                for (int run = 0; run < count; run++)
                {
                    // Runs are visited in visual order: run is the visual slot and index the logical
                    // item, whose text spans from its own start offset aplx to the next item's aplx.
                    int index = visualToLogical[run];
                    int end = items[index + 1].aplx;
                    string runText = text.Substring(items[index].aplx, end - items[index].aplx);
                    int tryCount = 0;
                    uint hr = 0u;
                    int size = 0;
                    UInt16[] glyphs = null;
                    int glyphCount = 0;
                    do {
                        // The glyph buffer grows by one and a half times the run length on each
                        // attempt: a 10-character run tries 15, then 30, then 45 slots. The cluster
                        // and attribute arrays get the same size because ScriptShape fills them
                        // alongside the glyphs.
                        size += runText.Length * 3 / 2;
                        glyphs = new UInt16[size];
                        UInt16[] clusters = new UInt16[size];
                        UniscribeNative2.GlyphAttribute[] attributes = new UniscribeNative2.GlyphAttribute[size];
                        glyphCount = 0;
                        hr = UniscribeNative2.ScriptShape(hDC, ref scriptCache, runText, runText.Length, size,
                            ref items[index].aply, ref glyphs[0], ref clusters[0], ref attributes[0], ref glyphCount);
                        // On a script-not-in-font reply, the low ten bits of aplv are cleared and the
                        // run is shaped again. Any other error except out-of-memory, or an
                        // out-of-memory reply once tryCount has reached maxRetries, ends the method
                        // with false.
                        if (hr == 0x80040200u) {
                            // script not in font: shape the run as undefined script
                            items[index].aply.aplv &= 0xFC00;
                        } else if (hr != 0u && hr != 0x8007000Eu || hr != 0u && tryCount >= maxRetries) {
                            // Returning from inside the try still runs the finally block, which
                            // releases the device context and disposes the Graphics.
                            glyphIndexes = null;
                            return false;
                        }

                        tryCount++;
                    } while (hr != 0u);

                    if (hr == 0u) {
                        // Only the first glyphCount entries hold real glyphs, and CopyGlyphs appends
                        // just those, so spare buffer capacity never reaches the result.
                        CopyGlyphs(transformedResult, glyphs, glyphCount);
                    }
                }
            } finally {
                UniscribeNative2.ScriptFreeCache(ref scriptCache);
                graphics.ReleaseHdc(hDC);
                graphics.Dispose();
            }
        }

        // The boxed UInt16 values from all runs become one array in visual order, which is the
        // order the PDF text is written in.
        glyphIndexes = (UInt16[])transformedResult.ToArray(typeof(UInt16));
        return true;
    }

    /// <summary>
    /// Gets the visual order of the script items from their embedding levels.
    /// </summary>
    private static bool GetLayoutOrder(byte[] levels, int count, out int[] visualToLogical, out int[] logicalToVisual)
    {
        visualToLogical = null;
        logicalToVisual = null;
        bool result = false;
        // ScriptLayout turns the per-run embedding levels into both order maps; for levels 0, 1, 1
        // the two right-to-left runs swap, giving visualToLogical 0, 2, 1. Null levels, a length
        // that differs from count, or zero runs return false with both maps null.
        if (levels != null) {
            if (levels.Length == count && count > 0) {
                visualToLogical = new int[count];
                logicalToVisual = new int[count];
                result = true;
                // A non-zero result from ScriptLayout discards both maps, so callers never see a
                // partly filled order.
                if (UniscribeNative2.ScriptLayout(count, ref levels[0], ref visualToLogical[0], ref logicalToVisual[0]) != 0u) {
                    result = false;
                    visualToLogical = null;
                    logicalToVisual = null;
                }
            }
        }
        return result;
    }

    /// <summary>
    /// Appends the first glyphs of an array to the list.
    /// </summary>
    private static void CopyGlyphs(ArrayList list, UInt16[] glyphs, int count)
    {
        // A null list or array, or a count larger than the array, adds nothing and raises no
        // error.
        if (list == null || glyphs == null || glyphs.Length < count)
        {
            return;
        }

        for (int index = 0; index < count; index++)
        {
            UInt16 glyph = glyphs[index];
            list.Add(glyph);
        }
    }

    /// <summary>
    /// Gets the embedding level of each script item.
    /// </summary>
    private static byte[] GetBidiLevels(UniscribeNative2.ScriptItem[] items, int count)
    {
        byte[] levels = null;
        if (items != null)
        {
            if (items.Length >= count)
            {
                // The array has exactly count entries, one per run, which is the length
                // GetLayoutOrder requires.
                levels = new byte[count];
                for (int i = 0; i < count; ++i)
                {
                    // Each item's level is read from aply.aplw.aplz through MaskBits with the
                    // arguments 0 and 5, and then narrowed to a byte.
                    int level = UniscribeNative2.MaskBits((int)items[i].aply.aplw.aplz, 0, 5);
                    levels[i] = (byte)level;
                }
            }
        }
        return levels;
    }

    /// <summary>
    /// Registers the glyphs with the font and encodes them as text.
    /// </summary>
    private static string EncodeGlyphs(PdfFont2 font, UInt16[] glyphIndexes, Paragraph2 paragraph)
    {
        if (font == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598565));
        }

        if (glyphIndexes == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598570));
        }

        PdfFontEmbedder embedder = font.GetFontProgram() as PdfFontEmbedder;
        // Bold paragraphs with an embedded font program register the glyph ids through
        // RegisterGlyphCodes with true; every other case goes through font.SetGlyphs.
        if (embedder != null && paragraph != null && paragraph.GetBold())
        {
            embedder.RegisterGlyphCodes(glyphIndexes, true);
        }
        else
        {
            font.SetGlyphs(glyphIndexes);
        }

        // Each glyph id becomes one char, so the encoded string carries glyph ids rather than
        // characters; TextValue.ackz and then acky produce the returned form.
        char[] chars = new char[glyphIndexes.Length];
        for (int index = 0; index < glyphIndexes.Length; index++)
        {
            chars[index] = (char)glyphIndexes[index];
        }
        return TextValue.acky(TextValue.ackz(new string(chars), false));
    }

    /// <summary>
    /// Registers the characters with the font and encodes them as glyph text.
    /// </summary>
    private static string EncodeText(PdfFont2 font, string text, Paragraph2 paragraph)
    {
        if (font == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598547));
        }

        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598536));
        }

        string result = text;
        PdfFontEmbedder embedder = font.GetFontProgram() as PdfFontEmbedder;
        // The font program is taken as a PdfFontEmbedder and used without a null check, so this
        // method needs a font with an embedded program.
        FontSubsetter2 subsetter = embedder.GetFontReader();
        // Registration happens before MapText: bold text goes to RegisterGlyphs with true and
        // other text to font.SetText. After that, MapText converts the characters to the
        // subsetter's codes.
        if (paragraph != null && paragraph.GetBold())
        {
            embedder.RegisterGlyphs(text, true);
        }
        else
        {
            font.SetText(result);
        }

        result = subsetter.MapText(result);
        result = TextValue.acky(TextValue.ackz(result, false));
        return result;
    }

    /// <summary>
    /// Splits the shaped glyphs of the text into words.
    /// </summary>
    private static String[] SplitByGlyphs(String text, PdfFont2 font, Boolean rightToLeft, Boolean splitWords)
    {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75598537));
        }

        if (font == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75599166));
        }

        String[] splittedText = null;
        UInt16[] glyphIndexes = null;
        if (TryGetGlyphs(text, font, rightToLeft, out glyphIndexes))
        {
            if (glyphIndexes != null && glyphIndexes.Length != 0)
            {
                // Each shaped glyph is looked up by glyph code, and its cell's Flags value becomes
                // the character. A glyph with an empty cell leaves a null character in its slot,
                // and Split does not treat that as whitespace.
                FontSubsetter2 fcd = (font.GetFontProgram() as PdfFontEmbedder).GetFontReader();
                char[] chars = new char[glyphIndexes.Length];
                for (int index = 0; index < glyphIndexes.Length; index++)
                {
                    GlyphCell cell = fcd.LookupCodeGlyph(glyphIndexes[index]);
                    if (!cell.IsEmpty())
                    {
                        chars[index] = (char)cell.Flags;
                    }
                }
                string glyphText = new string(chars);
                // Words are separated wherever a recovered character is whitespace. The tokens
                // come back unencoded, and callers such as SplitByFitText encode them afterwards.
                splittedText = glyphText.Split((char[])null);
            }
        }

        return splittedText;
    }

    /// <summary>
    /// Reorders the characters of a right-to-left text for display.
    /// </summary>
    private static string ReorderRightToLeft(string text)
    {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75599143));
        }

        string source = text;
        // chars starts as a copy of the text, and every character is written back into it at its
        // display slot. position moves from the last slot towards the first, and pending counts
        // the characters of the left-to-right run that ends at position.
        char[] chars = source.ToCharArray();
        bool lastWasRightToLeft = true;
        bool nextIsRightToLeft = true;
        ushort[] types = new ushort[text.Length];
        // GetStringTypeExW fills types with one CT_TYPE2 direction class per character, and the
        // helpers below compare these classes.
        KernelNativeMethods.GetStringTypeExW(2048u, CharClasses.CT_TYPE2, text, text.Length, types);
        int position = types.Length - 1;
        int pending = 0;
        // Text with no right-to-left or Arabic-number character is returned as it was.
        if (ContainsRightToLeft(types))
        {
            for (int index = 0, count = types.Length; index < count; index++)
            {
                char ch = source[index];
                ushort type = types[index];
                // Trace for two right-to-left letters X Y followed by a b: X goes to slot 3 and Y
                // to slot 2, a is inserted at slot 1, then b is inserted at slot 1 and pushes a to
                // slot 0. The result is a b Y X, so the Latin run keeps its own order.
                if (IsLeftToRight(type))
                {
                    InsertChar(chars, ch, true, ref position, ref pending);
                    lastWasRightToLeft = false;
                }
                else if (IsRightToLeftOrArabicNumber(type))
                {
                    PlaceChar(chars, ch, true, ref position, ref pending);
                    lastWasRightToLeft = true;
                }
                else if (IsEuropeanNumberOrSeparator(type) || (IsEuropeanTerminator(type) && IsPrecededByNumber(types, index)) & lastWasRightToLeft)
                {
                    InsertChar(chars, ch, true, ref position, ref pending);
                }
                else if (IsBracket(ch))
                {
                    // A parenthesis is written in mirrored form at the right-to-left position: '('
                    // becomes ')' and any ')' becomes '('.
                    MirrorBracket(chars, ch, ref position, ref pending);
                }
                else
                {
                    // For any other neutral, the loop looks ahead for the first character that
                    // settles the direction, and European numbers count as the direction of the
                    // last strong character. If no such character follows, nextIsRightToLeft keeps
                    // its value from an earlier neutral.
                    for (int next = index, end = types.Length; next < end; next++)
                    {
                        if (IsLeftToRight(types[next]) || !lastWasRightToLeft && IsEuropeanNumber(types[next]))
                        {
                            nextIsRightToLeft = false;
                            next = end;
                        }
                        else if (IsRightToLeftOrArabicNumber(types[next]) || lastWasRightToLeft && IsEuropeanNumber(types[next]))
                        {
                            nextIsRightToLeft = true;
                            next = end;
                        }
                    }

                    // A neutral joins the left-to-right run only when it has left-to-right text on
                    // both sides and is not the final character; otherwise it is placed
                    // right-to-left.
                    if (!lastWasRightToLeft && !nextIsRightToLeft && index != count - 1)
                    {
                        InsertChar(chars, ch, true, ref position, ref pending);
                    }
                    else
                    {
                        PlaceChar(chars, ch, true, ref position, ref pending);
                    }
                }
            }
        }

        return new string(chars);
    }

    /// <summary>
    /// Reorders the characters of a left-to-right text for display.
    /// </summary>
    private static string ReorderLeftToRight(string text)
    {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75599148));
        }

        string source = text;
        char[] chars = source.ToCharArray();
        bool lastWasLeftToRight = true;
        bool nextIsLeftToRight = true;
        ushort[] types = new ushort[text.Length];
        KernelNativeMethods.GetStringTypeExW(2048u, CharClasses.CT_TYPE2, text, text.Length, types);
        // Here position moves from the first slot towards the last, and InsertChar puts each new
        // character at the start of the pending run, so a right-to-left run comes out reversed: a
        // b X Y gives a b Y X.
        int position = 0;
        int pending = 0;
        if (ContainsRightToLeft(types))
        {
            for (int index = 0, count = types.Length; index < count; index++)
            {
                char ch = source[index];
                ushort type = types[index];
                if (IsRightToLeftOrArabicNumber(type))
                {
                    InsertChar(chars, ch, false, ref position, ref pending);
                    lastWasLeftToRight = false;
                }
                else if (IsLeftToRight(type))
                {
                    PlaceChar(chars, ch, false, ref position, ref pending);
                    lastWasLeftToRight = true;
                }
                else if (IsEuropeanNumberOrSeparator(type) || IsEuropeanTerminator(type) && IsFollowedByNumber(types, index))
                {
                    if (lastWasLeftToRight)
                    {
                        PlaceChar(chars, ch, false, ref position, ref pending);
                        lastWasLeftToRight = true;
                    }
                    else
                    {
                        // A number inside a right-to-left run is inserted, then position steps
                        // past it and pending shrinks, so successive digits keep their order ahead
                        // of the run's earlier characters: X 1 2 gives 1 2 X.
                        InsertChar(chars, ch, false, ref position, ref pending);
                        position++;
                        pending--;
                        lastWasLeftToRight = false;
                    }
                }
                else if (IsWhitespace(type) && IsPrecededByNumber(types, index) && !lastWasLeftToRight)
                {
                    // A space after a number inside a right-to-left run first rewinds position
                    // once for each European-number class found, counting down from pending +
                    // position, and enlarges pending to match. The space is then inserted ahead of
                    // those digits.
                    for (int back = pending + position; IsEuropeanNumber(types[back - 1]); back--)
                    {
                        pending++;
                        position--;
                    }
                    InsertChar(chars, ch, false, ref position, ref pending);
                    lastWasLeftToRight = false;
                }
                else
                {
                    // The look-ahead works as in the right-to-left reorderer with the directions
                    // swapped; here only a right-to-left letter, not an Arabic number, counts as
                    // right-to-left.
                    for (int next = index, end = types.Length; next < end; next++)
                    {
                        if (IsRightToLeft(types[next]) || !lastWasLeftToRight && IsEuropeanNumber(types[next]))
                        {
                            nextIsLeftToRight = false;
                            next = end;
                        }
                        else if (IsLeftToRight(types[next]) || lastWasLeftToRight && IsEuropeanNumber(types[next]))
                        {
                            nextIsLeftToRight = true;
                            next = end;
                        }
                    }

                    // Only a neutral with right-to-left text on both sides joins the reversed run.
                    if (!lastWasLeftToRight && !nextIsLeftToRight)
                    {
                        InsertChar(chars, ch, false, ref position, ref pending);
                    }
                    else
                    {
                        PlaceChar(chars, ch, false, ref position, ref pending);
                    }
                }
            }
        }

        return new string(chars);
    }

    /// <summary>
    /// True only when the next character's class is the European-number class; the last index gives
    /// false.
    /// </summary>
    private static bool IsFollowedByNumber(ushort[] types, int index)
    {
        if (types == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75599133));
        }

        if (index + 1 > types.Length) {
            return false;
        }

        bool result = false;
        if (index < types.Length - 1)
        {
            if (index >= 0)
            {
                result = types[index + 1] == 3;
            }
        }
        return result;
    }

    /// <summary>
    /// True only when the previous character's class is the European-number class; index 0 and
    /// indexes past the end give false.
    /// </summary>
    private static bool IsPrecededByNumber(ushort[] types, int index)
    {
        if (types == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75599106));
        }

        if (index - 1 < 0) {
            return false;
        }

        bool result = false;
        if (index < types.Length)
        {
            if (index >= 0)
            {
                result = types[index - 1] == 3;
            }
        }
        return result;
    }

    /// <summary>
    /// Writes a character at the end of the pending run and moves on.
    /// </summary>
    private static void PlaceChar(char[] chars, char ch, bool rightToLeft, ref int position, ref int pending)
    {
        if (chars == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75599115));
        }

        // Position first skips over the pending run, which closes it. In right-to-left mode this
        // moves towards lower slots, otherwise towards higher ones.
        position = rightToLeft ? position - pending : position + pending;
        pending = 0;
        chars[position] = ch;
        position = rightToLeft ? position - 1 : position + 1;
    }

    /// <summary>
    /// Stops at the first class equal to the right-to-left or the Arabic-number class, the same
    /// pair that IsRightToLeftOrArabicNumber tests.
    /// </summary>
    private static bool ContainsRightToLeft(ushort[] types)
    {
        if (types == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75599232));
        }

        bool result = false;
        for (int index = 0, count = types.Length; index < count; index++)
        {
            if (types[index] == 2 || types[index] == 6)
            {
                result = true;
                break;
            }
        }
        return result;
    }

    /// <summary>
    /// Inserts a character before the pending run, shifting the run by one.
    /// </summary>
    private static void InsertChar(char[] chars, char ch, bool rightToLeft, ref int position, ref int pending)
    {
        if (chars == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75599201));
        }

        if (rightToLeft)
        {
            // Right-to-left mode: the pending run ending at position shifts one slot lower and the
            // new character takes position, so it follows the run's earlier characters.
            for (int shift = pending; shift > 0; shift--)
            {
                chars[position - shift] = chars[position - shift + 1];
            }
            chars[position] = ch;
            pending = pending + 1;
            return;
        }

        // Left-to-right mode: the pending run starting at position shifts one slot higher and the
        // new character takes position, so it comes before the run's earlier characters.
        for (int shift = pending; shift > 0; shift--)
        {
            chars[shift + position] = chars[shift + position - 1];
        }
        chars[position] = ch;
        pending = pending + 1;
    }

    /// <summary>
    /// Writes the mirrored bracket at the end of the pending run.
    /// </summary>
    private static void MirrorBracket(char[] chars, char ch, ref int position, ref int pending)
    {
        if (chars == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75599190));
        }

        // Mirroring is only called from the right-to-left reorderer, so position always moves
        // towards lower slots here.
        position = position - pending;
        pending = 0;
        chars[position] = ch == '(' ? ')' : '(';
        position = position - 1;
    }

    /// <summary>
    /// The values tested below are the Win32 CT_TYPE2 class codes that GetStringTypeExW returns,
    /// each helper named after the class it matches.
    /// </summary>
    private static bool IsLeftToRight(ushort type)
    {
        return type == 1;
    }

    private static bool IsRightToLeftOrArabicNumber(ushort type)
    {
        return type == 2 || type == 6;
    }

    private static bool IsRightToLeft(ushort type)
    {
        return type == 2;
    }

    private static bool IsEuropeanNumberOrSeparator(ushort type)
    {
        return type == 3 || type == 4;
    }

    private static bool IsEuropeanNumber(ushort type)
    {
        return type == 3;
    }

    private static bool IsEuropeanTerminator(ushort type)
    {
        return type == 5;
    }

    private static bool IsWhitespace(ushort type)
    {
        return type == 10;
    }

    /// <summary>
    /// Only round parentheses count as brackets for mirroring.
    /// </summary>
    private static bool IsBracket(char ch)
    {
        return ch == '(' || ch == ')';
    }

    /// <summary>
    /// Splits the reordered text by blank spaces.
    /// </summary>
    private static String[] SplitByBlankSpace(String text, PdfFont2 font, bool rightToLeft, bool splitWords, Paragraph2 paragraph)
    {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75599199));
        }

        if (font == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75599172));
        }

        // The reordered text is split on any whitespace, and the pieces are returned without
        // encoding.
        return ReorderBidi(text, rightToLeft, paragraph).Split((char[])null);
    }

    #endregion
}

/// <summary>
/// One font reader lookup result. A cell whose three fields are all zero counts as empty and means
/// the font had no glyph, and cells sort by GlyphId alone.
/// </summary>
internal struct GlyphCell : IComparable
{
    /// <summary>
    /// The glyph id in the font, which TryMapGlyphs writes into its output array.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int GlyphId;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Cluster;

    /// <summary>
    /// SplitByGlyphs reads this value as the character code of a glyph.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Flags;

    public bool IsEmpty()
    {
        return GlyphId == Cluster && Cluster == Flags && Flags == 0;
    }

    public int CompareTo(object obj)
    {
        // The argument must be a boxed GlyphCell, since the unboxing cast fails for anything else.
        // The difference of the two ids gives the sign of the comparison: 7 against 3 gives 4.
        GlyphCell foreign = (GlyphCell)obj;
        return GlyphId - foreign.GlyphId;
    }
}

/// <summary>
/// Property bag describing a built-in CJK font, with every entry filled in the constructor. The
/// style name, a base width value and a cursor come from the font's container, while the font
/// information and the system entry come from helpers.
/// </summary>
sealed internal class FontSubstitutions : PropertyBag3
{
    public FontSubstitutions(FontFamilyKind typeName, FontStyle2 encoding, FontProperties2 font)
    {
        this[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75596960));
        this[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75518352));
        this[StringResolver.Decode(-75528016)] = new PdfName(font.fontStyleName);
        // GetContainer is used as a WidthTable here, and its base value becomes a numeric entry.
        this[StringResolver.Decode(-75518917)] = new NumericValue((font.GetContainer() as WidthTable).GetBaseValue());
        this[StringResolver.Decode(-75685414)] = (PdfObject2)font.GetContainer().CreateCursor();
        // The family kind and style are passed on so that CjkFontMetricsFactory builds the
        // matching font information.
        this[StringResolver.Decode(-75518369)] = CjkFontMetricsFactory.CreateFontInfo(typeName, encoding, font);
        this[StringResolver.Decode(-75518457)] = BuildSystemInfo(typeName);
    }

    private PropertyBag3 BuildSystemInfo(FontFamilyKind typeName)
    {
        PropertyBag3 cidSelfStream = new PropertyBag3();

        // Every system entry starts with the same fixed text entry; the switch then adds one text
        // entry and one number, and each pair of related family kinds shares the same values.
        cidSelfStream[StringResolver.Decode(-75518421)] = new TextValue(StringResolver.Decode(-75517990));
        {
            switch (typeName)
            {
                case FontFamilyKind.HanyangSystemsGothicMedium:
                case FontFamilyKind.HanyangSystemsShinMyeongJoMedium:
                    cidSelfStream[StringResolver.Decode(-75518406)] = new TextValue(StringResolver.Decode(-75596929));
                    cidSelfStream[StringResolver.Decode(-75518411)] = new NumericValue(1);
                    break;

                case FontFamilyKind.HeiseiKakuGothicW5:
                case FontFamilyKind.HeiseiMinchoW3:
                    cidSelfStream[StringResolver.Decode(-75518406)] = new TextValue(StringResolver.Decode(-75518901));
                    cidSelfStream[StringResolver.Decode(-75518411)] = new NumericValue(2);
                    break;

                case FontFamilyKind.MonotypeHeiMedium:
                case FontFamilyKind.MonotypeSungLight:
                    cidSelfStream[StringResolver.Decode(-75518406)] = new TextValue(StringResolver.Decode(-75597048));
                    cidSelfStream[StringResolver.Decode(-75518411)] = new NumericValue(0);
                    break;

                case FontFamilyKind.SinoTypeSongLight:
                    cidSelfStream[StringResolver.Decode(-75518406)] = new TextValue(StringResolver.Decode(-75597049));
                    cidSelfStream[StringResolver.Decode(-75518411)] = new NumericValue(2);
                    break;

                // Any other family kind is rejected with an ArgumentException whose message ends
                // with the kind's name.
                default:
                    throw new ArgumentException(
                        StringResolver.Decode(-75597027) + typeName,
                        StringResolver.Decode(-75596995));
            }
        }

        return cidSelfStream;
    }
}
