/*
 * Prepares one syllable of complex-script glyphs for font substitution. It splits listed code
 * points into two-glyph sequences, finds the syllable's base glyph, tags each glyph with a
 * position number (Subclass) and feature bits (Extra), and sorts by those tags. Later it moves
 * pre-base marks, a leading reph and a pre-base-form glyph into their final places.
 * SubstituteSequence must run before ReorderMarks, because ReorderMarks finds the base through the
 * tags and reads the masks[4] bit that SubstituteSequence sets. ApplyToGlyphRun retags base glyphs
 * through DeterminePosition, and every rule test goes through MatchesAny.
 */
#pragma warning disable 1591

using System;
using System.Collections.Generic;

internal sealed class GlyphSubstituter
{
    /// <summary>
    /// Maps a code point to the pair of code points that replaces it; each pair starts with 6081
    /// and ends with the key itself.
    /// </summary>
    private Dictionary<int, int[]> splitVowels = new Dictionary<int, int[]>();

    internal GlyphSubstituter()
    {
        this.splitVowels.Add(6078, new int[] { 6081, 6078 });
        this.splitVowels.Add(6079, new int[] { 6081, 6079 });
        this.splitVowels.Add(6080, new int[] { 6081, 6080 });
        this.splitVowels.Add(6084, new int[] { 6081, 6084 });
        this.splitVowels.Add(6085, new int[] { 6081, 6085 });
    }

    internal void ApplySubstitutions(PdfFontEmbedder font, GlyphRun run)
    {
        // The run index is saved here and restored after the loop, because DecomposeGlyph sets it.
        int savedIndex = run.GetIndex();
        // Scans from run.GetOffset() up to GetLength(), and negative code points are never looked
        // up.
        for (int i = run.GetOffset(); i < run.GetLength(); i++)
        {
            if (run.GetGlyphs()[i].GetCodePoint() > -1 && this.splitVowels.ContainsKey(run.GetGlyphs()[i].GetCodePoint()))
            {
                this.DecomposeGlyph(run, i, font, this.splitVowels[run.GetGlyphs()[i].GetCodePoint()]);
                // The loop also skips the index right after a glyph that was split.
                i++;
            }
        }

        run.SetIndex(savedIndex);
    }

    internal void ApplyToGlyphRun(PdfFontEmbedder font, GlyphRunList glyphs, ScriptMetrics metrics, IList<ContextRule> belowRules, IList<ContextRule> postRules, IList<ContextRule> preRules)
    {
        // Only when metrics.jjy is 2 are glyphs tagged 4 retagged (to 8, 11, or 4 again) by
        // testing them against the placeholder glyph from LookupGlyph.
        if (metrics.jjy == 2)
        {
            Glyph placeholder = this.LookupGlyph(font, metrics);
            if (placeholder != null)
            {
                for (int i = 0; i < glyphs.GetGlyphs().Count; i++)
                {
                    if (glyphs[i].Subclass() == 4)
                    {
                        Glyph consonant = glyphs[i];
                        glyphs[i].Subclass(this.DeterminePosition(consonant, placeholder, metrics, belowRules, postRules, preRules));
                    }
                }
            }
        }
    }

    /// <summary>
    /// Treats the whole list as one syllable, with start 0 and end Count. It detects a reph, picks
    /// the base according to metrics.jjy, assigns position tags, sorts, and then ORs feature bits
    /// into Extra. basePos stays at end when no base is chosen.
    /// </summary>
    internal void SubstituteSequence(GlyphRunList glyphs, ScriptMetrics metrics, IList<ContextRule> rephRules, IList<ContextRule> prefRules, bool isOldSpec, ScriptKind script)
    {
        int start = 0;
        int end = glyphs.GetGlyphs().Count;
        int basePos = end;
        int cursor = start;
        bool hasReph = false;
        List<Glyph> candidates;
        // A reph candidate needs at least three glyphs and metrics.jjz other than 1. The third
        // glyph must not be a mark class when jka is 0, or must be class 6 when jka is 1; any
        // other jka value skips this test.
        if (metrics.jjz != 1 && glyphs.GetGlyphs().Count >= 3 && (metrics.jka == 0 && !this.IsMarkClass(glyphs[start + 2].Class()) || metrics.jka == 1 && glyphs[start + 2].Class() == 6))
        {
            candidates = new List<Glyph>();
            candidates.Add((Glyph)glyphs[0]);
            candidates.Add((Glyph)glyphs[1]);
            // The third slot is null unless jka is 1, and MatchesAny with count 2 builds a run of
            // only the first two glyphs, so the null is never matched.
            candidates.Add(metrics.jka == 1 ? (Glyph)glyphs[2] : null);
            if (this.MatchesAny(rephRules, candidates, 2) || metrics.jka == 1 && this.MatchesAny(rephRules, candidates, 3))
            {
                // On a match, the cursor passes the two reph glyphs and any mark-class glyphs
                // after them, and the base is provisionally the first glyph.
                cursor += 2;
                for (; cursor < end && (this.IsMarkClass(glyphs[cursor].Class())); cursor++)
                {
                }

                basePos = start;
                hasReph = true;
            }
        }

        // With jka 3, a single leading class-15 glyph counts as a reph on its own.
        if (metrics.jka == 3 && glyphs[start].Class() == 15)
        {
            cursor++;
            for (; cursor < end && (this.IsMarkClass(glyphs[cursor].Class())); cursor++)
            {
            }

            basePos = start;
            hasReph = true;
        }

        // When jjy is 0, the first glyph is the base and every later base-class glyph is tagged 8.
        if (metrics.jjy == 0)
        {
            basePos = start;
            for (int i = basePos + 1; i < end; i++)
            {
                if (this.IsBaseClass(glyphs[i].Class()))
                {
                    glyphs[i].Subclass(8);
                }
            }
        }
        else if (metrics.jjy == 1)
        {
            // When jjy is 1 and there is no reph, the base starts at the cursor. The scan keeps
            // the last base-class glyph but stops early at one that follows a class-6 glyph, and
            // base-class glyphs after the chosen base get tag 8.
            if (!hasReph)
            {
                basePos = cursor;
            }

            for (int i = cursor; i < end; i++)
            {
                if (this.IsBaseClass(glyphs[i].Class()))
                {
                    if (cursor < i && glyphs[i - 1].Class() == 6)
                    {
                        break;
                    }

                    basePos = i;
                }
            }

            for (int i = basePos + 1; i < end; i++)
            {
                if (this.IsBaseClass(glyphs[i].Class()))
                {
                    glyphs[i].Subclass(8);
                }
            }
        }
        else if (metrics.jjy == 2)
        {
            // When jjy is 2, the scan runs backward from the last glyph to the cursor. The base
            // moves to each base-class glyph tagged 8 or 11, and the scan stops at a class-6 glyph
            // that follows a class-4 glyph.
            int index = end; bool seenBelow = false; bool stoppedAtBase = false;
            do
            {
                index--;
                if (this.IsBaseClass(glyphs[index].Class()))
                {
                    // Because | binds tighter than &&, this stops at a base-class glyph that is
                    // not tagged 8 and that is either not tagged 11 or is reached after a glyph
                    // tagged 8 was passed; that glyph becomes the base.
                    if (!(glyphs[index].Subclass() == 8) && !(glyphs[index].Subclass() == 11) | seenBelow)
                    {
                        stoppedAtBase = true;
                        break;
                    }

                    if (glyphs[index].Subclass() == 8)
                    {
                        seenBelow = true;
                    }

                    basePos = index;
                }
                else if (start < index && glyphs[index].Class() == 6 && glyphs[index - 1].Class() == 4)
                {
                    break;
                }
            }
            while (index > cursor);
            if (stoppedAtBase)
            {
                basePos = index;
            }
        }

        // A reph is dropped when the base never moved past it. For example, two reph glyphs give
        // cursor 2 and basePos 0, and 2 - 0 <= 2; one extra mark makes cursor 3 and keeps the
        // reph.
        if (hasReph && basePos == start && cursor - basePos <= 2)
        {
            hasReph = false;
        }

        for (int i = start; i < basePos; i++)
        {
            // Glyphs before the base keep tags up to 3, and any larger tag is cut down to 3.
            glyphs[i].Subclass(Math.Min(3, glyphs[i].Subclass()));
        }

        if (basePos < end)
        {
            glyphs[basePos].Subclass(4);
        }

        // Only the first class-7 glyph after the base matters: the next base-class glyph after it
        // is tagged 13.
        for (int i = basePos + 1; i < end; i++)
        {
            if (glyphs[i].Class() == 7)
            {
                for (int j = i + 1; j < end; j++)
                {
                    if (this.IsBaseClass(glyphs[j].Class()))
                    {
                        glyphs[j].Subclass(13);
                        break;
                    }
                }

                break;
            }
        }

        if (hasReph)
        {
            // This runs after the pre-base pass so that the reph glyph ends with tag 1 rather than
            // the capped value.
            glyphs[start].Subclass(1);
        }

        // In old-spec order, the first class-4 glyph after the base moves to the last base-class
        // glyph after it. Outside Malayalam, the backward search also stops at another class-4
        // glyph. The move is skipped when the stopping glyph is class 4 or no glyph lies beyond i.
        if (isOldSpec)
        {
            bool notMalayalam = !(script == ScriptKind.Malayalam);
            for (int i = basePos + 1; i < end; i++)
            {
                if (glyphs[i].Class() == 4)
                {
                    int j = end - 1;
                    for (; j > i && (!this.IsBaseClass(glyphs[j].Class()) && (!notMalayalam || glyphs[j].Class() != 4)); j--)
                    {
                    }

                    if (glyphs[j].Class() == 4 || j <= i)
                    {
                        break;
                    }

                    Glyph halant = glyphs[i];
                    glyphs.MoveRange(i, i + 1, j - i);
                    // The saved glyph is written at j after the range move, so it ends at index j.
                    glyphs.ReplaceGlyph(j, halant);
                    break;
                }
            }
        }

        int lastPosition = 0;
        for (int i = start; i < end; i++)
        {
            // Glyphs whose class bit is in this mask take the last position tag seen on an earlier
            // glyph outside the mask, or 0 if there is none. Glyphs tagged 14 outside the mask do
            // not change that value.
            if ((1 << glyphs[i].Class() & 2147508344L) != 0L)
            {
                glyphs[i].Subclass(lastPosition);
                // A class-4 glyph that gets tag 2 this way takes the tag of the nearest earlier
                // glyph not tagged 2 instead, and keeps 2 if every earlier glyph has it.
                if (glyphs[i].Class() == 4 && glyphs[i].Subclass() == 2)
                {
                    for (int j = i; j > start; j--)
                    {
                        if (glyphs[j - 1].Subclass() != 2)
                        {
                            glyphs[i].Subclass(glyphs[j - 1].Subclass());
                            break;
                        }
                    }
                }
            }
            else if (glyphs[i].Subclass() != 14)
            {
                lastPosition = glyphs[i].Subclass();
            }
        }

        int lastBase = basePos;
        // After the base, glyphs between two base-class glyphs take the tag of the following base
        // if their own tag is below 14. A class-7 glyph starts a new span without copying any tag.
        for (int i = basePos + 1; i < end; i++)
        {
            if (this.IsBaseClass(glyphs[i].Class()))
            {
                for (int j = lastBase + 1; j < i; j++)
                {
                    if (glyphs[j].Subclass() < 14)
                    {
                        glyphs[j].Subclass(glyphs[i].Subclass());
                    }
                }

                lastBase = i;
            }
            else if (glyphs[i].Class() == 7)
            {
                lastBase = i;
            }
        }

        // SortEntries reorders the list, so the base is found again as the first glyph tagged 4,
        // or end if there is none.
        glyphs.SortEntries();
        basePos = end;
        for (int i = start; i < end; i++)
        {
            if (glyphs[i].Subclass() == 4)
            {
                basePos = i;
                break;
            }
        }

        // Each masks[i] is 1 << i, and leading glyphs tagged 1 get bit 2.
        int[] masks = this.CreateMasks();
        for (int i = start; i < end && glyphs[i].Subclass() == 1; i++)
        {
            LineBreakProperties entry = glyphs[i];
            entry.Extra(entry.Extra() | masks[2]);
        }

        // Glyphs before the base get bit 7, plus bit 5 when not old-spec and metrics.jkb is 0.
        // Glyphs after the base get bits 5, 6 and 8.
        int mask = masks[7];
        if (!isOldSpec && metrics.jkb == 0)
        {
            mask |= masks[5];
        }

        for (int i = start; i < basePos; i++)
        {
            LineBreakProperties entry = glyphs[i];
            entry.Extra(entry.Extra() | mask);
        }

        mask = 0;
        if (basePos < end)
        {
            LineBreakProperties baseEntry = glyphs[basePos];
            baseEntry.Extra(baseEntry.Extra() | mask);
        }

        mask = masks[5] | masks[6] | masks[8];
        for (int i = basePos + 1; i < end; i++)
        {
            LineBreakProperties entry = glyphs[i];
            entry.Extra(entry.Extra() | mask);
        }

        // For old-spec Devanagari, a class-16 glyph followed by a class-4 glyph, both before the
        // base, also get bit 5. This is skipped when the next glyph is a class-6 glyph still
        // before the base.
        if (isOldSpec && script == ScriptKind.Devanagari)
        {
            for (int i = start; i + 1 < basePos; i++)
            {
                if (glyphs[i].Class() == 16 && glyphs[i + 1].Class() == 4)
                {
                    if (i + 2 == basePos || glyphs[i + 2].Class() != 6)
                    {
                        LineBreakProperties ra = glyphs[i];
                        ra.Extra(ra.Extra() | masks[5]);
                        LineBreakProperties virama = glyphs[i + 1];
                        virama.Extra(virama.Extra() | masks[5]);
                    }
                }
            }
        }

        // Slides a window of metrics.jkc glyphs over the post-base glyphs, and the first window
        // that matches prefRules gets bit 4 and ends the method. For example, basePos 1, jkc 2 and
        // end 5 try windows starting at 2 and 3.
        if (basePos + metrics.jkc < end)
        {
            for (int i = basePos + 1; i + metrics.jkc - 1 < end; i++)
            {
                List<Glyph> sequence = new List<Glyph>();
                for (int j = 0; j < metrics.jkc; j++)
                {
                    sequence.Add((Glyph)glyphs[i + j]);
                }

                if (this.MatchesAny(prefRules, sequence, metrics.jkc))
                {
                    for (int j = 0; j < metrics.jkc; j++)
                    {
                        LineBreakProperties entry = glyphs[i++];
                        entry.Extra(entry.Extra() | masks[4]);
                    }

                    return;
                }
            }
        }
    }

    /// <summary>
    /// 96 has bits 5 and 6 set, so class 5 or 6 counts as a mark.
    /// </summary>
    internal bool IsMarkClass(int value)
    {
        bool result = this.HasBit(value, 96L);
        return result;
    }

    /// <summary>
    /// True for the classes whose bits are set in the mask: 1, 2, 11, 12, 13, 16 and 31.
    /// </summary>
    internal bool IsBaseClass(int value)
    {
        bool result = this.HasBit(value, 2147563526L);
        return result;
    }

    /// <summary>
    /// 16400 is 16384 + 16, so classes 4 and 14 count.
    /// </summary>
    internal bool IsLetterClass(int value)
    {
        bool result = this.HasBit(value, 16400L);
        return result;
    }

    /// <summary>
    /// Uses a 64-bit shift, so class numbers 0 to 63 each map to a distinct bit.
    /// </summary>
    internal bool HasBit(int bit, long flags)
    {
        long one = 1L;
        long shifted = one << bit;
        long mask = flags;
        bool result = (shifted & mask) != 0L;
        return result;
    }

    /// <summary>
    /// Moves glyphs into their final order after tagging. It finds the base again, moves glyphs
    /// tagged 2 in front of the base, and moves a leading reph to a place chosen by metrics.jjz. It
    /// then moves one pre-base-form glyph marked with bit 4 before the base, adjusting basePos
    /// after each move so it keeps pointing at the base.
    /// </summary>
    internal void ReorderMarks(GlyphRunList glyphs, ScriptMetrics metrics, ScriptKind script)
    {
        int basePos, target, start = 0, matraPos, insertPos, end = glyphs.GetGlyphs().Count;
        bool found;
        int prefPos, index, matraIndex, k, rephPos, prefIndex;
        bool afterPost;
        bool reorderPref = true;
        // The base is the first glyph tagged 4 or more. When that tag is above 4 and the glyph is
        // not first, the glyph before it is taken instead.
        for (basePos = start; basePos < end; basePos++)
        {
            if (glyphs[basePos].Subclass() >= 4)
            {
                if (start >= basePos || glyphs[basePos].Subclass() <= 4)
                {
                    break;
                }

                basePos--;
                break;
            }
        }

        // When no such glyph exists, a last glyph of class 6 (bit 6 of 64) becomes the base.
        if (basePos == end && start < basePos && this.HasBit(glyphs[basePos - 1].Class(), 64L))
        {
            basePos--;
        }

        if (basePos < end)
        {
            // Steps the base back past glyphs of classes 3, 4 and 14 (16408 = 16384 + 16 + 8),
            // never going before start.
            for (; start < basePos && (this.HasBit(glyphs[basePos].Class(), 16408L)); basePos--)
            {
            }
        }

        if (start + 1 < end && start < basePos)
        {
            // The target for glyphs tagged 2 starts just before the base, or two before the end
            // when no base was found.
            matraPos = basePos == end ? basePos - 2 : basePos - 1;
            switch (script)
            {
            case ScriptKind.Malayalam:
                break;
            case ScriptKind.Tamil:
                break;
            default:
                // Except for Malayalam and Tamil, the target moves back to a glyph of class 4, 7
                // or 14 (16528 = 16384 + 128 + 16). If that glyph is a letter class not tagged 2,
                // the target moves past a following mark; otherwise it falls back to start.
                for (; matraPos > start && !this.HasBit(glyphs[matraPos].Class(), 16528L); matraPos--)
                {
                }

                if (this.IsLetterClass(glyphs[matraPos].Class()) && glyphs[matraPos].Subclass() != 2)
                {
                    if (matraPos + 1 < end && this.IsMarkClass(glyphs[matraPos + 1].Class()))
                    {
                        matraPos++;
                    }
                }
                else
                {
                    matraPos = start;
                }

                break;
            }

            if (start < matraPos && glyphs[matraPos].Subclass() != 2)
            {
                // Each glyph tagged 2 that is found scanning back from the target is moved to the
                // target, which then steps one place left. The base shifts back by one when a
                // moved glyph passes over it.
                for (index = matraPos; index > start; index--)
                {
                    if (glyphs[index - 1].Subclass() == 2)
                    {
                        matraIndex = index - 1;
                        if (matraIndex < basePos && basePos <= matraPos)
                        {
                            basePos--;
                        }

                        Glyph matra = glyphs[matraIndex];
                        glyphs.MoveRange(matraIndex, matraIndex + 1, matraPos - matraIndex);
                        glyphs.ReplaceGlyph(matraPos, matra);
                        matraPos--;
                    }
                }
            }
        }

        // A leading glyph tagged 1 that is not class 15 is moved. It first goes after the first
        // letter-class glyph before the base, plus one following mark. If there is none, jjz 5
        // places it after the glyphs tagged up to 5 that follow the base. jjz 9 stops it before
        // the next glyph tagged 11, 12 or 14 (22528 = 16384 + 4096 + 2048). jjz 12 skips the first
        // three choices, but the letter search at the fallback still applies.
        if (start + 1 < end && glyphs[start].Subclass() == 1 && glyphs[start].Class() != 15)
        {
            target = start + 1;
            rephPos = metrics.jjz;
            afterPost = false;
            found = false;
            if (rephPos == 12)
            {
                afterPost = true;
            }

            if (!afterPost)
            {
                target = start + 1;
                for (; target < basePos && !this.IsLetterClass(glyphs[target].Class()); target++)
                {
                }

                if (target < basePos && this.IsLetterClass(glyphs[target].Class()))
                {
                    if (target + 1 < basePos && this.IsMarkClass(glyphs[target + 1].Class()))
                    {
                        target++;
                    }

                    found = true;
                }

                if (!found && rephPos == 5)
                {
                    target = basePos;
                    for (; target + 1 < end && glyphs[target + 1].Subclass() <= 5; target++)
                    {
                    }

                    if (target < end)
                    {
                        found = true;
                    }
                }

                if (!found && rephPos == 9)
                {
                    target = basePos;
                    for (; target + 1 < end && (1L << glyphs[target + 1].Subclass() & 22528L) == 0L; target++)
                    {
                    }

                    if (target < end)
                    {
                        found = true;
                    }
                }
            }

            if (!found)
            {
                target = start + 1;
                for (; target < basePos && !this.IsLetterClass(glyphs[target].Class()); target++)
                {
                }

                if (target < basePos && this.IsLetterClass(glyphs[target].Class()))
                {
                    if (target + 1 < basePos && this.IsMarkClass(glyphs[target + 1].Class()))
                    {
                        target++;
                    }

                    found = true;
                }
            }

            if (!found)
            {
                // As a last resort, the target is the last glyph not tagged 14, or start itself.
                target = end - 1;
                for (; target > start && glyphs[target].Subclass() == 14; target--)
                {
                }
            }

            LineBreakProperties reph = glyphs[start];
            // basePos drops by one when the reph moved from in front of the base to a position at
            // or past it.
            glyphs.MoveRange(start, start + 1, target - start);
            glyphs.ReplaceGlyph(target, (Glyph)reph);
            if (start < basePos && basePos <= target)
            {
                basePos--;
            }
        }

        // Handles only the first post-base glyph that has bit 4, which the prefRules pass in
        // SubstituteSequence sets. That glyph is moved only when IsAmbiguous is true and IsSpecial
        // differs from (metrics.jkc == 1); otherwise the loop stops.
        if (reorderPref && basePos + 1 < end)
        {
            prefPos = basePos + 1;
            int[] masks = this.CreateMasks();
            for (; prefPos < end; prefPos++)
            {
                if ((glyphs[prefPos].Extra() & masks[4]) != 0)
                {
                    if (!glyphs[prefPos].IsAmbiguous() || !(metrics.jkc == 1 ^ glyphs[prefPos].IsSpecial()))
                    {
                        break;
                    }

                    insertPos = basePos;
                    switch (script)
                    {
                    case ScriptKind.Malayalam:
                        break;
                    case ScriptKind.Tamil:
                        break;
                    default:
                        // Except for Malayalam and Tamil, the insert point moves back to just
                        // after a class 4, 7 or 14 glyph. After a class-7 glyph, it goes one place
                        // further back when another class-7 glyph lies between the base and the
                        // glyph being moved.
                        for (; insertPos > start && !this.HasBit(glyphs[insertPos - 1].Class(), 16528L); insertPos--)
                        {
                        }

                        if (insertPos > start && glyphs[insertPos - 1].Class() == 7)
                        {
                            for (k = basePos + 1; k < prefPos; k++)
                            {
                                if (glyphs[k].Class() == 7)
                                {
                                    insertPos--;
                                    break;
                                }
                            }
                        }

                        break;
                    }

                    // An insert point that falls between a letter-class glyph and a mark moves
                    // past the mark so the pair stays together.
                    if (insertPos > start && this.IsLetterClass(glyphs[insertPos - 1].Class()) && insertPos < end && this.IsMarkClass(glyphs[insertPos].Class()))
                    {
                        insertPos++;
                    }

                    prefIndex = prefPos;
                    Glyph prefGlyph = glyphs[prefIndex];
                    // The glyph is written at insertPos after the range move. A base at or after
                    // insertPos and before the glyph's old place is then counted one further
                    // right.
                    glyphs.MoveRange(insertPos + 1, insertPos, prefIndex - insertPos);
                    glyphs.ReplaceGlyph(insertPos, prefGlyph);
                    if (insertPos <= basePos && basePos < prefIndex)
                    {
                        basePos++;
                    }

                    break;
                }
            }
        }
    }

    /// <summary>
    /// Returns single-bit masks for bits 0 to 20 (for example, masks[4] is 16), and builds a fresh
    /// array on every call.
    /// </summary>
    private int[] CreateMasks()
    {
        int[] masks = new int[21];
        for (int i = 0; i < masks.Length; i++)
        {
            masks[i] = 1 << i;
        }

        return masks;
    }

    /// <summary>
    /// Runs every rule on a run of the first count glyphs and reports whether any matched. All
    /// rules still run after a match, and null rules give false. The glyphs argument must be a
    /// List&lt;Glyph&gt; with at least count entries.
    /// </summary>
    private bool MatchesAny(IList<ContextRule> rules, IList<Glyph> glyphs, int count)
    {
        bool matched = false;
        if (rules != null)
        {
            GlyphRun run = new GlyphRun((glyphs as List<Glyph>).GetRange(0, count), 0, count);
            foreach (ContextRule rule in rules)
            {
                if (rule.__n51f29f0931e3cad2bd43f925(run))
                {
                    matched = true;
                }
            }
        }

        return matched;
    }

    private Glyph LookupGlyph(PdfFontEmbedder font, ScriptMetrics metrics)
    {
        // Builds the placeholder glyph from the font's cell for the character metrics.jjx.
        GlyphCell cell = font.GetFontReader().zqk((char)metrics.jjx);
        return new Glyph(cell.Flags, cell.GlyphId, (float)cell.Cluster);
    }

    /// <summary>
    /// Tests the consonant both after and before the placeholder, as the pairs (placeholder,
    /// consonant) and (consonant, placeholder). It returns 8 when belowRules match, 11 for
    /// postRules, and 11 for preRules, which use the pairs when jkc is 2 and the consonant alone
    /// when jkc is 1. Otherwise it returns 4.
    /// </summary>
    private int DeterminePosition(Glyph consonant, Glyph placeholder, ScriptMetrics metrics, IList<ContextRule> belowRules, IList<ContextRule> postRules, IList<ContextRule> preRules)
    {
        List<Glyph> sequence = new List<Glyph>();
        sequence.Add(placeholder);
        sequence.Add(consonant);
        sequence.Add(placeholder);
        if (this.MatchesAny(belowRules, sequence, 2) || this.MatchesAny(belowRules, sequence.GetRange(1, sequence.Count - 1), 2))
        {
            return 8;
        }

        if (this.MatchesAny(postRules, sequence, 2) || this.MatchesAny(postRules, sequence.GetRange(1, sequence.Count - 1), 2))
        {
            return 11;
        }

        if (metrics.jkc == 2 && (this.MatchesAny(preRules, sequence, 2) || this.MatchesAny(preRules, sequence.GetRange(1, sequence.Count - 1), 2)) || metrics.jkc == 1 && this.MatchesAny(preRules, sequence.GetRange(1, sequence.Count - 1), 1))
        {
            return 11;
        }

        return 4;
    }

    /// <summary>
    /// Maps each code point to a glyph id through the font and replaces the glyph at position with
    /// that id sequence. If any code point has no glyph (id 0 or less), nothing is replaced. This
    /// path runs only when zqt() yields no reader.
    /// </summary>
    private void DecomposeGlyph(GlyphRun run, int position, PdfFontEmbedder font, int[] codePoints)
    {
        int k;
        GlyphCell cell;
        Glyph glyph;
        BinaryTableReader reader = font != null ? font.GetFontReader().zqt() : null;
        if (reader == null)
        {
            int[] glyphIds = new int[codePoints.Length];
            for (k = 0; k < codePoints.Length; k++)
            {
                cell = font.GetFontReader().zqk(codePoints[k]);
                glyph = new Glyph(cell.Flags, cell.GlyphId, (float)cell.Cluster);
                if (glyph == null || glyph.GetId() <= 0)
                {
                    return;
                }

                glyphIds[k] = glyph.GetId();
            }

            run.SetIndex(position);
            run.ReplaceWithSequence(reader, glyphIds);
        }
    }
}
