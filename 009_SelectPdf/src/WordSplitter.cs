/*
 * Splits a glyph run into words and measures their widths. A glyph counts as a separator when its
 * id is 3 or its code point is 32. ReadWord pulls one word at a time from a stored position, while
 * SplitIntoWords splits a given list all at once. The Measure methods sum glyph scores and scale
 * them by the font container's scale times 0.001. They then add letter spacing for each gap and
 * word spacing for each space, both taken from the paragraph.
 */
using System;
using System.Collections.Generic;

internal sealed class WordSplitter
{
    internal GlyphRun source;

    /// <summary>
    /// Index of the next glyph that ReadWord examines, advanced by each call.
    /// </summary>
    internal int position;

    internal WordSplitter(GlyphRun charHolder)
    {
        this.source = charHolder;
    }

    internal Glyph[] ReadWord(out string word)
    {
        System.Text.StringBuilder bypes = new System.Text.StringBuilder();
        List<Glyph> tresult = new List<Glyph>();
        int tcount = this.position;
        for (; tcount < this.source.GetGlyphs().Count; tcount++)
        {
            Glyph ted = this.source.GetGlyphs()[tcount];
            // Marked glyphs stay in the word even when their id or code point would make them
            // separators.
            if (ted.GetId() != 3 && ted.GetCodePoint() != 32 || ted.isMarked)
            {
                tresult.Add(ted);
                if (ted.GetChars() != null)
                {
                    foreach (char ch in ted.GetChars())
                    {
                        bypes.Append(ch);
                    }
                }
            }
            else
            {
                // A separator met before any word glyph is returned alone, so each separator comes
                // back as its own one-glyph word.
                if (tresult.Count == 0)
                {
                    tresult.Add(ted);
                    if (ted.GetChars() != null)
                    {
                        foreach (char ch in ted.GetChars())
                        {
                            bypes.Append(ch);
                        }
                    }
                }

                // For glyphs a, b, space, c, d read from position 0, the first call returns "ab"
                // and stops at 2, the next returns " " and moves to 3, and the third returns "cd"
                // and ends at 5.
                if (tcount == this.position)
                {
                    this.position++;
                }
                else
                {
                    this.position = tcount;
                }

                break;
            }
        }

        // Reaching the end leaves the position at the glyph count, so later calls return an empty
        // array and an empty word.
        if (tcount == this.source.GetGlyphs().Count)
        {
            this.position = tcount;
        }

        word = bypes.ToString();
        return tresult.ToArray();
    }

    internal Glyph[][] SplitIntoWords(List<Glyph> indexes)
    {
        List<Glyph[]> tWords = new List<Glyph[]>();
        List<Glyph> word = new List<Glyph>();
        for (int i = 0; i < indexes.Count; i++)
        {
            Glyph charindex = indexes[i];
            // Leading and repeated separators are dropped: a, b, space, space, c gives [a, b] and
            // [c].
            if (charindex.GetId() != 3 && charindex.GetCodePoint() != 32)
            {
                word.Add(charindex);
            }
            else if (word.Count > 0)
            {
                // A pending word of exactly one glyph whose id is 32 is not closed here, so the
                // glyphs after the separator join it.
                if (word.Count == 1 && word[0].GetId() == 32)
                {
                    continue;
                }

                tWords.Add(word.ToArray());
                word = new List<Glyph>();
            }
        }

        if (word.Count > 0)
        {
            tWords.Add(word.ToArray());
        }

        return tWords.ToArray();
    }

    internal float MeasureRun(Glyph[] txts, PdfFont2 pape, Paragraph2 tli)
    {
        float tresult = 0f;
        foreach (Glyph gpfi in txts)
        {
            tresult += gpfi.GetScore();
        }

        // Scores are summed first and scaled once: scores 500 and 500 at fontSize 10 give 10, and
        // a letter spacing of 1 then adds 1 for the single gap.
        float fscale = pape.GetContainer().GetScale(tli);
        tresult *= 0.001f * fscale;
        tresult = this.ApplySpacing(txts, tli, tresult);
        return tresult;
    }

    internal float MeasureRunWithText(Glyph[] txts, PdfFont2 pape, Paragraph2 tli, string subString, out float prefixWidth, out float afterfixWidth)
    {
        float ttransw = 0f;
        prefixWidth = 0f;
        afterfixWidth = 0f;
        foreach (Glyph gpfi in txts)
        {
            ttransw += gpfi.GetScore();
        }

        float fscale = pape.GetContainer().GetScale(tli);
        ttransw *= 0.001f * fscale;
        if (subString != null)
        {
            // When a substring is given, the width is returned unchanged and the spacing is
            // reported separately through the out values.
            ttransw = this.ApplyTextSpacing(txts, tli, ttransw, subString, out prefixWidth, out afterfixWidth);
        }
        else
        {
            ttransw = this.ApplySpacing(txts, tli, ttransw);
        }

        return ttransw;
    }

    internal float MeasureSingle(Glyph ti, PdfFont2 pape, Paragraph2 tli)
    {
        float tresult = ti.GetScore();
        float fscale = pape.GetContainer().GetScale(tli);
        tresult *= 0.001f * fscale;
        tresult = this.ApplySpacing(new Glyph[] { ti }, tli, tresult);
        return tresult;
    }

    protected float ApplyTextSpacing(Glyph[] glyphs, Paragraph2 tli, float width, string subString, out float prefixWidth, out float afterfixWidth)
    {
        float tresult = width;
        prefixWidth = 0f;
        afterfixWidth = 0f;
        if (tli != null && width > 0f)
        {
            // Letter spacing counts the gaps between characters of the substring rather than
            // glyphs: "abc" with a width spacing of 0.5 gives 1.
            if (tli.GetWidth() != 0f && subString != null)
            {
                afterfixWidth += (subString.Length - 1) * tli.GetWidth();
            }

            if (tli.GetHeight() != 0f && subString != null)
            {
                // Word spacing is charged once for each character of subString found in
                // TextScanner.WhitespaceChars.
                int spacecount = TextScanner.CountChars(subString, TextScanner.WhitespaceChars);
                prefixWidth += spacecount * tli.GetHeight();
            }
        }

        return tresult;
    }

    protected float ApplySpacing(Glyph[] glyphs, Paragraph2 tli, float width)
    {
        float tresult = width;
        if (tli != null)
        {
            // A zero or negative width, or no paragraph, gets no spacing, and a single glyph gets
            // no letter spacing because it has no gaps.
            if (width > 0f)
            {
                if (tli.GetWidth() != 0f)
                {
                    tresult += (glyphs.Length - 1) * tli.GetWidth();
                }

                if (tli.GetHeight() != 0f)
                {
                    int tspaceblock = this.CountSpaces(glyphs);
                    tresult += tspaceblock * tli.GetHeight();
                }
            }
        }

        return tresult;
    }

    protected int CountSpaces(Glyph[] glyphs)
    {
        int tspacecount = 0;
        foreach (Glyph gpfi in glyphs)
        {
            // Only code point 32 counts here, so a glyph with id 3 and a different code point
            // splits words but gets no word spacing.
            if (gpfi.GetCodePoint() == 32)
            {
                tspacecount++;
            }
        }

        return tspacecount;
    }

    internal GlyphRun TrimEnd(GlyphRun ch)
    {
        var tlist = ch.GetGlyphs();
        // Stops at the last glyph that is not a separator. The result is a new run over the whole
        // remaining list from offset 0, so an empty list or one of only separators gives an empty
        // run.
        for (int p = ch.GetGlyphs().Count - 1; p >= 0; p--)
        {
            if (ch.GetGlyphs()[p].GetId() != 3 && ch.GetGlyphs()[p].GetCodePoint() != 32)
            {
                break;
            }
            else
            {
                tlist.RemoveAt(tlist.Count - 1);
            }
        }

        return new GlyphRun(tlist, 0, tlist.Count);
    }

    internal GlyphRun TrimStart(GlyphRun ch)
    {
        var tlist = ch.GetGlyphs();
        while (tlist.Count > 0)
        {
            if (tlist[0].GetId() != 3 && tlist[0].GetCodePoint() != 32)
            {
                break;
            }
            else
            {
                tlist.RemoveAt(0);
            }
        }

        return new GlyphRun(tlist, 0, tlist.Count);
    }
}
