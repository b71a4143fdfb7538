internal sealed partial class RasterOps
{
    /// <summary>
    /// Combines a width-by-height bit rectangle of srcData into destData, one row at a time, with
    /// the operation chosen by op. Each row starts at its own offset (row * wordsPerLine + start),
    /// so rows of different stride are fine. Each row writes whole 32-bit words directly and then
    /// merges a trailing partial word through SelectBits. For example, width 70 gives 2 full words
    /// and 6 leftover bits. An op that matches no branch leaves destData unchanged.
    /// </summary>
    private void CombineBitRect(ref uint[] destData, int destWordsPerLine, int destX, int destY, int width, int height, int op, uint[] srcData, int srcWordsPerLine, int srcX, int srcY)
    {
        int destIndex, row, srcIndex, word, rightBits;
        uint rightMask = 0;
        // Worked split: width 70 gives fullWords = 70 >> 5 = 2 and rightBits = 70 & 31 = 6. Width
        // 64 gives 2 and 0, so no partial word is touched.
        int fullWords = width >> 5;
        rightBits = width & 31;
        if (rightBits > 0) {
            rightMask = BitHelpers.hashTable[rightBits];
        }
        // The x positions enter only as x >> 5, so addressing is at word granularity. For example,
        // destX 70 with 4 words per line and destY 3 starts at word 3 * 4 + 2 = 14.
        int srcStart = srcWordsPerLine * srcY + (srcX >> 5);
        int destStart = destWordsPerLine * destY + (destX >> 5);
        destIndex = 0;
        srcIndex = 0;
        // Each branch tests op against a value built from literalCount and destinationFlag with
        // the same operators as its formula. The Scramble form pairs with the inverted operand, so
        // op must be produced from those same constants to hit a branch.
        if (op == BitHelpers.literalCount) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    destData[destIndex] = srcData[srcIndex];
                    destIndex++;
                    srcIndex++;
                }
                // After the full-word loop, destIndex and srcIndex already point one past the last
                // full word. That is exactly the word that holds the leftover bits.
                if (rightBits > 0) {
                    // Only the bits set in rightMask take the source value. The rest of the
                    // destination word, which lies outside the rectangle, keeps its old bits.
                    destData[destIndex] = SelectBits(destData[destIndex], srcData[srcIndex], rightMask);
                }
            }
        }
        else if (op == BitHelpers.Scramble(BitHelpers.literalCount)) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    destData[destIndex] = ~srcData[srcIndex];
                    destIndex++;
                    srcIndex++;
                }
                if (rightBits > 0) {
                    destData[destIndex] = SelectBits(destData[destIndex], ~srcData[srcIndex], rightMask);
                }
            }
        }
        else if (op == (BitHelpers.literalCount | BitHelpers.destinationFlag)) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    // The read-modify-write branches read destData at the same index they write.
                    // The full-word loop therefore never depends on an earlier word of the same
                    // row.
                    destData[destIndex] = srcData[srcIndex] | destData[destIndex];
                    destIndex++;
                    srcIndex++;
                }
                if (rightBits > 0) {
                    // The combined value is computed on the whole word, but SelectBits keeps only
                    // its masked part. Bits outside the rectangle are never altered, even for
                    // operations that would flip them.
                    destData[destIndex] = SelectBits(destData[destIndex], srcData[srcIndex] | destData[destIndex], rightMask);
                }
            }
        }
        else if (op == (BitHelpers.literalCount & BitHelpers.destinationFlag)) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    destData[destIndex] = srcData[srcIndex] & destData[destIndex];
                    destIndex++;
                    srcIndex++;
                }
                if (rightBits > 0) {
                    destData[destIndex] = SelectBits(destData[destIndex], srcData[srcIndex] & destData[destIndex], rightMask);
                }
            }
        }
        else if (op == (BitHelpers.literalCount ^ BitHelpers.destinationFlag)) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    destData[destIndex] = srcData[srcIndex] ^ destData[destIndex];
                    destIndex++;
                    srcIndex++;
                }
                if (rightBits > 0) {
                    destData[destIndex] = SelectBits(destData[destIndex], srcData[srcIndex] ^ destData[destIndex], rightMask);
                }
            }
        }
        else if (op == (BitHelpers.Scramble(BitHelpers.literalCount) | BitHelpers.destinationFlag)) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    destData[destIndex] = ~srcData[srcIndex] | destData[destIndex];
                    destIndex++;
                    srcIndex++;
                }
                if (rightBits > 0) {
                    destData[destIndex] = SelectBits(destData[destIndex], ~srcData[srcIndex] | destData[destIndex], rightMask);
                }
            }
        }
        else if (op == (BitHelpers.Scramble(BitHelpers.literalCount) & BitHelpers.destinationFlag)) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    destData[destIndex] = ~srcData[srcIndex] & destData[destIndex];
                    destIndex++;
                    srcIndex++;
                }
                if (rightBits > 0) {
                    destData[destIndex] = SelectBits(destData[destIndex], ~srcData[srcIndex] & destData[destIndex], rightMask);
                }
            }
        }
        else if (op == (BitHelpers.literalCount | BitHelpers.Scramble(BitHelpers.destinationFlag))) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    destData[destIndex] = srcData[srcIndex] | ~destData[destIndex];
                    destIndex++;
                    srcIndex++;
                }
                if (rightBits > 0) {
                    destData[destIndex] = SelectBits(destData[destIndex], srcData[srcIndex] | ~destData[destIndex], rightMask);
                }
            }
        }
        else if (op == (BitHelpers.literalCount & BitHelpers.Scramble(BitHelpers.destinationFlag))) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    destData[destIndex] = srcData[srcIndex] & ~destData[destIndex];
                    destIndex++;
                    srcIndex++;
                }
                if (rightBits > 0) {
                    destData[destIndex] = SelectBits(destData[destIndex], srcData[srcIndex] & ~destData[destIndex], rightMask);
                }
            }
        }
        else if (op == BitHelpers.Scramble(BitHelpers.literalCount | BitHelpers.destinationFlag)) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    destData[destIndex] = ~(srcData[srcIndex] | destData[destIndex]);
                    destIndex++;
                    srcIndex++;
                }
                if (rightBits > 0) {
                    destData[destIndex] = SelectBits(destData[destIndex], ~(srcData[srcIndex] | destData[destIndex]), rightMask);
                }
            }
        }
        else if (op == BitHelpers.Scramble(BitHelpers.literalCount & BitHelpers.destinationFlag)) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    destData[destIndex] = ~(srcData[srcIndex] & destData[destIndex]);
                    destIndex++;
                    srcIndex++;
                }
                if (rightBits > 0) {
                    destData[destIndex] = SelectBits(destData[destIndex], ~(srcData[srcIndex] & destData[destIndex]), rightMask);
                }
            }
        }
        else if (op == BitHelpers.Scramble(BitHelpers.literalCount ^ BitHelpers.destinationFlag)) {
            for (row = 0; row < height; row++) {
                srcIndex = row * srcWordsPerLine + srcStart;
                destIndex = row * destWordsPerLine + destStart;
                for (word = 0; word < fullWords; word++) {
                    destData[destIndex] = ~(srcData[srcIndex] ^ destData[destIndex]);
                    destIndex++;
                    srcIndex++;
                }
                if (rightBits > 0) {
                    destData[destIndex] = SelectBits(destData[destIndex], ~(srcData[srcIndex] ^ destData[destIndex]), rightMask);
                }
            }
        }
    }
    /// <summary>
    /// Clips a rectangle to the raster and then clears, sets or inverts it. Word-aligned starts go
    /// to the faster path, and all others go to the masked path. For depth other than 1, width, x
    /// and rectWidth are first scaled to bit units, while y and rectHeight stay in rows. For
    /// example, depth 8 with x 3 becomes bit 24.
    /// </summary>
    private void ClipAndApplyRect(ref uint[] data, int width, int height, int depth, int wordsPerLine, int x, int y, int rectWidth, int rectHeight, int op)
    {
        if (depth != 1) {
            width *= depth;
            x *= depth;
            rectWidth *= depth;
        }
        // A negative origin shortens the rectangle by the part hanging off the edge. For example,
        // x -5 with rectWidth 20 becomes x 0 with rectWidth 15.
        if (x < 0) {
            rectWidth += x;
            x = 0;
        }
        // The part past the right edge is cut off. Continuing the example with a raster width of
        // 10, the overflow is 0 + 15 - 10 = 5, so rectWidth becomes 10.
        int overflowX = x + rectWidth - width;
        if (overflowX > 0) {
            rectWidth -= overflowX;
        }
        if (y < 0) {
            rectHeight += y;
            y = 0;
        }
        int overflowY = y + rectHeight - height;
        if (overflowY > 0) {
            rectHeight -= overflowY;
        }
        // A rectangle clipped to nothing, or one that lies fully outside the raster, returns
        // without touching data.
        if (rectWidth <= 0 || rectHeight <= 0) {
            return;
        }
        if ((x & 31) == 0) {
            ApplyWordAligned(ref data, wordsPerLine, x, y, rectWidth, rectHeight, op);
            return;
        }
        ApplyMaskedRows(ref data, wordsPerLine, x, y, rectWidth, rectHeight, op);
    }
    /// <summary>
    /// Applies the op over a bit rectangle that may start mid-word. Each row is split into a left
    /// partial word, a run of full words and a right partial word, and each part is handled in its
    /// own loop down all rows. The left and right parts are masked, while the full words are
    /// written directly. An op that matches no branch leaves data unchanged.
    /// </summary>
    private void ApplyMaskedRows(ref uint[] data, int wordsPerLine, int x, int y, int width, int height, int op)
    {
        int index, row, word, fullWords, leftIndex;
        bool hasLeft;
        uint leftMask = 0;
        int leftBits;
        bool hasFull;
        int fullIndex;
        bool hasRight;
        uint rightMask = 0;
        index = 0;
        leftIndex = 0;
        fullIndex = 0;
        int rightIndex = 0;
        if ((x & 31) == 0) {
            hasLeft = false;
            leftBits = 0;
        }
        else {
            hasLeft = true;
            // leftBits counts the rectangle bits in the first word, from x to the word's end. For
            // example, x 40 gives x & 31 = 8 and leftBits 24, with leftIndex at word 1 of row y.
            leftBits = 32 - (x & 31);
            leftMask = BitHelpers.leftMasks[leftBits];
            leftIndex = wordsPerLine * y + (x >> 5);
        }
        bool narrow;
        if (width >= leftBits) {
            narrow = false;
        }
        else {
            // The rectangle ends inside its first word, so the left mask is narrowed further. With
            // leftBits 24 and width 10, it is ANDed with hashTable[32 - 24 + 10] = hashTable[18].
            // No full or right part exists in this case.
            narrow = true;
            leftMask &= BitHelpers.hashTable[32 - leftBits + width];
        }
        if (narrow) {
            hasFull = false;
            fullWords = 0;
        }
        else {
            // Full words are counted after the left part is removed. For x 40 and width 100: (100
            // - 24) >> 5 = 2, and these start at leftIndex + 1.
            fullWords = (width - leftBits) >> 5;
            if (fullWords == 0) {
                hasFull = false;
            }
            else {
                hasFull = true;
                if (hasLeft) {
                    fullIndex = leftIndex + 1;
                }
                else {
                    // Reached only when x is word-aligned, so the full run starts at the word
                    // holding x itself.
                    fullIndex = wordsPerLine * y + (x >> 5);
                }
            }
        }
        // rightBits is the bit count used in the last word. For x 40 and width 100: 140 & 31 = 12,
        // at rightIndex leftIndex + 1 + 2. So 24 + 64 + 12 covers the 100 bits.
        int rightBits = (x + width) & 31;
        // A narrow rectangle is handled entirely by the narrowed left mask. An end that falls on a
        // word boundary has no partial right word.
        if (narrow || rightBits == 0) {
            hasRight = false;
        }
        else {
            hasRight = true;
            rightMask = BitHelpers.hashTable[rightBits];
            if (hasLeft) {
                rightIndex = leftIndex + 1 + fullWords;
            }
            else {
                rightIndex = wordsPerLine * y + (x >> 5) + fullWords;
            }
        }
        if (op == BitHelpers.codeLengthCount) {
            if (hasLeft) {
                index = leftIndex;
                // Each part moves down one row per step by adding wordsPerLine to the same column
                // index.
                for (row = 0; row < height; row++) {
                    data[index] = SelectBits(data[index], 0, leftMask);
                    index += wordsPerLine;
                }
            }
            if (hasFull) {
                index = fullIndex;
                for (row = 0; row < height; row++) {
                    for (word = 0; word < fullWords; word++) {
                        data[index + word] = 0;
                    }
                    index += wordsPerLine;
                }
            }
            if (hasRight) {
                index = rightIndex;
                for (row = 0; row < height; row++) {
                    data[index] = SelectBits(data[index], 0, rightMask);
                    index += wordsPerLine;
                }
            }
        }
        else if (op == BitHelpers.setFlag) {
            if (hasLeft) {
                index = leftIndex;
                for (row = 0; row < height; row++) {
                    data[index] = SelectBits(data[index], uint.MaxValue, leftMask);
                    index += wordsPerLine;
                }
            }
            if (hasFull) {
                index = fullIndex;
                for (row = 0; row < height; row++) {
                    for (word = 0; word < fullWords; word++) {
                        data[index + word] = uint.MaxValue;
                    }
                    index += wordsPerLine;
                }
            }
            if (hasRight) {
                index = rightIndex;
                for (row = 0; row < height; row++) {
                    data[index] = SelectBits(data[index], uint.MaxValue, rightMask);
                    index += wordsPerLine;
                }
            }
        }
        else if (op == BitHelpers.Scramble(BitHelpers.destinationFlag)) {
            if (hasLeft) {
                index = leftIndex;
                for (row = 0; row < height; row++) {
                    // Inversion reads and writes the same word. The mask limits the flip to the
                    // rectangle's bits in this edge word.
                    data[index] = SelectBits(data[index], ~data[index], leftMask);
                    index += wordsPerLine;
                }
            }
            if (hasFull) {
                index = fullIndex;
                for (row = 0; row < height; row++) {
                    for (word = 0; word < fullWords; word++) {
                        data[index + word] = ~data[index + word];
                    }
                    index += wordsPerLine;
                }
            }
            if (hasRight) {
                index = rightIndex;
                for (row = 0; row < height; row++) {
                    data[index] = SelectBits(data[index], ~data[index], rightMask);
                    index += wordsPerLine;
                }
            }
        }
    }
    /// <summary>
    /// Applies the op to a rectangle whose start is word-aligned. It works like CombineBitRect but
    /// without a source: full words are overwritten or inverted, and the trailing rightBits are
    /// merged through SelectBits with the hashTable mask. An op matching none of the three codes
    /// writes nothing.
    /// </summary>
    private void ApplyWordAligned(ref uint[] data, int wordsPerLine, int x, int y, int width, int height, int op)
    {
        int index, row, word, rightBits;
        uint rightMask = 0;
        int fullWords = width >> 5;
        rightBits = width & 31;
        if (rightBits > 0) {
            rightMask = BitHelpers.hashTable[rightBits];
        }
        int start = wordsPerLine * y + (x >> 5);
        index = 0;
        if (op == BitHelpers.codeLengthCount) {
            for (row = 0; row < height; row++) {
                index = row * wordsPerLine + start;
                for (word = 0; word < fullWords; word++) {
                    // The post-increment leaves index on the word after the last full word. The
                    // partial write below relies on that.
                    data[index++] = 0;
                }
                if (rightBits > 0) {
                    data[index] = SelectBits(data[index], 0, rightMask);
                }
            }
            return;
        }
        if (op == BitHelpers.setFlag) {
            for (row = 0; row < height; row++) {
                index = row * wordsPerLine + start;
                for (word = 0; word < fullWords; word++) {
                    data[index++] = uint.MaxValue;
                }
                if (rightBits > 0) {
                    data[index] = SelectBits(data[index], uint.MaxValue, rightMask);
                }
            }
            return;
        }
        if (op == BitHelpers.Scramble(BitHelpers.destinationFlag)) {
            for (row = 0; row < height; row++) {
                index = row * wordsPerLine + start;
                for (word = 0; word < fullWords; word++) {
                    data[index] = ~data[index];
                    index++;
                }
                if (rightBits > 0) {
                    data[index] = SelectBits(data[index], ~data[index], rightMask);
                }
            }
        }
    }
    /// <summary>
    /// Returns original with the masked bits replaced by those of replacement. For example,
    /// original 1100, replacement 1010 and mask 0110 give (1100 &amp; 1001) | (1010 &amp; 0110) =
    /// 1000 | 0010 = 1010.
    /// </summary>
    private uint SelectBits(uint original, uint replacement, uint mask)
    {
        return (original & ~mask) | (replacement & mask);
    }
    private void EmptyHook(int first, int second, int third, int fourth)
    {
    }
    private WorkState CreateRaster(int width, int height, int depth)
    {
        WorkState raster = CreateFilledRaster(width, height, depth);
        System.Array.Clear(raster.GetWords(), 0, raster.GetWords().Length);
        return raster;
    }
    /// <summary>
    /// The index must lie in [0, stride) of the entry list, or a NullReferenceException is thrown.
    /// The three getters are then called on that entry.
    /// </summary>
    private void ProcessTileRows(FrameState2 entries, int index, int x, int y, int count)
    {
        if (index < 0 || index >= entries.GetStride()) {
            throw new System.NullReferenceException(StringResolver.Decode(-75525386));
        }
        Triplet2[] items = entries.GetEntries();
        items[index].GetThird();
        items[index].GetSecond();
        items[index].GetFirst();
    }
    /// <summary>
    /// Copies source into target and returns the raster that holds the copy. A null target gets a
    /// freshly allocated clone, the same object is returned as is, and a target that
    /// CompareRasterSizes reports as 1 gives null. A null source throws.
    /// </summary>
    private WorkState CopyRaster(WorkState target, WorkState source)
    {
        if (source == null) {
            throw new System.NullReferenceException(StringResolver.Decode(-75524718));
        }
        if (source == target) {
            return target;
        }
        // The pixel size is taken from words per line times rows times 4 bytes. For example, 3
        // words per line and 10 rows give 120 bytes, which is 30 words.
        int byteCount = 4 * source.GetDelta() * source.GetBeta();
        uint[] words;
        // CloneRaster gives matching size, flags, row list, marker and Eta, but its words are
        // newly filled. The source words are copied over them here into a new array of the same
        // length.
        if (target == null) {
            WorkState clone = CloneRaster(source);
            if (clone == null) {
                throw new System.NullReferenceException(StringResolver.Decode(-75524892));
            }
            target = clone;
            words = source.GetWords();
            if (words != null) {
                target.SetWords(new uint[words.Length]);
                System.Array.Copy(words, target.GetWords(), words.Length);
            }
            return target;
        }
        // Reached only with a distinct, existing target. Its row list, flags, Eta and marker are
        // overwritten, and it receives a new word array instead of reusing its old one.
        if (CompareRasterSizes(target, source) == 1) {
            return null;
        }
        CopyRowPointers(target, source);
        CopyRasterFlags(target, source);
        target.SetEta(source.GetEta());
        target.SetMarker(source.GetMarker());
        target.SetWords(new uint[byteCount / 4]);
        uint[] targetWords = target.GetWords();
        System.Array.Copy(source.GetWords(), targetWords, byteCount / 4);
        target.SetWords(targetWords);
        return target;
    }
    /// <summary>
    /// Wraps DuplicateRaster. A null result is reported on the console and returned as null rather
    /// than thrown, and CopyRaster turns that null into an exception.
    /// </summary>
    private WorkState CloneRaster(WorkState source)
    {
        WorkState clone = DuplicateRaster(source);
        if (clone == null) {
            System.Console.WriteLine(StringResolver.Decode(-75524892));
            return null;
        }
        return clone;
    }
    /// <summary>
    /// Builds a raster with the source's width, height and depth and copies its metadata. The pixel
    /// words come from CreateFilledRaster, not from the source, so callers that need the pixels
    /// must copy them separately.
    /// </summary>
    private WorkState DuplicateRaster(WorkState source)
    {
        int width = source.GetAlpha();
        int height = source.GetBeta();
        int depth = source.GetGamma();
        WorkState raster = CreateFilledRaster(width, height, depth);
        if (raster == null) {
            throw new System.Exception(StringResolver.Decode(-75525438));
        }
        CopyRasterFlags(raster, source);
        CopyRowPointers(raster, source);
        raster.SetMarker(source.GetMarker());
        raster.SetEta(source.GetEta());
        return raster;
    }
    /// <summary>
    /// Gives target a new row list built from the source's. Nothing happens when both are the same
    /// raster or the source has none, so target then keeps its own context.
    /// </summary>
    private void CopyRowPointers(WorkState target, WorkState source)
    {
        if (source == target) {
            return;
        }
        FrameState2 context = source.GetContext();
        if (context == null) {
            return;
        }
        FrameState2 copy = CloneRowList(context);
        if (copy == null) {
            throw new System.NullReferenceException(StringResolver.Decode(-75525476));
        }
        target.SetContext(copy);
    }
    /// <summary>
    /// Builds a new list object carrying the source's stride, depth, entry count and the entries
    /// obtained from GetEntries.
    /// </summary>
    private FrameState2 CloneRowList(FrameState2 source)
    {
        FrameState2 copy = new FrameState2();
        copy.SetStride(source.GetStride());
        copy.SetDepth(source.GetDepth());
        copy.SetEntryCount(source.GetEntryCount());
        copy.SetEntries(source.GetEntries());
        return copy;
    }
    private void CopyRasterFlags(WorkState target, WorkState source)
    {
        target.SetEpsilon(source.GetEpsilon());
        target.SetZeta(source.GetZeta());
    }
    /// <summary>
    /// Allocates a raster and its word array of wordsPerLine * height. Every word is set to one
    /// fixed constant, and then the unused bits at each row's end are cleared by FillPaddingBits
    /// with value 0.
    /// </summary>
    private WorkState CreateFilledRaster(int width, int height, int depth)
    {
        int wordsPerLine;
        WorkState raster = AllocateRaster(width, height, depth);
        if (raster == null) {
            throw new System.NullReferenceException(StringResolver.Decode(-75525471));
        }
        wordsPerLine = raster.GetDelta();
        raster.SetWords(new uint[wordsPerLine * height]);
        for (int index = 0; index < wordsPerLine * height; index++) {
            raster.GetWords()[index] = 3452816845U;
        }
        FillPaddingBits(ref raster, 0);
        return raster;
    }
    /// <summary>
    /// Clears (value 0) or sets (any other value) the bits past the last pixel in each row's final
    /// word. The mask comes from leftMasks for the padding count. Depth 32 returns at once.
    /// </summary>
    private void FillPaddingBits(ref WorkState raster, int value)
    {
        uint[] words;
        int index;
        uint mask;
        int row, depth;
        int width = raster.GetAlpha();
        int padBits;
        int height = raster.GetBeta();
        depth = raster.GetGamma();
        if (depth == 32) {
            return;
        }
        words = raster.GetWords();
        int wordsPerLine = raster.GetDelta();
        // For example, width 10 at depth 1 uses 10 bits, so padBits is 22 and lastWord is 0. Width
        // 5 at depth 24 uses 120 bits, so padBits is 8 and lastWord is 3, the last of 4 words.
        padBits = 32 - width * depth % 32;
        // A row that exactly fills its words has no padding, as with width 32 at depth 1, so
        // nothing is written.
        if (padBits == 32) {
            return;
        }
        int lastWord = width * depth / 32;
        mask = BitHelpers.leftMasks[padBits];
        if (value == 0) {
            mask = ~mask;
        }
        index = 0;
        for (row = 0; row < height; row++) {
            index = row * wordsPerLine + lastWord;
            if (value == 0) {
                words[index] = words[index] & mask;
            }
            else {
                words[index] = words[index] | mask;
            }
        }
        raster.SetWords(words);
    }
    /// <summary>
    /// Validates the size and records width, height, depth and words per line in a new raster. The
    /// word array itself is left for CreateFilledRaster to allocate. Depth must be 1, 2, 4, 8, 16,
    /// 24 or 32, and width and height must be at least 1.
    /// </summary>
    private WorkState AllocateRaster(int width, int height, int depth)
    {
        WorkState raster = new WorkState();
        if (depth != 1 && depth != 2 && depth != 4 && depth != 8 && depth != 16 && depth != 24 && depth != 32) {
            throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75525452));
        }
        if (width <= 0) {
            throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75525535));
        }
        if (height <= 0) {
            throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75525623));
        }
        raster.SetAlpha(width);
        raster.SetBeta(height);
        raster.SetGamma(depth);
        // Rows are rounded up to whole 32-bit words. For example, width 10 at depth 1 gives (10 +
        // 31) / 32 = 1, width 33 gives 2, and width 5 at depth 24 gives 4.
        int wordsPerLine = (width * depth + 31) / 32;
        raster.SetDelta(wordsPerLine);
        raster.SetEta(0);
        return raster;
    }
    /// <summary>
    /// Sets differs to true when any of the first stride entries has a third value that is not
    /// equal to both its second and first. differs is reset to false on entry, so an empty list or
    /// a true return from ReadRowValues reports no difference.
    /// </summary>
    private void CompareRowEntries(FrameState2 entries, ref bool differs)
    {
        int index;
        int[] thirds = new int[0];
        int[] seconds = new int[0];
        int[] firsts = new int[0];
        differs = false;
        if (entries == null) {
            throw new System.NullReferenceException(StringResolver.Decode(-75525610));
        }
        if (ReadRowValues(entries, ref thirds, ref seconds, ref firsts)) {
            return;
        }
        {
            int count = entries.GetStride();
            for (index = 0; index < count; index++) {
                if (thirds[index] != seconds[index] || thirds[index] != firsts[index]) {
                    differs = true;
                    break;
                }
            }
        }
        thirds = null;
        seconds = null;
        firsts = null;
    }
    /// <summary>
    /// Copies the third, second and first values of the first stride entries into three new arrays
    /// of that length. The entries array must hold at least stride items.
    /// </summary>
    private bool ReadRowValues(FrameState2 entries, ref int[] thirds, ref int[] seconds, ref int[] firsts)
    {
        if (entries == null) {
            throw new System.NullReferenceException(StringResolver.Decode(-75525610));
        }
        int index;
        int count = entries.GetStride();
        thirds = new int[count];
        seconds = new int[count];
        firsts = new int[count];
        Triplet2[] items = entries.GetEntries();
        for (index = 0; index < count; index++) {
            thirds[index] = items[index].GetThird();
            seconds[index] = items[index].GetSecond();
            firsts[index] = items[index].GetFirst();
        }
        return false;
    }
}
/// <summary>
/// Handles the JPEG and fax codec fields on top of the base tag handling. The set overload stores
/// values in the decoder's CodecState, and the get overload reads them back. Tags it does not own
/// are passed to the base class.
/// </summary>
internal sealed class CodecTagHandler : DecodeOptions
{
    /// <summary>
    /// Stores one tag's values into the CodecState taken from decoder.Chunk. The cases that break
    /// out of the switch then mark the field as set through FindFieldInfo and flag the directory
    /// dirty. The cases that return early skip that step.
    /// </summary>
    public override bool __n3496aeffce24d363e2177d38(PdmDecoder decoder, Pixels tag, CodecValue[] values)
    {
        CodecState state = decoder.Chunk as CodecState;
        CodeEntry entry;
        switch (tag) {
        case Pixels.JPEGTABLES:
            int length = values[0].ToInt();
            // values[0] carries the table length and values[1] the bytes. A non-positive length, a
            // null table or a length longer than the bytes rejects the tag without changing the
            // state.
            if (length <= 0) {
                return false;
            }
            byte[] tables = values[1].ToBytes();
            if (tables == null || length > tables.Length) {
                return false;
            }
            state.jpegTables = new byte[length];
            // Only the first length bytes are kept, so a longer input array is truncated to the
            // stated size.
            System.Buffer.BlockCopy(tables, 0, state.jpegTables, 0, length);
            state.jpegTablesLength = length;
            decoder.SetFieldBit(66);
            break;
        case Pixels.PHOTOMETRIC:
            bool result = base.__n3496aeffce24d363e2177d38(decoder, tag, values);
            // The base handler runs first, and then the upsampling setup is reset, because it
            // depends on the photometric value. Its result is returned as is.
            state.ResetUpsampling();
            return result;
        case Pixels.JPEGQUALITY:
            state.jpegQuality = values[0].ToInt();
            return true;
        case Pixels.JPEGCOLORMODE:
            state.jpegColorMode = (ColorMode) values[0].ToShort();
            state.ResetUpsampling();
            return true;
        case Pixels.JPEGTABLESMODE:
            state.jpegTablesMode = (JpegTablesMode) values[0].ToShort();
            return true;
        case Pixels.YCBCRSUBSAMPLING:
            // Marks the subsampling as given explicitly. FixupSubsampling then leaves the value
            // alone.
            state.ycbcrSamplingFetched = true;
            return base.__n3496aeffce24d363e2177d38(decoder, tag, values);
        case Pixels.FAXRECVPARAMS:
            state.faxRecvParams = values[0].ToInt();
            break;
        case Pixels.FAXSUBADDRESS:
            PdmDecoder.CopyString(out state.faxSubAddress, values[0].ToString());
            break;
        case Pixels.FAXRECVTIME:
            state.faxRecvTime = values[0].ToInt();
            break;
        case Pixels.FAXDCS:
            PdmDecoder.CopyString(out state.faxDcs, values[0].ToString());
            break;
        default:
            return base.__n3496aeffce24d363e2177d38(decoder, tag, values);
        }
        // A field whose info is not found returns false, although its value has already been
        // stored in the state above.
        entry = decoder.FindFieldInfo(tag);
        if (entry != null) {
            decoder.SetFieldBit((int) entry.Code());
        }
        else {
            return false;
        }
        decoder.Input |= ContextFlags.DIRTYDIRECT;
        return true;
    }
    /// <summary>
    /// Returns the stored values of a JPEG or fax tag: two values for the tables (length, then
    /// bytes) and one for the others. All other tags are delegated to the base handler.
    /// </summary>
    public override CodecValue[] __n3496aeffce24d363e2177d38(PdmDecoder decoder, Pixels tag)
    {
        CodecState state = decoder.Chunk as CodecState;
        CodecValue[] result = null;
        switch (tag) {
        case Pixels.JPEGTABLES:
            result = new CodecValue[2];
            result[0].Set(state.jpegTablesLength);
            result[1].Set(state.jpegTables);
            break;
        case Pixels.YCBCRSUBSAMPLING:
            // The subsampling is made consistent with the image data before the base handler
            // reports the field.
            FixupSubsampling(decoder);
            return base.__n3496aeffce24d363e2177d38(decoder, tag);
        case Pixels.JPEGQUALITY:
            result = new CodecValue[1];
            result[0].Set(state.jpegQuality);
            break;
        case Pixels.JPEGCOLORMODE:
            result = new CodecValue[1];
            result[0].Set(state.jpegColorMode);
            break;
        case Pixels.JPEGTABLESMODE:
            result = new CodecValue[1];
            result[0].Set(state.jpegTablesMode);
            break;
        case Pixels.FAXRECVPARAMS:
            result = new CodecValue[1];
            result[0].Set(state.faxRecvParams);
            break;
        case Pixels.FAXSUBADDRESS:
            result = new CodecValue[1];
            result[0].Set(state.faxSubAddress);
            break;
        case Pixels.FAXRECVTIME:
            result = new CodecValue[1];
            result[0].Set(state.faxRecvTime);
            break;
        case Pixels.FAXDCS:
            result = new CodecValue[1];
            result[0].Set(state.faxDcs);
            break;
        default:
            return base.__n3496aeffce24d363e2177d38(decoder, tag);
        }
        return result;
    }
    /// <summary>
    /// Fills in YCbCr subsampling from the image data when it was not given explicitly. It does so
    /// only when the shared check passes, the photometric is YCbCr, and it has not already been
    /// fetched. It reads the first tile or strip and then stores the state's horizontal and
    /// vertical sampling values as the field.
    /// </summary>
    private static void FixupSubsampling(PdmDecoder decoder)
    {
        CodecState state = decoder.Chunk as CodecState;
        state.InitializeLibrary(false, false);
        if (!state.common.__nb9f3949df4b700195c13eb93()) {
            return;
        }
        if (state.ycbcrSamplingFetched || decoder.Settings.Photometric != ColorSpace2.YCBCR) {
            return;
        }
        // The flag is set before the first tile or strip is read. A failed read is therefore not
        // retried on later queries, and the SetField call below does not repeat this work.
        state.ycbcrSamplingFetched = true;
        if (decoder.IsTiled()) {
            if (!decoder.FillTile(0)) {
                return;
            }
        }
        else if (!decoder.FillStrip(0)) {
            return;
        }
        decoder.SetField(Pixels.YCBCRSUBSAMPLING, new object[] {state.ycbcrHorizontalSampling, state.ycbcrVerticalSampling});
        // SampleRate is set to -1 after the subsampling field is updated.
        decoder.SampleRate = -1;
    }
}
/// <summary>
/// Holds an item's Id and DebuggerId as plain strings with no validation.
/// </summary>
internal sealed class ItemIdentity
{
    private string id;
    private string debuggerId;
    public string Id
    {
        get {
            return id;
        }
        set {
            id = value;
        }
    }
    public string DebuggerId
    {
        get {
            return debuggerId;
        }
        set {
            debuggerId = value;
        }
    }
}
/// <summary>
/// Carries the POST body of a request as a string.
/// </summary>
internal sealed class PostRequestInfo
{
    private string postData;
    public string PostData
    {
        get {
            return postData;
        }
        set {
            postData = value;
        }
    }
}
/// <summary>
/// Holds Categories and TransferMode as unvalidated strings.
/// </summary>
internal sealed class ResourceSettings
{
    private string categories;
    private string transferMode;
    public string Categories
    {
        get {
            return categories;
        }
        set {
            categories = value;
        }
    }
    public string TransferMode
    {
        get {
            return transferMode;
        }
        set {
            transferMode = value;
        }
    }
}
/// <summary>
/// Holds a response's request id, HTTP status code and headers. Headers and HeadersText are stored
/// independently, so setting one does not update the other.
/// </summary>
internal sealed class ServiceResponse
{
    private string requestId;
    private System.Net.HttpStatusCode statusCode;
    /// <summary>
    /// Stays null until assigned. Readers must handle a missing dictionary.
    /// </summary>
    private System.Collections.Generic.Dictionary<string, string> headers;
    private string headersText;
    public string RequestId
    {
        get {
            return requestId;
        }
        set {
            requestId = value;
        }
    }
    public System.Net.HttpStatusCode StatusCode
    {
        get {
            return statusCode;
        }
        set {
            statusCode = value;
        }
    }
    public System.Collections.Generic.Dictionary<string, string> Headers
    {
        get {
            return headers;
        }
        set {
            headers = value;
        }
    }
    public string HeadersText
    {
        get {
            return headersText;
        }
        set {
            headersText = value;
        }
    }
}
/// <summary>
/// Holds a session's id string.
/// </summary>
internal sealed class SessionInfo2
{
    private string sessionId;
    public string SessionId
    {
        get {
            return sessionId;
        }
        set {
            sessionId = value;
        }
    }
}
