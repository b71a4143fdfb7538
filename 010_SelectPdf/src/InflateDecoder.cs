/*
 * Decodes the literal/length and distance codes of one DEFLATE block into a circular output window
 * as a resumable state machine. Decode copies the input position and the shared bit buffer, bit
 * count and write position into locals, then writes them back with Store before every return and
 * before any call that reads them from the objects, so a call that runs out of input or window
 * space resumes exactly where it stopped. With at least 258 bytes of space and 10 input bytes, the
 * work goes to DecodeFast. The window is drained through state.khe when it fills and at block end.
 */
using System;

internal sealed class InflateDecoder {
    /// <summary>
    /// Indexed by a bit count n and ANDed with the bit buffer to keep its low n bits.
    /// </summary>
    private static readonly int[] inflateMask;
    /// <summary>
    /// Decode state: 0 starts a code, 1 reads a literal/length code, 2 its extra bits, 3 a distance
    /// code, 4 its extra bits, 5 copies a match, 6 writes a literal, 7 drains the window at block
    /// end, 8 means block done, 9 bad data. It persists across calls so decoding resumes where
    /// input or space ran out.
    /// </summary>
    private int mode;
    private int length;
    /// <summary>
    /// tree and treeIndex point at the table being walked in modes 1 and 3; treeIndex counts
    /// entries, each entry being three ints: op, bit length, value.
    /// </summary>
    private int[] tree;
    private int treeIndex;
    /// <summary>
    /// Bits to look up in the current table; it becomes the sub-table width when a code links to
    /// one.
    /// </summary>
    private int bitsNeeded;
    private int literal;
    /// <summary>
    /// Extra-bit count for the pending length or distance, taken from the low four bits of op.
    /// </summary>
    private int extraBits;
    private int distance;
    /// <summary>
    /// Root table widths, and below them the root tables, for literal/length and distance codes,
    /// set by Initialize and restored at the start of each code.
    /// </summary>
    private byte literalBits;
    private byte distanceBits;
    private int[] literalTree;
    private int literalTreeIndex;
    private int[] distanceTree;
    private int distanceTreeIndex;

    /// <summary>
    /// Must precede Decode for each block: it resets to mode 0 and records the root tables by
    /// reference.
    /// </summary>
    internal void Initialize(int lengthBits, int distBits, int[] lengthTree, int lengthTreeIndex, int[] distTree, int distTreeIndex, ZStream2 stream) {
        mode = 0;
        literalBits = (byte)lengthBits;
        distanceBits = (byte)distBits;
        literalTree = lengthTree;
        literalTreeIndex = lengthTreeIndex;
        distanceTree = distTree;
        distanceTreeIndex = distTreeIndex;
        tree = null;
    }

    /// <summary>
    /// Returns what state.khe gives back for the final result. result starts as the caller's value,
    /// is set to 0 once an input byte is consumed or a literal written, 1 at block end and -3 for
    /// an invalid code.
    /// </summary>
    internal int Decode(ZStream state, ZStream2 stream, int result) {
        int needed, tableIndex, op, copyFrom;
        int inputPos = stream.InputOffset;
        int available = stream.AvailableIn;
        int bitBuffer = state.kgu;
        int bitCount = state.kgt;
        int writePos = state.kgz;
        // Recomputed after every change of writePos, since FreeSpace depends on it and on the read
        // position.
        int space = FreeSpace(state, writePos);
        while (true) {
            switch (mode) {
                case 0:
                    // 258 is the longest DEFLATE match, so one fast-path code can never overrun
                    // the window, and 10 input bytes cover the bits a literal/length and distance
                    // pair can take.
                    if (space >= 258 && available >= 10) {
                        // Locals are stored first because DecodeFast reads the state from the
                        // objects, and reloaded afterwards; a result of 1 means end of block (mode
                        // 7), any other non-zero result bad data (mode 9).
                        Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                        result = DecodeFast(literalBits, distanceBits, literalTree, literalTreeIndex, distanceTree, distanceTreeIndex, state, stream);
                        inputPos = stream.InputOffset;
                        available = stream.AvailableIn;
                        bitBuffer = state.kgu;
                        bitCount = state.kgt;
                        writePos = state.kgz;
                        space = FreeSpace(state, writePos);
                        if (result != 0) {
                            mode = result == 1 ? 7 : 9;
                            continue;
                        }
                    }
                    // Slow path: start at the root of the literal/length table.
                    bitsNeeded = literalBits;
                    tree = literalTree;
                    treeIndex = literalTreeIndex;
                    mode = 1;
                    continue;
                case 1:
                    needed = bitsNeeded;
                    // Pulls whole bytes in above the bits already held until enough are buffered;
                    // with no input left the locals are saved and Decode returns in this mode, so
                    // the next call resumes here. Example: bitCount 3 and needed 12 loads two
                    // bytes, giving 19 bits.
                    for (; bitCount < needed; bitCount += 8) {
                        if (available != 0) {
                            result = 0;
                        } else {
                            Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                            return state.khe(stream, result);
                        }
                        available--;
                        bitBuffer |= (stream.InputBuffer[inputPos++] & 255) << bitCount;
                    }
                    // Entries are triples, hence the factor 3; the low needed bits pick the entry,
                    // whose bit length (slot 1) is dropped from the buffer before op (slot 0) is
                    // examined.
                    tableIndex = (treeIndex + (bitBuffer & inflateMask[needed])) * 3;
                    bitBuffer >>= tree[tableIndex + 1];
                    bitCount -= tree[tableIndex + 1];
                    op = tree[tableIndex];
                    // op 0 is a literal held in the value slot; bit 16 marks a length base with op
                    // & 15 extra bits; a clear bit 64 links to a sub-table of op bits starting
                    // value entries past the current entry; bit 32 marks end of block; anything
                    // else is an invalid code.
                    if (op == 0) {
                        literal = tree[tableIndex + 2];
                        mode = 6;
                        continue;
                    }
                    if ((op & 16) != 0) {
                        extraBits = op & 15;
                        length = tree[tableIndex + 2];
                        mode = 2;
                        continue;
                    }
                    if ((op & 64) == 0) {
                        bitsNeeded = op;
                        treeIndex = tableIndex / 3 + tree[tableIndex + 2];
                        continue;
                    }
                    if ((op & 32) != 0) {
                        mode = 7;
                        continue;
                    }
                    mode = 9;
                    stream.Message = StringTable.qdu(-1703400194);
                    result = -3;
                    Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                    return state.khe(stream, result);
                case 2:
                    needed = extraBits;
                    for (; bitCount < needed; bitCount += 8) {
                        if (available != 0) {
                            result = 0;
                        } else {
                            Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                            return state.khe(stream, result);
                        }
                        available--;
                        bitBuffer |= (stream.InputBuffer[inputPos++] & 255) << bitCount;
                    }
                    // Length is base plus extra bits. Example: base 11 with one extra bit of value
                    // 1 gives 12.
                    length += bitBuffer & inflateMask[needed];
                    bitBuffer >>= needed;
                    bitCount -= needed;
                    bitsNeeded = distanceBits;
                    tree = distanceTree;
                    treeIndex = distanceTreeIndex;
                    mode = 3;
                    continue;
                case 3:
                    needed = bitsNeeded;
                    for (; bitCount < needed; bitCount += 8) {
                        if (available != 0) {
                            result = 0;
                        } else {
                            Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                            return state.khe(stream, result);
                        }
                        available--;
                        bitBuffer |= (stream.InputBuffer[inputPos++] & 255) << bitCount;
                    }
                    tableIndex = (treeIndex + (bitBuffer & inflateMask[needed])) * 3;
                    bitBuffer >>= tree[tableIndex + 1];
                    bitCount -= tree[tableIndex + 1];
                    op = tree[tableIndex];
                    // The distance table has the same layout but no literal or end-of-block
                    // entries, so anything that is neither a base nor a link is invalid.
                    if ((op & 16) != 0) {
                        extraBits = op & 15;
                        distance = tree[tableIndex + 2];
                        mode = 4;
                        continue;
                    }
                    if ((op & 64) == 0) {
                        bitsNeeded = op;
                        treeIndex = tableIndex / 3 + tree[tableIndex + 2];
                        continue;
                    }
                    mode = 9;
                    stream.Message = StringTable.qdu(-1703400292);
                    result = -3;
                    Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                    return state.khe(stream, result);
                case 4:
                    needed = extraBits;
                    for (; bitCount < needed; bitCount += 8) {
                        if (available != 0) {
                            result = 0;
                        } else {
                            Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                            return state.khe(stream, result);
                        }
                        available--;
                        bitBuffer |= (stream.InputBuffer[inputPos++] & 255) << bitCount;
                    }
                    distance += bitBuffer & inflateMask[needed];
                    bitBuffer >>= needed;
                    bitCount -= needed;
                    mode = 5;
                    continue;
                case 5:
                    // A back-reference can reach before the window start; adding the window end
                    // (state.kgx) wraps it. Example: writePos 5, distance 10, window end 32768
                    // gives copyFrom 32763.
                    copyFrom = writePos - distance;
                    while (copyFrom < 0) {
                        copyFrom += state.kgx;
                    }
                    while (length != 0) {
                        // With no space, writePos first wraps to 0 if it sits at the window end
                        // and the read position is not 0; otherwise the window is flushed through
                        // khe and the check repeated. If it is still full, Decode returns in this
                        // mode with length holding the bytes left to copy.
                        if (space == 0) {
                            if (writePos == state.kgx && state.kgy != 0) {
                                writePos = 0;
                                space = FreeSpace(state, writePos);
                            }
                            if (space == 0) {
                                state.kgz = writePos;
                                result = state.khe(stream, result);
                                writePos = state.kgz;
                                space = FreeSpace(state, writePos);
                                if (writePos == state.kgx && state.kgy != 0) {
                                    writePos = 0;
                                    space = FreeSpace(state, writePos);
                                }
                                if (space == 0) {
                                    Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                                    return state.khe(stream, result);
                                }
                            }
                        }
                        // Byte-at-a-time copying lets a match overlapping its own output repeat
                        // correctly; copyFrom wraps at the window end.
                        state.kgw[writePos++] = state.kgw[copyFrom++];
                        space--;
                        if (copyFrom == state.kgx) {
                            copyFrom = 0;
                        }
                        length--;
                    }
                    mode = 0;
                    continue;
                case 6:
                    if (space == 0) {
                        if (writePos == state.kgx && state.kgy != 0) {
                            writePos = 0;
                            space = FreeSpace(state, writePos);
                        }
                        if (space == 0) {
                            state.kgz = writePos;
                            result = state.khe(stream, result);
                            writePos = state.kgz;
                            space = FreeSpace(state, writePos);
                            if (writePos == state.kgx && state.kgy != 0) {
                                writePos = 0;
                                space = FreeSpace(state, writePos);
                            }
                            if (space == 0) {
                                Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                                return state.khe(stream, result);
                            }
                        }
                    }
                    result = 0;
                    state.kgw[writePos++] = (byte)literal;
                    space--;
                    mode = 0;
                    continue;
                case 7:
                    // More than 7 buffered bits means a whole byte was read ahead; it is handed
                    // back to the input before the block ends.
                    if (bitCount > 7) {
                        bitCount -= 8;
                        available++;
                        inputPos--;
                    }
                    state.kgz = writePos;
                    result = state.khe(stream, result);
                    writePos = state.kgz;
                    // While the read and write positions differ, output is still pending, so
                    // Decode returns and re-enters this mode later; only a fully drained window
                    // reaches mode 8.
                    if (state.kgy != state.kgz) {
                        Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                        return state.khe(stream, result);
                    }
                    mode = 8;
                    continue;
                // Modes 8 and 9 are terminal: every further call returns 1 or -3 without reading
                // input.
                case 8:
                    result = 1;
                    Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                    return state.khe(stream, result);
                case 9:
                    result = -3;
                    Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                    return state.khe(stream, result);
                default:
                    result = -2;
                    Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                    return state.khe(stream, result);
            }
        }
    }

    internal void Reset(ZStream2 stream) {
    }

    /// <summary>
    /// Relies on the caller's guarantee of 258 bytes of space and 10 input bytes to read and write
    /// without limit checks, and loops while both still hold after each code. It returns 0 when
    /// they no longer hold, 1 at end of block or -3 for a bad code, always after giving back unused
    /// whole bytes from the bit buffer.
    /// </summary>
    internal int DecodeFast(int lengthBits, int distBits, int[] lengthTree, int lengthTreeIndex, int[] distTree, int distTreeIndex, ZStream state, ZStream2 stream) {
        int count, op, sourcePos, backDistance, tableOffset, tableBase, tableIndex;
        int[] table;
        int inputPos = stream.InputOffset;
        int available = stream.AvailableIn;
        int bitBuffer = state.kgu;
        int bitCount = state.kgt;
        int writePos = state.kgz;
        int space = FreeSpace(state, writePos);
        int lengthMask = inflateMask[lengthBits];
        int distMask = inflateMask[distBits];
        do {
            // 20 bits cover a length code plus its extra bits; 15 are topped up later for the
            // distance code. A literal found at the root is written straight out.
            for (; bitCount < 20; bitCount += 8) {
                available--;
                bitBuffer |= (stream.InputBuffer[inputPos++] & 255) << bitCount;
            }
            tableOffset = bitBuffer & lengthMask;
            table = lengthTree;
            tableBase = lengthTreeIndex;
            tableIndex = (tableBase + tableOffset) * 3;
            if ((op = table[tableIndex]) == 0) {
                bitBuffer >>= table[tableIndex + 1];
                bitCount -= table[tableIndex + 1];
                state.kgw[writePos++] = (byte)table[tableIndex + 2];
                space--;
                continue;
            }
            // Walks sub-table links until a length base, end of block, literal or invalid op is
            // found; each link adds the value and the next op bits to the offset from the root.
            while (true) {
                bitBuffer >>= table[tableIndex + 1];
                bitCount -= table[tableIndex + 1];
                if ((op & 16) != 0) {
                    op &= 15;
                    count = table[tableIndex + 2] + (bitBuffer & inflateMask[op]);
                    bitBuffer >>= op;
                    bitCount -= op;
                    for (; bitCount < 15; bitCount += 8) {
                        available--;
                        bitBuffer |= (stream.InputBuffer[inputPos++] & 255) << bitCount;
                    }
                    tableOffset = bitBuffer & distMask;
                    table = distTree;
                    tableBase = distTreeIndex;
                    tableIndex = (tableBase + tableOffset) * 3;
                    op = table[tableIndex];
                    while (true) {
                        bitBuffer >>= table[tableIndex + 1];
                        bitCount -= table[tableIndex + 1];
                        if ((op & 16) != 0)
                            break;
                        if ((op & 64) != 0) {
                            stream.Message = StringTable.qdu(-1703400292);
                            StoreReturningUnused(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                            return -3;
                        }
                        tableOffset += table[tableIndex + 2];
                        tableOffset += bitBuffer & inflateMask[op];
                        tableIndex = (tableBase + tableOffset) * 3;
                        op = table[tableIndex];
                    }
                    op &= 15;
                    for (; bitCount < op; bitCount += 8) {
                        available--;
                        bitBuffer |= (stream.InputBuffer[inputPos++] & 255) << bitCount;
                    }
                    backDistance = table[tableIndex + 2] + (bitBuffer & inflateMask[op]);
                    bitBuffer >>= op;
                    bitCount -= op;
                    // Space drops by the whole match before copying. Matches are at least 3 bytes,
                    // so two are copied unconditionally first.
                    space -= count;
                    // When the source lies before writePos without wrapping, copying is direct; a
                    // distance of 1 takes the byte-by-byte branch because the second byte depends
                    // on the first.
                    if (writePos >= backDistance) {
                        sourcePos = writePos - backDistance;
                        if (writePos - sourcePos > 0 && 2 > writePos - sourcePos) {
                            state.kgw[writePos++] = state.kgw[sourcePos++];
                            state.kgw[writePos++] = state.kgw[sourcePos++];
                            count -= 2;
                        } else {
                            Array.Copy(state.kgw, sourcePos, state.kgw, writePos, 2);
                            writePos += 2;
                            sourcePos += 2;
                            count -= 2;
                        }
                    } else {
                        // A source before the window start wraps to its end; if the match crosses
                        // the window end, the part up to the end is copied first and the rest
                        // continues from index 0. Example: window end 100, writePos 4, distance
                        // 10, count 8: source 94, six bytes from 94 to 99, then two from 0.
                        sourcePos = writePos - backDistance;
                        do {
                            sourcePos += state.kgx;
                        } while (sourcePos < 0);
                        op = state.kgx - sourcePos;
                        if (count > op) {
                            count -= op;
                            if (writePos - sourcePos > 0 && op > writePos - sourcePos) {
                                do {
                                    state.kgw[writePos++] = state.kgw[sourcePos++];
                                } while (--op != 0);
                            } else {
                                Array.Copy(state.kgw, sourcePos, state.kgw, writePos, op);
                                writePos += op;
                                sourcePos += op;
                                op = 0;
                            }
                            sourcePos = 0;
                        }
                    }
                    // When the source is less than count bytes behind the destination, bytes are
                    // copied one by one so the pattern repeats; Array.Copy would copy only the
                    // original bytes. Example: distance 2, count 5 after "ab" yields "ababa".
                    if (writePos - sourcePos > 0 && count > writePos - sourcePos) {
                        do {
                            state.kgw[writePos++] = state.kgw[sourcePos++];
                        } while (--count != 0);
                    } else {
                        Array.Copy(state.kgw, sourcePos, state.kgw, writePos, count);
                        writePos += count;
                        sourcePos += count;
                        count = 0;
                    }
                    break;
                }
                // Bit 64 with bit 32 is end of block; bit 64 alone is an invalid length code.
                if ((op & 64) != 0) {
                    if ((op & 32) != 0) {
                        StoreReturningUnused(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                        return 1;
                    }
                    stream.Message = StringTable.qdu(-1703400194);
                    StoreReturningUnused(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
                    return -3;
                }
                tableOffset += table[tableIndex + 2];
                tableOffset += bitBuffer & inflateMask[op];
                tableIndex = (tableBase + tableOffset) * 3;
                // A literal found in a sub-table is written and ends this code's walk.
                if ((op = table[tableIndex]) == 0) {
                    bitBuffer >>= table[tableIndex + 1];
                    bitCount -= table[tableIndex + 1];
                    state.kgw[writePos++] = (byte)table[tableIndex + 2];
                    space--;
                    break;
                }
            }
        } while (space >= 258 && available >= 10);
        StoreReturningUnused(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
        return 0;
    }

    private static int FreeSpace(ZStream state, int writePos) {
        // One slot before the read position is kept free so a full window differs from an empty
        // one. Example: window end 32768, read 100: writePos 50 gives 49, writePos 200 gives
        // 32568.
        return writePos < state.kgy ? state.kgy - writePos - 1 : state.kgx - writePos;
    }

    private static void Store(ZStream state, ZStream2 stream, int bitBuffer, int bitCount, int available, int inputPos, int writePos) {
        state.kgu = bitBuffer;
        state.kgt = bitCount;
        stream.AvailableIn = available;
        // TotalIn grows by the bytes consumed since the offset was last stored, so storing twice
        // with the same position adds nothing.
        stream.TotalIn += inputPos - stream.InputOffset;
        stream.InputOffset = inputPos;
        state.kgz = writePos;
    }

    private static void StoreReturningUnused(ZStream state, ZStream2 stream, int bitBuffer, int bitCount, int available, int inputPos, int writePos) {
        // Gives back whole bytes still in the bit buffer, but never more than this call consumed.
        // Example: 5 bytes consumed with 20 bits held gives back 2, leaving 4 bits and moving
        // inputPos back by 2.
        int unused = stream.AvailableIn - available;
        unused = bitCount >> 3 < unused ? bitCount >> 3 : unused;
        available += unused;
        inputPos -= unused;
        bitCount -= unused << 3;
        Store(state, stream, bitBuffer, bitCount, available, inputPos, writePos);
    }
}
