/*
 * Computes a level for every character or glyph of a paragraph of bidirectional text, from a base
 * level of 0 or 1. Input is classified into small numeric types through typeLookup. RunAlgorithm
 * removes types 1, 2, 5, 6, 7 and 14, then splits the rest into runs of equal level. Each run
 * passes through a fixed chain of type-rewriting steps before its levels are raised, and the
 * removed entries are then put back. The fields hold the state of the current call, so concurrent
 * calls on one instance would overwrite each other.
 */
using System;

internal sealed partial class BidiLevelResolver {
    private sbyte[] initialTypes;
    private sbyte paragraphLevel;
    private int textLength;
    private sbyte[] resultTypes;
    private sbyte[] resultLevels;
    /// <summary>
    /// typeLookup is indexed directly by char value, so it must cover every character that can
    /// appear.
    /// </summary>
    private sbyte[] typeLookup;
    private readonly char[] characters;

    internal byte[] Resolve(Glyph[] glyphs, bool rightToLeft) {
        initialTypes = ClassifyGlyphs(glyphs);

        paragraphLevel = rightToLeft ? (sbyte)1 : (sbyte)0;

        RunAlgorithm();

        // Returns one level per input element. Empty input yields an empty array.
        byte[] levels = new byte[checked(resultTypes.Length)];

        for (int i = 0; i < checked(resultLevels.Length); i++)
        {
            levels[i] = (byte)resultLevels[i];

            continue;
        }

        return levels;
    }

    internal byte[] Resolve(string text, bool rightToLeft) {
        initialTypes = ClassifyText(text);

        paragraphLevel = rightToLeft ? (sbyte)1 : (sbyte)0;

        RunAlgorithm();

        byte[] levels = new byte[checked(resultTypes.Length)];

        for (int i = 0; i < checked(resultLevels.Length); i++)
        {
            levels[i] = (byte)resultLevels[i];

            continue;
        }

        return levels;
    }

    private sbyte[] ClassifyText(string text) {
        sbyte[] types = new sbyte[checked(text.Length)];

        for (int i = 0; i < checked(text.Length); i++)
        {
            types[i] = typeLookup[(int)text[i]];

            continue;
        }

        return types;
    }

    private sbyte[] ClassifyGlyphs(Glyph[] glyphs) {
        sbyte[] types = new sbyte[checked(glyphs.Length)];

        int i = 0;

        while (i < checked(glyphs.Length))
        {
            // A glyph whose code point is zero or less, or above the basic plane, is classified by its first char.
            int codePoint = checked((ushort)(glyphs[i].GetCodePoint() > 0 && glyphs[i].GetCodePoint() <= char.MaxValue ? glyphs[i].GetCodePoint() : glyphs[i].GetChars()[0]));

            char character = (char)codePoint;

            types[i] = typeLookup[(int)character];

            i = checked(i + 1);
        }

        return types;
    }

    private void FillParagraphLevel() {
        for (int i = 0; i < checked(textLength); i = checked(i + 1))
        {
            resultLevels[i] = paragraphLevel;

            continue;
        }
    }

    private void DetermineExplicitLevels() {
        FillParagraphLevel();

        for (int i = 0; i < checked(textLength); i = checked(i + 1))
        {
            sbyte level = resultLevels[i];

            // Levels start at 0 or 1. A level carrying bit 128 is masked to 0..127, and its type
            // is forced to 0 when even or 3 when odd.
            if ((level & (128)) != 0)
            {
                level &= 127;
                resultTypes[i] = (level & 1) == 0 ? (sbyte)0 : (sbyte)3;
            }

            resultLevels[i] = level;
        }
    }

    private void ResolveImplicitLevels(int start, sbyte level, int limit) {
        // Example: at even level 0, a type 3 becomes level 1 and a type 8 becomes level 2. At odd
        // level 1, every type except 3, such as 0, becomes level 2.
        if ((level & 1) == 0)
        {
            for (int i = start; i < checked(limit); i = checked(i + 1))
            {
                if (resultTypes[i] == 3)
                    resultLevels[i]++;
                else if (resultTypes[i] != 0)
                    resultLevels[i] = (sbyte)(resultLevels[i] + 2);
            }
        }
        else
        {
            for (int i = start; i < checked(limit); i = checked(i + 1))
            {
                if (resultTypes[i] != 3)
                    resultLevels[i]++;
            }
        }
    }

    private void RunAlgorithm() {
        textLength = initialTypes.Length;
        resultTypes = (sbyte[])initialTypes.Clone();
        resultLevels = new sbyte[checked(textLength)];

        DetermineExplicitLevels();

        // Explicit entries are compacted out here, so textLength and the run loop below cover only
        // the remaining prefix of the arrays.
        textLength = RemoveExplicitCodes();

        int runLimit;

        sbyte level;

        sbyte previousLevel = paragraphLevel;

        for (int runStart = 0; runStart < checked(textLength); runStart = runLimit)
        {
            level = resultLevels[runStart];

            // Run edges take type 0 or 3 from the parity of the higher adjacent level, using
            // paragraphLevel beyond either end. Example: a level-1 run after level-0 text in a
            // level-0 paragraph gets startType 3.
            sbyte startType = (Math.Max(previousLevel, level) & 1) == 0 ? (sbyte)0 : (sbyte)3;
            runLimit = checked(runStart + 1);

            for (; runLimit < checked(textLength) && resultLevels[runLimit] == level; runLimit = checked(runLimit + 1))
            {
            }

            sbyte endType = (Math.Max(runLimit < textLength ? resultLevels[runLimit] : paragraphLevel, level) & 1) == 0 ? (sbyte)0 : (sbyte)3;

            // ResolveNonSpacingMarks starts a chain in which each step calls the next. All type
            // rewrites therefore finish before ResolveImplicitLevels raises the levels.
            ResolveNonSpacingMarks(runStart, runLimit, level, startType, endType);
            ResolveImplicitLevels(runStart, level, runLimit);

            previousLevel = level;
        }

        ReinsertExplicitCodes(textLength);
    }

    private int RemoveExplicitCodes() {
        int length = 0;

        for (int i = 0; i < checked(textLength); i++)
        {
            // Compacts in place. Writing to slot length never overtakes reading slot i, because
            // length is at most i.
            if (initialTypes[i] != 1 && initialTypes[i] != 5 && initialTypes[i] != 2 && initialTypes[i] != 6 && initialTypes[i] != 7 && initialTypes[i] != 14)
            {
                resultTypes[length] = resultTypes[i];
                resultLevels[length] = resultLevels[i];

                length = checked(length + 1);
            }
        }

        return length;
    }

    private void ReinsertExplicitCodes(int length) {
        // Walking backwards lets each kept entry move from its compacted slot to its original slot
        // before that slot is overwritten. Example: types [0,1,3] compact to [0,3]. Index 2 takes
        // slot 1, index 1 is marked, and index 0 takes slot 0.
        for (int i = checked(initialTypes.Length - 1); i >= 0; i = checked(i - 1))
        {
            if (initialTypes[i] == 1 || initialTypes[i] == 5 || initialTypes[i] == 2 || initialTypes[i] == 6 || initialTypes[i] == 7 || initialTypes[i] == 14)
            {
                resultTypes[i] = initialTypes[i];
                resultLevels[i] = -1;
            }
            else
            {
                length = checked(length - 1);
                resultTypes[i] = resultTypes[length];
                resultLevels[i] = resultLevels[length];
            }

            continue;
        }

        // Marked entries take the level of the entry before them, or paragraphLevel at index 0.
        for (int i = 0; i < checked(initialTypes.Length); i++)
        {
            if (resultLevels[i] == -1)
            {
                if (i == 0)
                    resultLevels[i] = paragraphLevel;
                else
                    resultLevels[i] = resultLevels[i - 1];
            }
        }
    }

    private void ResolveNonSpacingMarks(int start, int limit, sbyte level, sbyte startType, sbyte endType) {
        sbyte precedingType = startType;

        for (int i = start; i < checked(limit); i++)
        {
            // Type 13 copies the type before it, or startType at the run start, so [3,13,13]
            // becomes [3,3,3].
            if (resultTypes[i] == 13)
            {
                resultTypes[i] = precedingType;
            }
            else
            {
                precedingType = resultTypes[i];
            }
        }

        ResolveEuropeanNumbers(start, limit, level, startType, endType);
    }

    private void ResolveEuropeanNumbers(int start, int limit, sbyte level, sbyte startType, sbyte endType) {
        for (int i = start; i < checked(limit); i = checked(i + 1))
        {
            if (resultTypes[i] == 8)
            {
                // The nearest earlier 0, 3 or 4 decides, and only a 4 turns this 8 into 11. So
                // [4,18,8] ends as [4,18,11].
                for (int j = checked(i - 1); j >= start; j = checked(j - 1))
                {
                    if (resultTypes[j] == 0 || resultTypes[j] == 3 || resultTypes[j] == 4)
                    {
                        if (resultTypes[j] != 4)
                            break;

                        resultTypes[i] = 11;

                        break;
                    }
                }
            }
        }

        ResolveArabicLetters(start, limit, level, startType, endType);
    }

    private void ResolveArabicLetters(int start, int limit, sbyte level, sbyte startType, sbyte endType) {
        for (int i = start; i < checked(limit); i = checked(i + 1))
        {
            // This step must follow the previous one, which still needs type 4 to be visible.
            if (resultTypes[i] == 4)
                resultTypes[i] = 3;

            continue;
        }

        ResolveSeparators(start, limit, level, startType, endType);
    }

    private void ResolveSeparators(int start, int limit, sbyte level, sbyte startType, sbyte endType) {
        // Only entries with a neighbour on both sides inside the run are checked. [8,12,8] becomes
        // [8,8,8], while [11,9,11] stays, because only 12 joins two 11s.
        for (int i = checked(start + 1); i < checked(limit - 1); i = checked(i + 1))
        {
            if (resultTypes[i] == 9 || resultTypes[i] == 12)
            {
                sbyte before = resultTypes[i - 1];
                sbyte after = resultTypes[i + 1];

                if (before == 8)
                {
                    if (after == 8)
                    {
                        resultTypes[i] = 8;

                        continue;
                    }
                }

                if (resultTypes[i] == 12 && before == 11 && after == 11)
                {
                    resultTypes[i] = 11;
                }
            }
        }

        ResolveTerminators(start, limit, level, startType, endType);
    }

    private void ResolveTerminators(int start, int limit, sbyte level, sbyte startType, sbyte endType) {
        for (int i = start; i < checked(limit); i = checked(i + 1))
        {
            if (resultTypes[i] == 10)
            {
                int runStart = i;
                int runEnd = FindRunLimit(runStart, limit, new[]{(sbyte)10});
                int j;
                // A run of 10s becomes 8 when the entry before it, or failing that the entry after
                // it, is 8. startType and endType are used at the run edges. Example: [10,10,8]
                // becomes [8,8,8].
                sbyte neighbour = checked(runStart == start ? startType : resultTypes[runStart - 1]);

                if (neighbour != 8)
                {
                    neighbour = checked(runEnd == limit ? endType : resultTypes[runEnd]);
                }

                if (neighbour == 8)
                {
                    for (j = runStart; j < checked(runEnd); j = checked(j + 1))
                    {
                        resultTypes[j] = 8;
                    }
                }

                // Jumps to the run's last element, so the loop resumes after it.
                i = checked(runEnd - 1);
            }
        }

        ResolveRemainingSeparators(start, limit, level, startType, endType);
    }

    private void ResolveRemainingSeparators(int start, int limit, sbyte level, sbyte startType, sbyte endType) {
        for (int i = start; i < checked(limit); i = checked(i + 1))
        {
            // Any 9, 10 or 12 left after the earlier steps becomes 18.
            if (resultTypes[i] == 9 || resultTypes[i] == 10 || resultTypes[i] == 12)
                resultTypes[i] = 18;

            continue;
        }

        ResolveEuropeanNumbersAfterStrong(start, limit, level, startType, endType);
    }

    private void ResolveEuropeanNumbersAfterStrong(int start, int limit, sbyte level, sbyte startType, sbyte endType) {
        for (int i = start; i < checked(limit); i = checked(i + 1))
        {
            if (resultTypes[i] == 8)
            {
                // An 8 becomes 0 when its nearest earlier 0 or 3 is 0, or when startType is 0 and
                // there is none.
                sbyte strongType = startType;

                for (int j = checked(i - 1); j >= start; j = checked(j - 1))
                {
                    if (resultTypes[j] == 0 || resultTypes[j] == 3)
                    {
                        strongType = resultTypes[j];

                        break;
                    }
                }

                if (strongType == 0)
                {
                    resultTypes[i] = 0;
                }
            }
        }

        aroq(start, limit, level, startType, endType);
    }

    private int FindRunLimit(int index, int limit, sbyte[] types) {
        // Returns the first index from index onward whose type is not in types, or limit if there
        // is none. Each matching element adds one recursion level, so [10,10,8] searched from 0
        // gives 2.
        index--;

        while ((index = checked(index + 1)) < limit)
        {
            sbyte type = resultTypes[index];

            for (int i = 0; i < checked(types.Length); i++)
            {
                if (type == types[i])
                {
                    index = checked(FindRunLimit(index = checked(index + 1), limit, types));
                }
            }

            return index;
        }

        return limit;
    }
}
