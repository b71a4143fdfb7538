/// <summary>
/// Turns a string into one or more encoded strings for an embedded font. It either shapes the text
/// into glyph ids through Uniscribe or reorders its characters for bidirectional display and
/// encodes them. WrapLines picks the path: with a source font it calls ShapeText, which runs
/// TryShape (ScriptItemize, ScriptLayout, ScriptShape) and falls back to ApplyBidi plus EncodeText;
/// without one it reorders with ApplyBidi and encodes only when an embedded font exists. When the
/// context's __nae35f01998b58b8ea4c4eaac() value is non-zero, the text is split at whitespace and
/// each word is handled separately. The static measureBitmap and syncRoot are shared by all calls.
/// </summary>
internal sealed class TextShaper
{
    /// <summary>
    /// Held by TryShape around the whole Uniscribe chain, so concurrent callers shape one string at
    /// a time on the shared measureBitmap.
    /// </summary>
    private static object syncRoot = new object();
    /// <summary>
    /// ShapeItems uses this bitmap as the source of a Graphics and device context into which it
    /// selects the font.
    /// </summary>
    private static System.Drawing.Bitmap measureBitmap = new System.Drawing.Bitmap(1, 1);
    public static string[] WrapLines(string text, Font2 font, RenderContext2 context)
    {
        // Null or empty text comes back as a one-element array holding that same value, before the
        // font is checked.
        if (text == null || text.Length == 0)
        {
            return new string[] { text };
        }
        if (font == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        // The font must be a TextMetricsProxy. Its drawing source is used only when it is an
        // EmbeddedFont; otherwise embeddedFont is null and the text is reordered but not encoded.
        EmbeddedFont embeddedFont = (object)((object)font as TextMetricsProxy).GetDrawingSource() as EmbeddedFont;
        // Shaping needs a System.Drawing source font, because ShapeItems builds an HFONT from it.
        bool shape = embeddedFont != null && embeddedFont.GetSourceFont() != null;
        bool rightToLeft = context != null && context.__n90e5446d4a6f826cf2a8cbae();
        string[] lines = null;
        string line = null;
        if (shape)
        {
            if (context == null || context.__nae35f01998b58b8ea4c4eaac() == 0f)
            {
                line = ShapeText(text, embeddedFont, rightToLeft);
            }
            else
            {
                // Split(null) breaks at every whitespace character, so a run of spaces yields
                // empty words, and each of them still gets its own entry.
                string[] words = text.Split((char[])null);
                int count = words.Length;
                if (rightToLeft)
                {
                    // For right-to-left text the word order is reversed before shaping, while the
                    // characters inside each word are left for Uniscribe to order.
                    words = ReorderRuns(words);
                }
                for (int index = 0; index < count; index++)
                {
                    words[index] = ShapeText(words[index], embeddedFont, rightToLeft);
                }
                lines = words;
            }
        }
        else
        {
            // The whole line is reordered first and split afterwards, so the words come out in
            // visual order.
            line = ApplyBidi(text, rightToLeft);
            // Encoding applies only when an embedded font has no source font; with no embedded
            // font at all, the reordered text is returned as is.
            if (embeddedFont != null && embeddedFont.GetSourceFont() == null)
            {
                if (context != null && context.__nae35f01998b58b8ea4c4eaac() != 0f)
                {
                    string[] parts = line.Split((char[])null);
                    int count = parts.Length;
                    for (int index = 0; index < count; index++)
                    {
                        parts[index] = EncodeText(embeddedFont, parts[index]);
                    }
                    line = null;
                    lines = parts;
                }
                else
                {
                    line = EncodeText(embeddedFont, line);
                }
            }
        }
        // Only the single-string branches set line; the split branches leave it null and return
        // their arrays directly.
        if (line != null)
        {
            lines = new string[1];
            lines[0] = line;
        }
        return lines;
    }
    /// <summary>
    /// Reverses the word order for right-to-left display while keeping each run of consecutive
    /// words that StartsWithSingleByte accepts in its original order. State 0 copies a non-matching
    /// word to the next slot from the end. State 1 counts a matching run, and when the run ends
    /// CopyRun writes it as a block. Example: ["A","B","א","C"] gives ["C","א","A","B"].
    /// </summary>
    internal static string[] ReorderRuns(string[] words)
    {
        int index, runLength, target;
        int count = words.Length;
        string word;
        int state;
        string[] result = new string[count];
        state = 0;
        runLength = 0;
        index = 0;
        target = count - 1;
        while (index < count)
        {
            switch (state)
            {
                case 0:
                    {
                        word = words[index];
                        if (StartsWithSingleByte(word))
                        {
                            runLength = 0;
                            state = 1;
                        }
                        else
                        {
                            result[target] = word;
                            index++;
                            target--;
                        }
                    }
                    break;
                case 1:
                    {
                        runLength++;
                        index++;
                        // The run also closes at the end of the array, so a trailing run is still
                        // copied.
                        if (index >= count || !StartsWithSingleByte(words[index]))
                        {
                            CopyRun(words, index - runLength, runLength, result, target);
                            target -= runLength;
                            state = 0;
                        }
                    }
                    break;
                // Unreachable while state only takes the values 0 and 1.
                default:
                    {
                        throw new System.Exception(StringResolver.Decode(-75598509));
                    }
            }
        }
        return result;
    }
    /// <summary>
    /// True when the first char is below 255, that is code points 0–254; an empty word counts as
    /// '\0' and so matches.
    /// </summary>
    private static bool StartsWithSingleByte(string word)
    {
        char first = word.Length > 0 ? word[0] : '\0';
        return first >= '\0' && first < 255;
    }
    /// <summary>
    /// Writes source[start] through source[start + length - 1] into target so that the last one
    /// lands at index end, keeping their order; e.g. start 0, length 2 and end 3 fill indices 2 and
    /// 3.
    /// </summary>
    private static void CopyRun(string[] source, int start, int length, string[] target, int end)
    {
        int offset = 0;
        int position = end - length + 1;
        while (offset < length)
        {
            target[position] = source[offset + start];
            offset++;
            position++;
        }
    }
    /// <summary>
    /// Returns the shaped glyph ids as an encoded string when TryShape succeeds with at least one
    /// glyph. Otherwise it falls back to bidi reordering and character encoding, so a shaping
    /// failure still yields text.
    /// </summary>
    private static string ShapeText(string text, EmbeddedFont font, bool rightToLeft)
    {
        if (text == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        ushort[] glyphs = null;
        bool shaped = TryShape(text, font, rightToLeft, out glyphs);
        string result;
        if (shaped && (glyphs != null && glyphs.Length != 0))
        {
            result = GlyphsToString(font, glyphs);
        }
        else
        {
            result = ApplyBidi(text, rightToLeft);
            result = EncodeText(font, result);
        }
        return result;
    }
    /// <summary>
    /// Both directions return a string of the same length as the input; text without a
    /// right-to-left char comes back unchanged.
    /// </summary>
    private static string ApplyBidi(string text, bool rightToLeft)
    {
        if (text == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        string result = null;
        if (rightToLeft)
        {
            result = ReorderRightToLeft(text);
        }
        else
        {
            result = ReorderLeftToRight(text);
        }
        return result;
    }
    internal static bool TryShape(string text, EmbeddedFont font, bool rightToLeft, out ushort[] glyphs)
    {
        if (text == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        if (font == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        glyphs = null;
        UniscribeNative.ScriptItem[] items = null;
        int itemCount = 0;
        bool success = false;
        // Each step's output feeds the next, and the first failure stops the chain with glyphs
        // left null.
        lock (syncRoot)
        {
            success = Itemize(text, rightToLeft, out items, out itemCount);
            if (success)
            {
                int[] visualToLogical = null, logicalToVisual = null;
                // ScriptLayout turns the per-item embedding levels into visualToLogical, which
                // ShapeItems follows so that the glyphs come out in display order.
                success = LayoutRuns(GetBidiLevels(items, itemCount), itemCount, out visualToLogical, out logicalToVisual);
                if (success)
                {
                    success = ShapeItems(text, items, font.GetSourceFont(), itemCount, visualToLogical, out glyphs);
                }
            }
        }
        return success;
    }
    /// <summary>
    /// Calls ScriptItemize with a growing item buffer. Capacity starts at the text length + 1,
    /// raised to at least 16, and doubles after each 0x8007000E result, the only error that is
    /// retried. It gives up on any other error or after 11 calls. For a 5-char string the tries use
    /// 16, 32, 64, … items.
    /// </summary>
    private static bool Itemize(string text, bool rightToLeft, out UniscribeNative.ScriptItem[] items, out int itemCount)
    {
        if (text == null || text.Length == 0)
        {
            items = null;
            itemCount = 0;
            return false;
        }
        int maxAttempts = 10;
        uint result = 0;
        int attempt = 0;
        int capacity = text.Length + 1;
        itemCount = 0;
        do
        {
            // Fresh control and state structures are made for each attempt; for right-to-left text
            // the low bit of the state's val is set before the call.
            UniscribeNative.cno control = default(UniscribeNative.cno);
            UniscribeNative.cnn state = default(UniscribeNative.cnn);
            capacity = System.Math.Max(16, capacity);
            // ScriptItemize also writes an item after the last one, whose iCharPos marks the text
            // end; ShapeItems reads it as items[itemIndex + 1].
            items = new UniscribeNative.ScriptItem[capacity];
            if (rightToLeft)
            {
                state.val |= 1;
            }
            result = UniscribeNative.ScriptItemize(text, text.Length, capacity, ref control, ref state, items, ref itemCount);
            if (result != 0 && result != 0x8007000E || result != 0 && attempt >= maxAttempts)
            {
                items = null;
                itemCount = 0;
                return false;
            }
            attempt++;
            capacity *= 2;
        }
        while (result != 0);
        return true;
    }
    /// <summary>
    /// Shapes each item's substring in visual order with ScriptShape and concatenates the glyph
    /// ids. The preconditions require items to hold itemCount + 1 entries, because each run ends at
    /// the next item's iCharPos, and visualToLogical to hold one entry per item.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private static bool ShapeItems(string text, UniscribeNative.ScriptItem[] items, System.Drawing.Font font, int itemCount, int[] visualToLogical, out ushort[] glyphs)
    {
        if (text == null || text.Length == 0 || items == null || items.Length < itemCount + 1 || font == null || visualToLogical == null || visualToLogical.Length != itemCount)
        {
            glyphs = null;
            return false;
        }
        uint result;
        int capacity, itemIndex;
        System.Drawing.Graphics graphics;
        System.IntPtr hdc;
        int run;
        string runText;
        int attempt;
        ushort[] runGlyphs;
        // The HFONT, the device context and the previously selected font taken here are all
        // released in the finally block, including when a run fails and returns early.
        System.IntPtr hfont = font.ToHfont();
        graphics = System.Drawing.Graphics.FromImage(measureBitmap);
        hdc = graphics.GetHdc();
        System.Collections.ArrayList allGlyphs;
        int glyphCount;
        System.IntPtr previousFont = GdiNative.SelectObject(hdc, hfont);
        int maxAttempts, nextCharPos;
        ushort[] clusters;
        UniscribeNative.cnk[] attributes;
        // One script cache is shared by every run and freed once at the end.
        System.IntPtr cache = System.IntPtr.Zero;
        maxAttempts = 10;
        allGlyphs = new System.Collections.ArrayList();
        try
        {
            for (run = 0; run < itemCount; run++)
            {
                itemIndex = visualToLogical[run];
                nextCharPos = items[itemIndex + 1].iCharPos;
                // e.g. items starting at 0 and 4 make the first run text.Substring(0, 4).
                runText = text.Substring(items[itemIndex].iCharPos, nextCharPos - items[itemIndex].iCharPos);
                attempt = 0;
                result = 0;
                capacity = 0;
                runGlyphs = null;
                glyphCount = 0;
                do
                {
                    // Glyph capacity grows by 1.5 times the run length on each try, so a 4-char
                    // run tries 6, 12, 18, … slots; integer division makes a 1-char run start at
                    // 1.
                    capacity = capacity + runText.Length * 3 / 2;
                    runGlyphs = new ushort[capacity];
                    clusters = new ushort[capacity];
                    attributes = new UniscribeNative.cnk[capacity];
                    glyphCount = 0;
                    result = UniscribeNative.ScriptShape(hdc, ref cache, runText, runText.Length, capacity, ref items[itemIndex].a, runGlyphs, clusters, attributes, ref glyphCount);
                    if (result == 0x80040200)
                    {
                        // For 0x80040200, the item's analysis value keeps only the bits of 1008 <<
                        // 6 (bits 10–15), and the run is shaped again.
                        items[itemIndex].a.val &= 1008 << 6;
                    }
                    else if (result != 0 && result != 0x8007000E || result != 0 && attempt >= maxAttempts)
                    {
                        glyphs = null;
                        return false;
                    }
                    attempt++;
                }
                while (result != 0);
                if (result == 0)
                {
                    // Only the first glyphCount entries are real glyphs; the rest of the buffer is
                    // spare capacity.
                    AppendGlyphs(allGlyphs, runGlyphs, glyphCount);
                }
            }
        }
        finally
        {
            // The old font is selected back before the HFONT is deleted, because a GDI object must
            // not be deleted while it is selected into a device context.
            GdiNative.SelectObject(hdc, previousFont);
            graphics.ReleaseHdc(hdc);
            graphics.Dispose();
            graphics = null;
            GdiNative.DeleteObject(hfont);
            if (cache != System.IntPtr.Zero)
            {
                UniscribeNative2.ScriptFreeCache(ref cache);
            }
        }
        // The boxed ushorts in the ArrayList are unboxed into a ushort array, still in visual
        // order.
        glyphs = (ushort[])allGlyphs.ToArray(typeof(ushort));
        return true;
    }
    /// <summary>
    /// Succeeds only with at least one item and exactly one level per item; a non-zero ScriptLayout
    /// result nulls both maps.
    /// </summary>
    private static bool LayoutRuns(byte[] levels, int count, out int[] visualToLogical, out int[] logicalToVisual)
    {
        visualToLogical = null;
        logicalToVisual = null;
        bool success = false;
        if (levels != null)
        {
            if (levels.Length == count && count > 0)
            {
                visualToLogical = new int[count];
                logicalToVisual = new int[count];
                success = true;
                if (UniscribeNative.ScriptLayout(count, levels, visualToLogical, logicalToVisual) != 0)
                {
                    success = false;
                    visualToLogical = null;
                    logicalToVisual = null;
                }
            }
        }
        return success;
    }
    /// <summary>
    /// Does nothing when count exceeds the buffer, so that run contributes no glyphs.
    /// </summary>
    private static void AppendGlyphs(System.Collections.ArrayList target, ushort[] glyphs, int count)
    {
        if (target == null || glyphs == null || glyphs.Length < count)
        {
            return;
        }
        for (int index = 0; index < count; index++)
        {
            ushort glyph = glyphs[index];
            target.Add(glyph);
        }
    }
    /// <summary>
    /// Builds one level byte per item from UniscribeNative.Decrypt(items[index].a.s.val, 0, 5).
    /// Returns null when items is null or shorter than count, which makes LayoutRuns fail.
    /// </summary>
    private static byte[] GetBidiLevels(UniscribeNative.ScriptItem[] items, int count)
    {
        byte[] levels = null;
        if (items != null)
        {
            if (items.Length >= count)
            {
                levels = new byte[count];
                for (int index = 0; index < count; index++)
                {
                    int level = UniscribeNative.Decrypt(items[index].a.s.val, 0, 5);
                    levels[index] = (byte)level;
                }
            }
        }
        return levels;
    }
    /// <summary>
    /// Marks the glyph ids as used in the font, then carries each id as a char through
    /// GetBigEndianBytes and BytesToLatin1String; e.g. glyph id 0x0102 becomes char U+0102 before
    /// that conversion.
    /// </summary>
    public static string GlyphsToString(EmbeddedFont font, ushort[] glyphs)
    {
        if (font == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        if (glyphs == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        font.UseGlyphs(glyphs);
        char[] chars = new char[glyphs.Length];
        for (int index = 0; index < glyphs.Length; index++)
        {
            chars[index] = (char)glyphs[index];
        }
        return DrawingHelpers.BytesToLatin1String(DrawingHelpers.GetBigEndianBytes(new string(chars), false));
    }
    /// <summary>
    /// Registers the characters with the font before RemoveMatches runs, then maps the remainder
    /// through the font program's qmq and converts it with the same big-endian and Latin-1 step as
    /// GlyphsToString.
    /// </summary>
    private static string EncodeText(EmbeddedFont font, string text)
    {
        if (font == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        if (text == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        string result = text;
        font.UseCharacters(result);
        result = DocumentLayout.RemoveMatches(result);
        result = font.GetFontProgram().qmq(result);
        result = DrawingHelpers.BytesToLatin1String(DrawingHelpers.GetBigEndianBytes(result, false));
        return result;
    }
    /// <summary>
    /// Produces right-to-left visual order by filling result from the last index backwards. Each
    /// char is classified with GetStringTypeExW CT_TYPE2. Right-to-left chars are placed directly,
    /// while left-to-right chars, digits and separators are inserted as a group that keeps its
    /// reading order. Parentheses are mirrored, and neutrals follow the direction of the
    /// surrounding strong chars. Example: "א12" becomes "12א".
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private static string ReorderRightToLeft(string text)
    {
        if (text == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        ushort[] types;
        int scan;
        char[] result;
        int index;
        char current;
        bool rightToLeftRun;
        ushort type;
        bool nextIsRightToLeft;
        int scanEnd;
        string source = text;
        result = source.ToCharArray();
        rightToLeftRun = true;
        nextIsRightToLeft = true;
        types = new ushort[text.Length];
        Kernel32.GetStringTypeExW(0x800, CharTypeFlags.CT_TYPE2, text, text.Length, types);
        int count;
        // position is the next slot to fill from the right; pending counts the inserted chars at
        // and just left of it, which PlaceChar must skip.
        int position = types.Length - 1;
        int pending = 0;
        // Text without a right-to-left char is returned as an unchanged copy.
        if (ContainsRightToLeft(types))
        {
            for (index = 0, count = types.Length; index < count; index++)
            {
                current = source[index];
                type = types[index];
                if (IsLeftToRight(type))
                {
                    InsertChar(result, current, true, ref position, ref pending);
                    rightToLeftRun = false;
                }
                else if (IsRightToLeft(type))
                {
                    PlaceChar(result, current, true, ref position, ref pending);
                    rightToLeftRun = true;
                }
                else if (IsNumberOrSeparator(type) || IsNumberTerminator(type) && IsPrecededByNumber(types, index) && rightToLeftRun)
                {
                    InsertChar(result, current, true, ref position, ref pending);
                }
                else if (IsParenthesis(current))
                {
                    PlaceMirroredBracket(result, current, ref position, ref pending);
                }
                else
                {
                    // Looks ahead for the next strong char, or a digit judged by the current run,
                    // to pick the neutral's direction; if none is found, nextIsRightToLeft keeps
                    // its previous value, initially true.
                    for (scan = index, scanEnd = types.Length; scan < scanEnd; scan++)
                    {
                        if (IsLeftToRight(types[scan]) || !rightToLeftRun && IsEuropeanNumber(types[scan]))
                        {
                            nextIsRightToLeft = false;
                            scan = scanEnd;
                        }
                        else if (IsRightToLeft(types[scan]) || rightToLeftRun && IsEuropeanNumber(types[scan]))
                        {
                            nextIsRightToLeft = true;
                            scan = scanEnd;
                        }
                    }
                    // A neutral joins the inserted group only when both sides are left-to-right;
                    // otherwise it is placed like a right-to-left char.
                    if (!rightToLeftRun && !nextIsRightToLeft)
                    {
                        InsertChar(result, current, true, ref position, ref pending);
                    }
                    else
                    {
                        PlaceChar(result, current, true, ref position, ref pending);
                    }
                }
            }
        }
        return new string(result);
    }
    /// <summary>
    /// Counterpart of ReorderRightToLeft for left-to-right text. Result is filled forwards from
    /// index 0, left-to-right chars are placed directly, and right-to-left chars are inserted so
    /// that each run comes out reversed; e.g. "אב" becomes "בא". Parentheses are not mirrored in
    /// this direction.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private static string ReorderLeftToRight(string text)
    {
        if (text == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        ushort[] types;
        bool leftToRightRun;
        int scan;
        char[] result;
        int index;
        char current;
        int position, pending;
        ushort type;
        bool nextIsLeftToRight;
        int back, scanEnd;
        string source = text;
        result = source.ToCharArray();
        leftToRightRun = true;
        nextIsLeftToRight = true;
        types = new ushort[text.Length];
        Kernel32.GetStringTypeExW(0x800, CharTypeFlags.CT_TYPE2, text, text.Length, types);
        position = 0;
        pending = 0;
        if (ContainsRightToLeft(types))
        {
            {
                index = 0;
                int count = types.Length;
                for (; index < count; index++)
                {
                    current = source[index];
                    type = types[index];
                    if (IsRightToLeft(type))
                    {
                        InsertChar(result, current, false, ref position, ref pending);
                        leftToRightRun = false;
                    }
                    else if (IsLeftToRight(type))
                    {
                        PlaceChar(result, current, false, ref position, ref pending);
                        leftToRightRun = true;
                    }
                    else if (IsNumberOrSeparator(type) || IsNumberTerminator(type) && IsFollowedByNumber(types, index))
                    {
                        if (leftToRightRun)
                        {
                            PlaceChar(result, current, false, ref position, ref pending);
                            leftToRightRun = true;
                        }
                        else
                        {
                            // Inside a right-to-left run a digit is inserted and then moved out of
                            // the group (position++, pending--), so later digits follow it in
                            // reading order: "א12" becomes "12א".
                            InsertChar(result, current, false, ref position, ref pending);
                            position++;
                            pending--;
                            leftToRightRun = false;
                        }
                    }
                    else if (IsWhitespace(type) && IsPrecededByNumber(types, index) && !leftToRightRun)
                    {
                        // A space after a digit in a right-to-left run walks position back over
                        // the preceding digits and grows pending to match, so the space lands
                        // ahead of that number: "א1 " becomes " 1א".
                        for (back = pending + position; IsEuropeanNumber(types[back - 1]); back--)
                        {
                            pending++;
                            position--;
                        }
                        InsertChar(result, current, false, ref position, ref pending);
                        leftToRightRun = false;
                    }
                    else
                    {
                        for (scan = index, scanEnd = types.Length; scan < scanEnd; scan++)
                        {
                            // Only IsStrictRightToLeft counts in this look-ahead, so a char of
                            // type 6 does not end it as it would in the right-to-left pass.
                            if (IsStrictRightToLeft(types[scan]) || !leftToRightRun && IsEuropeanNumber(types[scan]))
                            {
                                nextIsLeftToRight = false;
                                scan = scanEnd;
                            }
                            else if (IsLeftToRight(types[scan]) || leftToRightRun && IsEuropeanNumber(types[scan]))
                            {
                                nextIsLeftToRight = true;
                                scan = scanEnd;
                            }
                        }
                        if (!leftToRightRun && !nextIsLeftToRight)
                        {
                            InsertChar(result, current, false, ref position, ref pending);
                        }
                        else
                        {
                            PlaceChar(result, current, false, ref position, ref pending);
                        }
                    }
                }
            }
        }
        return new string(result);
    }
    /// <summary>
    /// False at the last index; otherwise true only when the next char's type is 3, the value
    /// IsEuropeanNumber tests.
    /// </summary>
    private static bool IsFollowedByNumber(ushort[] types, int index)
    {
        if (types == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        if (index + 1 > types.Length)
        {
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
    /// False at index 0; otherwise checks the type just before index.
    /// </summary>
    private static bool IsPrecededByNumber(ushort[] types, int index)
    {
        if (types == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        if (index - 1 < 0)
        {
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
    /// Jumps over the pending inserted chars, writes value, steps one slot on and clears pending;
    /// e.g. going forwards from position 0 with pending 2, it writes index 2 and leaves position at
    /// 3.
    /// </summary>
    private static void PlaceChar(char[] result, char value, bool backwards, ref int position, ref int pending)
    {
        if (result == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        position = backwards ? position - pending : position + pending;
        pending = 0;
        result[position] = value;
        position = backwards ? position - 1 : position + 1;
    }
    private static bool ContainsRightToLeft(ushort[] types)
    {
        if (types == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        bool found = false;
        for (int index = 0, count = types.Length; index < count; index++)
        {
            if (types[index] == 2 || types[index] == 6)
            {
                found = true;
                break;
            }
        }
        return found;
    }
    /// <summary>
    /// Writes at position without moving it and grows pending. Going backwards, the group already
    /// there shifts one slot left, so the group keeps its reading order; going forwards it shifts
    /// one slot right, so each new char lands in front and the group reverses.
    /// </summary>
    private static void InsertChar(char[] result, char value, bool backwards, ref int position, ref int pending)
    {
        if (result == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        if (backwards)
        {
            for (int shift = pending; shift > 0; shift--)
            {
                result[position - shift] = result[position - shift + 1];
            }
            result[position] = value;
            pending = pending + 1;
        }
        else
        {
            for (int shift = pending; shift > 0; shift--)
            {
                result[shift + position] = result[shift + position - 1];
            }
            result[position] = value;
            pending = pending + 1;
        }
    }
    /// <summary>
    /// Backward-only form of PlaceChar that writes the opposite parenthesis.
    /// </summary>
    private static void PlaceMirroredBracket(char[] result, char value, ref int position, ref int pending)
    {
        if (result == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        position = position - pending;
        pending = 0;
        result[position] = value == '(' ? ')' : '(';
        position = position - 1;
    }
    /// <summary>
    /// These tests match the CT_TYPE2 values that GetStringTypeExW stores in the types array;
    /// ContainsRightToLeft and IsRightToLeft accept the same two values.
    /// </summary>
    private static bool IsLeftToRight(ushort type)
    {
        return type == 1;
    }
    private static bool IsRightToLeft(ushort type)
    {
        return type == 2 || type == 6;
    }
    private static bool IsStrictRightToLeft(ushort type)
    {
        return type == 2;
    }
    private static bool IsNumberOrSeparator(ushort type)
    {
        return type == 3 || type == 4;
    }
    private static bool IsEuropeanNumber(ushort type)
    {
        return type == 3;
    }
    private static bool IsNumberTerminator(ushort type)
    {
        return type == 5;
    }
    private static bool IsWhitespace(ushort type)
    {
        return type == 10;
    }
    private static bool IsParenthesis(char value)
    {
        return value == '(' || value == ')';
    }
}
