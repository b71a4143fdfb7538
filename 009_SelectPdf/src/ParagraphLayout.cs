/*
 * Breaks text into measured lines that fit a box and returns them as a TextLayout3 with its
 * overall size, its line items, the line height and any text that did not fit. Each public call
 * runs Initialize, BuildLayout and Reset in that order, so the instance fields hold state for one
 * call only and one instance must not run two layouts at once. BuildLayout takes the source one
 * hard line at a time and lays each out with LayoutLine (string measuring) or
 * LayoutLineWithScripts (glyph runs). AppendLines then trims and stacks the wrapped lines until
 * the height limit is reached. The characters used are read off the shared scanner, so the rest
 * can be returned as leftover text.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;

// Provide support for handling text spanning multiple lines using text wrapping algorithm
internal sealed class ParagraphLayout
{
    private string text;
    private MeasuredText font;
    private Paragraph2 options;
    private SizeF layoutSize;
    private RectangleF layoutBounds;
    /// <summary>
    /// Bottom coordinate the layout may not pass; zero or less means only the box height limits the
    /// lines.
    /// </summary>
    private float bottomLimit;
    /// <summary>
    /// Scanner over the whole input; BuildLayout only peeks at lines and advances it after they are
    /// placed, so what stays unread becomes the leftover text.
    /// </summary>
    private TextScanner reader;
    /// <summary>
    /// Set when a line contained the marker string and it was replaced; AppendLines reads it once
    /// to correct its character count, then clears it.
    /// </summary>
    private bool hasMarker;
    /// <summary>
    /// Number of marker occurrences in the most recent line that had any; AppendLines subtracts
    /// three characters per occurrence.
    /// </summary>
    private int markerCount;

    /// <summary>
    /// Entry point with a full rectangle; offset becomes the bottom limit checked in AppendLines.
    /// </summary>
    internal TextLayout3 LayoutText(string text, MeasuredText font, Paragraph2 options, RectangleF bounds, float offset)
    {
        this.Initialize(text, font, options, bounds, offset);
        var result = this.BuildLayout();
        this.Reset();
        return result;
    }

    /// <summary>
    /// Lays out in a size with its origin at (0,0) and no bottom limit.
    /// </summary>
    public TextLayout3 LayoutTextInSize(string text, MeasuredText font, Paragraph2 options, SizeF bounds)
    {
        this.Initialize(text, font, options, bounds);
        var result = this.BuildLayout();
        this.Reset();
        return result;
    }

    private void Initialize(string text, MeasuredText font, Paragraph2 options, RectangleF bounds, float offset)
    {
        if (text == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625942));
        if (font == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625951));

        this.text = text;
        this.font = font;
        this.options = options;
        this.layoutSize = bounds.Size;
        this.layoutBounds = bounds;
        this.bottomLimit = offset;
        this.reader = new TextScanner(text);
    }

    private void Initialize(string text, MeasuredText font, Paragraph2 options, SizeF bounds)
    {
        this.Initialize(text, font, options, new RectangleF(PointF.Empty, bounds), 0f);
    }

    /// <summary>
    /// Lays out one source line per pass, with the first-line indent only on the first source line.
    /// The loop stops when a line no longer fits, when a line produces leftover text, or when
    /// PeekLine returns null.
    /// </summary>
    private TextLayout3 BuildLayout()
    {
        var result = new TextLayout3();
        var partial = new TextLayout3();
        ScriptKind[] fontSymbols;
        var wrappedText = new List<ElementDescriptor>();

        var line = this.reader.PeekLine();
        float offset = this.GetIndent(true);
        while (line != null)
        {
            // Glyph-based layout is used only when options ask for it (GetBold), the font is a
            // PdfFont2 whose program is a PdfFontEmbedder, and its glyph map's zrk() is true.
            // Otherwise plain string measuring is used.
            if (this.options != null && this.options.GetBold() && this.font is PdfFont2 && (this.font as PdfFont2).GetFontProgram() is PdfFontEmbedder && (this.font as PdfFont2).GetGlyphMap().zrk())
            {
                var pdfFont = this.font as PdfFont2;
                var dict = new Dictionary<ScriptKind, int>();
                var renderer = new BlockTable();
                for (int i = 0; i < line.Length; i++)
                {
                    // Collects the distinct ScriptKind values of the line's characters, skipping
                    // characters that map to the default kind.
                    var symbol = renderer.IsFormatCharacter(line[i]);
                    if (symbol == default(ScriptKind))
                        continue;
                    if (dict.ContainsKey(symbol))
                        dict[symbol] = dict[symbol] + 1;
                    else
                        dict.Add(symbol, 1);
                }
                fontSymbols = new ScriptKind[dict.Count];
                dict.Keys.CopyTo(fontSymbols, 0);
                var containsUnicode = false;
                foreach (ScriptKind symbol in fontSymbols)
                {
                    // One script that the glyph map lists in zqb is enough to switch this line to
                    // glyph-run layout.
                    if (pdfFont.GetGlyphMap().zqb.Contains(symbol))
                    {
                        containsUnicode = true;
                        break;
                    }
                }
                if (containsUnicode)
                    partial = this.LayoutLineWithScripts(line, offset, fontSymbols);
                else
                    partial = this.LayoutLine(line, offset);
            }
            else
                partial = this.LayoutLine(line, offset);

            if (!partial.IsEmpty())
            {
                var lineNum = 0;
                // When not every wrapped line fits, only the characters of the lines that were
                // accepted are consumed, so FinishLayout returns the rest of this line and all
                // later lines as leftover text.
                if (!this.AppendLines(result, partial, wrappedText, out lineNum))
                {
                    this.reader.ReadChars(lineNum);
                    break;
                }
            }

            // Leftover text set by the word-only wrap ends the paragraph here, before the reader
            // moves to the next line.
            if (partial.GetText() != null && partial.GetText().Length > 0)
                break;

            this.reader.ReadLine();
            line = this.reader.PeekLine();
            offset = this.GetIndent(false);
        }

        this.FinishLayout(result, wrappedText);
        return result;
    }

    /// <summary>
    /// Appends the wrapped lines of one source line to the running result while the stacked height
    /// stays within the limit. It returns false as soon as a line does not fit or is clipped.
    /// charIndex reports how many source characters the accepted lines cover, counted before
    /// trimming.
    /// </summary>
    private bool AppendLines(TextLayout3 source, TextLayout3 partial, List<ElementDescriptor> wrappedText, out int charIndex)
    {
        if (source == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625924));
        if (partial == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625525));
        if (wrappedText == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625530));

        var result = true;

        // When GetVisible is false, lines are accepted even past the height limit, and the first
        // line that reaches the limit is clipped and ends the layout.
        var containsTypographicOptions = this.options != null && !this.options.GetVisible();
        float height, maxHeight;
        height = source.GetSize().Height;
        maxHeight = this.layoutSize.Height;
        // If the box reaches past the bottom limit, the usable height becomes the distance between
        // the box top and the limit. For example, Y 700, height 200 and limit 800 give 900 > 800,
        // so maxHeight = |700 − 800| = 100.
        if (this.bottomLimit > 0 && maxHeight + this.layoutBounds.Y > this.bottomLimit)
        {
            maxHeight = this.layoutBounds.Y - this.bottomLimit;
            // Takes the absolute value, so the distance stays positive whichever side of the limit
            // Y lies on.
            maxHeight = Math.Max(maxHeight, -maxHeight);
        }

        charIndex = 0;
        if (partial.GetItems() != null)
        {
            for (int i = 0; i < partial.GetItems().Length; i++)
            {
                // Every item adds one line height (partial.GetScale), not its own measured height.
                var h = height + partial.GetScale();
                if (h <= maxHeight || maxHeight <= 0 || containsTypographicOptions)
                {
                    var wholeLine = partial.GetItems()[i];

                    if (!this.hasMarker)
                        charIndex += wholeLine.GetLabel().Length;
                    else
                    {
                        // A line with markers counts its label length minus three per marker, so
                        // the reader advances by the number of source characters and not by the
                        // length after replacement.
                        var sum = this.markerCount * 3;
                        charIndex += wholeLine.GetLabel().Length - sum;
                        this.hasMarker = false;
                    }

                    // Only the first line of the whole layout (empty list) gets the first-line
                    // indent added back when TrimLine re-measures.
                    wholeLine = this.TrimLine(wholeLine, wrappedText.Count == 0);
                    wrappedText.Add(wholeLine);

                    var size = source.GetSize();
                    size.Width = Math.Max(size.Width, wholeLine.GetScale());
                    source.Size = size;

                    // Clipping case: with height 90, line height 15 and maxHeight 100, h is 105.
                    // Without GetWrapped, height grows only by 15 − 5 = 10 to reach 100; with
                    // GetWrapped it takes the full 105.
                    if (h >= maxHeight && maxHeight > 0 && containsTypographicOptions)
                    {
                        if (this.options == null || !this.options.GetWrapped())
                        {
                            var offset = h - maxHeight;
                            var newAscender = partial.GetScale() - offset;
                            height += newAscender;
                        }
                        else
                            height = h;

                        result = false;
                        break;
                    }
                    height = h;
                }
                else
                {
                    result = false;
                    break;
                }
            }
        }

        // Writes the height back only if it changed, because AddLine already sized partial and not
        // source.
        if (height != source.GetSize().Height)
        {
            var size = source.GetSize();
            size.Height = height;
            source.Size = size;
        }

        return result;
    }

    /// <summary>
    /// Moves the accepted lines into the result and stores the line height. Any unread input
    /// becomes the result text, which callers can lay out in the next box.
    /// </summary>
    private void FinishLayout(TextLayout3 source, List<ElementDescriptor> wrappedText)
    {
        if (source == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625507));

        if (wrappedText == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625496));

        source.zip = wrappedText.ToArray();
        source.Scale = this.GetLineHeight();

        if (!this.reader.IsEnd())
            source.Text = this.reader.ReadRemaining();

        wrappedText.Clear();
    }

    /// <summary>
    /// Drops per-call references and closes the scanner; a new Initialize is needed before the next
    /// BuildLayout.
    /// </summary>
    private void Reset()
    {
        this.font = null;
        this.options = null;

        this.reader.Close();
        this.reader = null;

        this.text = null;
    }

    /// <summary>
    /// Line height is the font height plus the extra spacing from options.GetOpacity(); for example
    /// 12 plus 2 gives 14.
    /// </summary>
    private float GetLineHeight()
    {
        float result = this.font.MeasureHeight();

        if (this.options != null)
        {
            if (this.options.GetOpacity() != 0)
                result = this.options.GetOpacity() + this.font.MeasureHeight();
        }

        return result;
    }

    /// <summary>
    /// Wraps one source line using glyph runs from the font, so widths include shaping and
    /// per-glyph spacing. It falls back to WrapByWidth when the font returns no glyphs.
    /// </summary>
    private TextLayout3 LayoutLineWithScripts(string text, float offset, ScriptKind[] fontSymbols)
    {
        if (text == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625497));

        var cs = new TextLayout3();

        if (text.Contains(StringResolver.Decode(-75518682)))
        {
            //Calculate number of occurrences
            this.markerCount = 0;
            // Counts non-overlapping occurrences by jumping past each match.
            int x = 0;
            string key = StringResolver.Decode(-75518682);
            while ((x = text.IndexOf(key, x)) != -1)
            {
                x += key.Length;
                markerCount++;
            }

            text = text.Replace(StringResolver.Decode(-75518682), StringResolver.Decode(-75625486));

            hasMarker = true;

        }

        cs.Scale = this.GetLineHeight();
        var wrappedLines = new List<ElementDescriptor>();

        var maxWidth = this.layoutSize.Width;
        var totalWidth = this.MeasureGlyphs(text, out GlyphRun newFontSymbols, fontSymbols) + offset;
        var wrappingType = LineBreakFlags.FirstParagraphLine;
        // Both widths are rounded to two decimals before comparing, so 100.004 against 100.00
        // counts as fitting. A width of zero or less disables wrapping.
        if (maxWidth <= 0 || Math.Round(totalWidth, 2) <= Math.Round(maxWidth, 2))
            this.AddLine(cs, wrappedLines, text, totalWidth, LineBreakFlags.NewLineBreak | wrappingType, newFontSymbols);
        else if (newFontSymbols != null)
        {
            var glyphLine = new List<Glyph>();
            // The splitter walks glyph words while the scanner walks the same words in the source
            // text. Both must stay in step, so every rewind of one is matched by the other.
            var splitter = new WordSplitter(newFontSymbols);
            string word;
            var glyph = splitter.ReadWord(out word);
            var scanner = new TextScanner(text);
            var sourceWord = scanner.PeekWord();
            var currentLineWidth = offset;
            var prevText = new StringBuilder();
            var sourceText = new StringBuilder();
            float sizeFm = 0;
            float wordSpacing = 0;
            float totalSpacings = 0;
            int lastLineIndex = 0;
            var spotReached = false;
            var wideCharFailedNLineFinish = false;
            while (glyph.Length != 0)
            {
                // Measure the string portion
                sizeFm = splitter.MeasureRunWithText(glyph, this.font as PdfFont2, this.options, prevText.ToString() + word, out wordSpacing, out totalSpacings);

                if (currentLineWidth + sizeFm + wordSpacing + totalSpacings > maxWidth)
                {
                    // A word that overflows an empty line has to be split glyph by glyph. When the
                    // line already holds text, the word moves to the next line instead.
                    if (sourceWord.Length > 0 && sourceText.Length == 0)
                    {
                        // A one-character word cannot be split; it is appended and the loop ends.
                        if (sourceWord.Length == 1)
                        {
                            sourceText.Append(sourceWord);
                            break;
                        }

                        int glyphLkpIdx = 0;
                        scanner.SetPosition(lastLineIndex);
                        var chr = scanner.PeekChar();
                        sourceWord = chr.ToString();

                        foreach (var current in glyph)
                        {
                            var sizeFc = 0f;

                            var c = splitter.MeasureSingle(current, this.font as PdfFont2, this.options);

                            // Extra character width from options is charged once per source
                            // character of the glyph, so a glyph built from two characters with
                            // width 1.5 adds 3.
                            if (this.options != null && this.options.GetWidth() != 0)
                            {
                                if (current.GetChars() != null && current.GetChars().Length > 0)
                                {
                                    foreach (var letter in current.GetChars())
                                        sizeFc = sizeFc + this.options.GetWidth();
                                }
                                else
                                    sizeFc = sizeFc + this.options.GetWidth();
                            }

                            var shortSlackLine = currentLineWidth + wordSpacing + totalSpacings + sizeFc + c;
                            // When the next glyph would overflow, the splitter is moved back to
                            // just after the glyphs that fit (start of word plus glyphLkpIdx), so
                            // the rest of the word starts the next line.
                            if (shortSlackLine > maxWidth)
                            {
                                // Special case: the scanner is past the line start and nothing was
                                // placed yet. The glyph is still taken, one glyph forward, so the
                                // layout moves on by at least one glyph.
                                if (sourceWord.Length == 1 && scanner.GetPosition() != 0 && sourceText.Length == 0)
                                {
                                    splitter.position -= glyph.Length;
                                    splitter.position = splitter.position + 1;
                                    scanner.SetPosition(scanner.GetPosition() + 1);
                                    prevText.Append(current.GetChars());
                                    sourceText.Append(sourceWord);
                                    spotReached = true;
                                    break;
                                }

                                splitter.position -= glyph.Length;
                                splitter.position = splitter.position + glyphLkpIdx;
                                scanner.SetPosition(lastLineIndex);

                                if (spotReached)
                                    break;

                                wideCharFailedNLineFinish = true;
                                break;
                            }

                            glyphLkpIdx++;
                            currentLineWidth = currentLineWidth + c;
                            totalSpacings = totalSpacings + sizeFc;
                            glyphLine.Add(current);

                            if (current.GetChars() != null)
                                prevText.Append(current.GetChars());

                            sourceText.Append(sourceWord);
                            if (current.GetChars() != null && current.GetChars().Length > 1)
                            {
                                // A glyph standing for several characters moves the scanner over
                                // each of them, which keeps source text and glyphs aligned.
                                for (int stack = 1; stack < current.GetChars().Length; stack++)
                                {
                                    scanner.ReadChar();
                                    chr = scanner.PeekChar();
                                    sourceWord = chr.ToString();
                                    sourceText.Append(sourceWord);
                                }
                            }

                            scanner.ReadChar();
                            chr = scanner.PeekChar();
                            sourceWord = chr.ToString();
                            lastLineIndex = scanner.GetPosition();
                            spotReached = true;
                        }

                        // The glyphs that fit become one line; only the first line emitted keeps
                        // FirstParagraphLine.
                        this.AddLine(cs, wrappedLines, sourceText.ToString(), currentLineWidth + wordSpacing + totalSpacings, LineBreakFlags.LayoutBreak | wrappingType, new GlyphRun(glyphLine));
                        wrappingType = LineBreakFlags.None;

                        glyphLine = new List<Glyph>();
                        currentLineWidth = 0;
                        wordSpacing = 0;
                        totalSpacings = 0;

                        prevText = new StringBuilder();
                        sourceText = new StringBuilder();
                    }
                    else
                    {
                        // Rewinds both walkers to the start of this word so it is read again on a
                        // fresh line.
                        splitter.position -= glyph.Length;
                        scanner.SetPosition(lastLineIndex);
                        this.AddLine(cs, wrappedLines, sourceText.ToString(), currentLineWidth + wordSpacing + totalSpacings, LineBreakFlags.LayoutBreak | wrappingType, new GlyphRun(glyphLine));
                        wrappingType = LineBreakFlags.None;

                        glyphLine = new List<Glyph>();
                        currentLineWidth = 0;
                        wordSpacing = 0;
                        totalSpacings = 0;

                        prevText = new StringBuilder();
                        sourceText = new StringBuilder();
                    }
                }
                else
                {
                    foreach (var wc in glyph)
                        glyphLine.Add(wc);

                    currentLineWidth = currentLineWidth + sizeFm;
                    prevText.Append(word);
                    sourceText.Append(sourceWord);
                }

                word = null;
                sourceWord = null;
                glyph = splitter.ReadWord(out word);

                lastLineIndex = scanner.GetPosition();
                // Moves the scanner in line with the splitter: after a split it reads the partial
                // word and steps back one character. After a failed split at position zero it only
                // peeks. Otherwise it consumes the word and peeks the next.
                if (spotReached)
                {
                    sourceWord = scanner.ReadWord();
                    scanner.SetPosition(scanner.GetPosition() - 1);
                    spotReached = false;
                }
                else if (wideCharFailedNLineFinish && scanner.GetPosition() == 0)
                {
                    sourceWord = scanner.PeekWord();
                    wideCharFailedNLineFinish = false;
                }
                else
                {
                    scanner.ReadWord();
                    sourceWord = scanner.PeekWord();
                }
            }

            // Whatever remains becomes the last line of the paragraph.
            if (glyphLine.Count > 0)
            {
                this.AddLine(cs, wrappedLines, sourceText.ToString(), currentLineWidth + wordSpacing + totalSpacings, LineBreakFlags.NewLineBreak | LineBreakFlags.LastParagraphLine, new GlyphRun(glyphLine));
            }
        }
        else
            this.WrapByWidth(text, totalWidth, offset, cs, maxWidth, wrappingType, true, wrappedLines);

        cs.zip = wrappedLines.ToArray();
        wrappedLines.Clear();

        return cs;
    }

    /// <summary>
    /// Wraps text by string measuring. The firstLine flag selects the step size: true moves by
    /// words, false moves by single characters. textBuilder holds the accepted line and
    /// stringBuilder holds the candidate that is measured.
    /// </summary>
    private void WrapByWidth(string text, float totalWidth, float offset, TextLayout3 result, float maxWidth, LineBreakFlags wrappingType, bool firstLine, List<ElementDescriptor> wrappedText)
    {
        var textBuilder = new StringBuilder();
        var stringBuilder = new StringBuilder();
        // The incoming totalWidth is replaced by the indent, which is the width of an empty first
        // line.
        totalWidth = offset;
        float totalWithNextChar;
        int j;

        var scanner = new TextScanner(text);
        var line = scanner.PeekWord();
        // A leading token equal to StringResolver.Decode(-75665965), when it is not the whole
        // text, goes into both builders, and the scanner steps one character past it.
        if (line.Length != scanner.GetLength() && line == StringResolver.Decode(-75665965))
        {
            stringBuilder.Append(line);
            textBuilder.Append(line);
            scanner.SetPosition(scanner.GetPosition() + 1);

            line = scanner.PeekWord();
        }

        while (line != null)
        {
            stringBuilder.Append(line);
            totalWithNextChar = this.Measure(stringBuilder.ToString()) + offset;
            // When the candidate is only that token, its width counts as zero, so the token alone
            // never causes a break.
            if (stringBuilder.ToString() == StringResolver.Decode(-75665965))
            {
                stringBuilder.Length = 0;
                totalWithNextChar = 0;
            }

            if (totalWithNextChar > maxWidth)
            {
                var alignment = this.options != null ? this.options.GetSource() : TextAlignment.Left;
                // No wrapping: left-aligned text is filled character by character from the current
                // word until one overflows. Other alignments stop at the last whole word that fit.
                if (this.GetWrapMode() == WrapMode2.None)
                {
                    if (alignment != TextAlignment.Left)
                        break;

                    // Aliases the accepted builder, so the characters appended next go straight
                    // into the line emitted after the loop.
                    stringBuilder = textBuilder;
                    var textInGridBound = line;
                    for (j = 0; j < textInGridBound.Length; j++)
                    {
                        var c = textInGridBound[j];
                        stringBuilder.Append(c);
                        totalWithNextChar = this.Measure(stringBuilder.ToString()) + offset;
                        if (totalWithNextChar > maxWidth)
                        {
                            stringBuilder.Remove(stringBuilder.Length - 1, 1);
                            break;
                        }
                        totalWidth = totalWithNextChar;
                    }

                    break;
                }

                // The candidate is the word alone, so the word by itself is wider than the box.
                if (stringBuilder.Length == line.Length)
                {
                    // Word-only mode never splits a word: the rest of the text from the scanner
                    // position becomes leftover text, which also makes BuildLayout stop.
                    if (this.GetWrapMode() == WrapMode2.WordOnly)
                    {
                        result.Text = text.Substring(scanner.GetPosition());
                        break;
                    }

                    if (stringBuilder.Length == 1)
                    {
                        textBuilder.Append(line);
                        break;
                    }

                    // Switches to character steps for this long word.
                    firstLine = false;
                    stringBuilder.Length = 0;
                    var ch = scanner.PeekChar();
                    line = ch.ToString();
                }
                else if (this.GetWrapMode() != WrapMode2.Character || !firstLine)
                {
                    var resultant = textBuilder.ToString();
                    if (resultant != StringResolver.Decode(-75665965))
                        this.AddLine(result, wrappedText, resultant, totalWidth, LineBreakFlags.LayoutBreak | wrappingType, null);

                    stringBuilder.Length = 0;
                    textBuilder.Length = 0;
                    totalWidth = 0;
                    // The indent applies only to the first emitted line.
                    offset = 0;
                    totalWithNextChar = 0;
                    wrappingType = LineBreakFlags.None;
                    // After character steps, stepping goes back to words from the current
                    // position. In word mode the word that overflowed is measured again on the new
                    // line.
                    line = firstLine ? line : scanner.PeekWord();
                    firstLine = true;
                }
                else
                {
                    // Character wrap mode: the overflowing word is split, starting again from the
                    // accepted text one character at a time.
                    firstLine = false;
                    stringBuilder.Length = 0;
                    stringBuilder.Append(textBuilder.ToString());
                    var ch = scanner.PeekChar();
                    line = ch.ToString();
                }
            }
            else
            {
                textBuilder.Append(line);

                // totalWidth always holds the width of the accepted text, which is passed to
                // AddLine.
                totalWidth = totalWithNextChar;
                if (firstLine)
                {
                    scanner.ReadWord();
                    line = scanner.PeekWord();
                }
                else
                {
                    scanner.ReadChar();
                    var ch = scanner.PeekChar();
                    line = ch.ToString();
                }
            }
        }

        if (textBuilder.Length > 0)
            this.AddLine(result, wrappedText, textBuilder.ToString(), totalWidth, LineBreakFlags.NewLineBreak | LineBreakFlags.LastParagraphLine, null);

        scanner.Close();
    }

    /// <summary>
    /// Lays out one source line with string measuring only; a line that fits, or a width of zero or
    /// less, gives a single line.
    /// </summary>
    private TextLayout3 LayoutLine(string text, float offset)
    {
        if (text == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625591));

        var cs = new TextLayout3();
        var wrappedText = new List<ElementDescriptor>();

        if (text.Contains(StringResolver.Decode(-75518682)))
        {
            //Calculate how many
            this.markerCount = 0;
            var x = 0;
            string key = StringResolver.Decode(-75518682);
            while ((x = text.IndexOf(key, x)) != -1)
            {
                x += key.Length;
                markerCount++;
            }

            text = text.Replace(StringResolver.Decode(-75518682), StringResolver.Decode(-75625486));

            hasMarker = true;

        }

        cs.Scale = this.GetLineHeight();

        var maxWidth = this.layoutSize.Width;
        var totalWidth = this.Measure(text) + offset;
        var wrappingType = LineBreakFlags.FirstParagraphLine;
        var firstLine = true;

        if (maxWidth <= 0 || Math.Round(totalWidth, 2) <= Math.Round(maxWidth, 2))
            this.AddLine(cs, wrappedText, text, totalWidth, LineBreakFlags.NewLineBreak | wrappingType, null);
        else
            this.WrapByWidth(text, totalWidth, offset, cs, maxWidth, wrappingType, firstLine, wrappedText);

        cs.zip = wrappedText.ToArray();
        wrappedText.Clear();

        return cs;
    }

    /// <summary>
    /// Appends one line item and grows the result: height by one line height, width to the widest
    /// line so far.
    /// </summary>
    private void AddLine(TextLayout3 textResult, List<ElementDescriptor> wrappedText, string lineText, float lineWidth, LineBreakFlags wrappingType, GlyphRun lineGlyphs)
    {
        if (textResult == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625596));

        if (wrappedText == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625581));

        if (lineText == null)
            throw new ArgumentNullException(StringResolver.Decode(-75625554));

        var line = new ElementDescriptor();
        if (lineGlyphs != null)
            line.achi = new GlyphRun(lineGlyphs.GetGlyphs());
        line.SetLabel(lineText);
        line.SetScale(lineWidth);
        line.SetAnchor(wrappingType);

        wrappedText.Add(line);

        var size = textResult.GetSize();
        size.Height += this.GetLineHeight();
        size.Width = Math.Max(size.Width, lineWidth);
        textResult.Size = size;
    }

    /// <summary>
    /// Trims whitespace around a wrapped line and measures it again only if its text changed.
    /// </summary>
    private ElementDescriptor TrimLine(ElementDescriptor line, bool first)
    {
        var lineText = line.GetLabel();

        var lineWidth = line.GetScale();

        // Trim leading space (after a line break)
        var trimHandler = (line.GetAnchor() & LineBreakFlags.FirstParagraphLine) == 0;
        var typographicOptionsOff = this.options == null || !this.options.GetEnabled();
        // With typographic options off (null or GetEnabled false) leading whitespace is trimmed
        // first and trailing second; with them on, the two sides are swapped.
        var isFirst = typographicOptionsOff;
        char[] chrs = TextScanner.WhitespaceChars;
        var buffer = new WordSplitter();
        if (trimHandler)
        {
            lineText = isFirst ? lineText.TrimStart(chrs) : lineText.TrimEnd(chrs);

            if (line.achi != null)
                line.achi = isFirst ? buffer.TrimStart(line.achi) : buffer.TrimEnd(line.achi);
        }

        // Trim the end of the line
        if (this.options == null || !this.options.GetLocked())
        {
            // A first paragraph line that matches MatchesPattern becomes a single space, or empty
            // text when the font is underlined.
            if ((line.GetAnchor() & LineBreakFlags.FirstParagraphLine) > 0 && TextScanner.MatchesPattern(lineText))
            {
                lineText = new string(' ', 1);
                if (this.font.IsUnderlined())
                    lineText = string.Empty;
            }
            else
            {
                lineText = isFirst ? lineText.TrimEnd(chrs) : lineText.TrimStart(chrs);

                if (line.achi != null)
                    line.achi = isFirst ? buffer.TrimEnd(line.achi) : buffer.TrimStart(line.achi);
            }
        }

        if (lineText.Length != line.GetLabel().Length)
        {
            if (line.achi != null)
            {
                float sizeChars;
                float sizeSpacing;

                // Glyph lines are measured again from their trimmed glyphs, with character and
                // word spacing added.
                lineWidth = buffer.MeasureRunWithText(line.achi.GetGlyphs().ToArray(), this.font as PdfFont2, this.options, lineText, out sizeChars, out sizeSpacing);
                lineWidth = lineWidth + sizeChars;
                lineWidth = lineWidth + sizeSpacing;
            }
            else
                lineWidth = this.Measure(lineText);

            // Add the first line indent
            if ((line.GetAnchor() & LineBreakFlags.FirstParagraphLine) > 0)
                lineWidth = lineWidth + this.GetIndent(first);
        }
        line.SetLabel(lineText);
        line.SetScale(lineWidth);

        return line;
    }

    private float Measure(string text)
    {
        return this.font.MeasureString(text, this.options);
    }

    /// <summary>
    /// Gets glyphs only from a PdfFont2 in Unicode mode; for other fonts glyphs stays null and only
    /// the string width is returned.
    /// </summary>
    private float MeasureGlyphs(string text, out GlyphRun glyphs, ScriptKind[] fontSymbols)
    {
        PdfFont2 pdfFont;
        glyphs = null;
        float result = 0;
        if (this.font is PdfFont2)
        {
            pdfFont = this.font as PdfFont2;
            if (pdfFont.IsUnicodeMode())
                result = pdfFont.LayoutText(text, this.options, out glyphs, fontSymbols);
            else
                result = this.font.MeasureString(text, this.options);
        }
        else
            result = this.font.MeasureString(text, this.options);

        return result;
    }

    /// <summary>
    /// First-line indent comes from GetSpacing and later lines use GetMargin. Both are capped at a
    /// positive box width, so an indent of 50 in a box 30 wide gives 30.
    /// </summary>
    private float GetIndent(bool firstLine)
    {
        var result = 0f;
        if (this.options != null)
        {
            result = firstLine ? this.options.GetSpacing() : this.options.GetMargin();
            result = this.layoutSize.Width > 0 ? Math.Min(this.layoutSize.Width, result) : result;
        }
        return result;
    }

    // Returns the wrapping mode defined in the options
    private WrapMode2 GetWrapMode()
    {
        // Without options, text wraps by words.
        if (this.options == null)
            return WrapMode2.Word;
        return this.options.GetUnit();
    }
}
