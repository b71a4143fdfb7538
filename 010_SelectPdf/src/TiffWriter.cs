/// <summary>
/// Decodes DEFLATE-style compressed data into a circular output window, and holds cipher settings.
/// It also compares coded values, swaps font programs in document sections, packs 64-bit big-endian
/// numbers and renders sections to text. InflateCodes is a resumable state machine: Process copies
/// the shared window and stream cursors into locals and hands long runs to InflateFast when there
/// is enough headroom. It writes the cursors back through StoreState before every outside call or
/// return, so the next call resumes where input or output ran short. ReferenceResolver.Execute
/// checks the PDF/A rules first, then lets the resolver replace font values section by section, and
/// only afterwards writes cmap entries and resets fallback info. The other classes stand alone and
/// share no state.
/// </summary>
internal sealed class InflateCodes {
    /// <summary>
    /// InflateMask[n] keeps the low n bits of a value; for example InflateMask[5] is 31, so
    /// bitBuffer &amp; InflateMask[5] takes the next five code bits.
    /// </summary>
    private static readonly int[] InflateMask = new int[]{0, 1, 3, 7, 15, 31, 63, 127, 255, 511, 1023, 2047, 4095, 8191, 16383, 32767, 65535};
    private const int Start = 0;
    private const int Len = 1;
    private const int LenExt = 2;
    private const int Dist = 3;
    private const int DistExt = 4;
    private const int CopyBytes = 5;
    private const int Literal = 6;
    private const int Wash = 7;
    private const int End = 8;
    private const int BadCode = 9;
    /// <summary>
    /// Current step, one of the constants above; it persists between Process calls so a decode that
    /// stops for lack of input or output space resumes in the same step.
    /// </summary>
    private int mode;
    private int len;
    /// <summary>
    /// Table and starting entry used by the Len or Dist step; they move from the top-level table
    /// into a subtable when an entry links onward.
    /// </summary>
    private int[] tree;
    private int treeIndex;
    /// <summary>
    /// Number of bits the Len or Dist step must have buffered before it looks up the next entry.
    /// </summary>
    private int need;
    /// <summary>
    /// lit holds the literal awaiting output, get the count of extra bits to read next, and dist
    /// the copy distance; len above is the copy length, counted down while bytes are copied.
    /// </summary>
    private int lit;
    private int get;
    private int dist;
    /// <summary>
    /// Bit widths of the first lookup in the literal/length and distance tables.
    /// </summary>
    private byte lbits;
    private byte dbits;
    /// <summary>
    /// Tables are flat arrays of three ints per entry: an operation, the bits it consumes, then a
    /// value, base or subtable offset; the index fields give each table's first entry.
    /// </summary>
    private int[] ltree;
    private int ltreeIndex;
    private int[] dtree;
    private int dtreeIndex;
    /// <summary>
    /// Must run before Process for each block; it returns the machine to Start and drops any
    /// subtable position left from before.
    /// </summary>
    internal void Init(int literalBits, int distanceBits, int[] literalTree, int literalTreeIndex, int[] distanceTree, int distanceTreeIndex, DeflateStream stream) {
        mode = Start;
        lbits = (byte)literalBits;
        dbits = (byte)distanceBits;
        ltree = literalTree;
        ltreeIndex = literalTreeIndex;
        dtree = distanceTree;
        dtreeIndex = distanceTreeIndex;
        tree = null;
    }
    /// <summary>
    /// Counts bytes writable from writeIndex: up to one before adwb when writing behind it,
    /// otherwise up to adwa. With adwb 100 and writeIndex 50 the result is 49; with writeIndex 200
    /// and adwa 32768 it is 32568.
    /// </summary>
    private static int FreeSpace(WindowBuffer window, int writeIndex) {
        return writeIndex < window.adwb ? window.adwb - writeIndex - 1 : window.adwa - writeIndex;
    }
    /// <summary>
    /// Adds the bytes consumed since the last store to TotalInBytes, so InputOffset must still hold
    /// the previous position when this runs.
    /// </summary>
    private static void StoreState(WindowBuffer window, DeflateStream stream, int bitBuffer, int bitCount, int available, int inputIndex, int writeIndex) {
        window.advx = bitBuffer;
        window.advw = bitCount;
        stream.AvailableInput = available;
        stream.TotalInBytes += inputIndex - stream.InputOffset;
        stream.InputOffset = inputIndex;
        window.adwc = writeIndex;
    }
    /// <summary>
    /// Whole bytes still in the bit buffer were read ahead; this returns them to the input, but
    /// never more than were taken during this call. With 21 buffered bits and 3 bytes read, 2 bytes
    /// go back and 5 bits stay.
    /// </summary>
    private static void ReturnUnusedInput(WindowBuffer window, DeflateStream stream, int bitBuffer, int bitCount, int available, int inputIndex, int writeIndex) {
        int unused = stream.AvailableInput - available;
        unused = bitCount >> 3 < unused ? bitCount >> 3 : unused;
        available += unused;
        inputIndex -= unused;
        bitCount -= unused << 3;
        StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
    }
    /// <summary>
    /// Runs the steps until the block ends, a code is invalid, or input or output runs out, passing
    /// the result through window.adwh on every exit: 1 at end of block, -3 for an invalid code, -2
    /// for an unknown step.
    /// </summary>
    internal int Process(WindowBuffer window, DeflateStream stream, int result) {
        int inputIndex = stream.InputOffset;
        int available = stream.AvailableInput;
        int bitBuffer = window.advx;
        int bitCount = window.advw;
        int writeIndex = window.adwc;
        int space = FreeSpace(window, writeIndex);
        int needed;
        int tableIndex;
        int entry;
        int copyFrom;
        while (true) {
            switch (mode) {
            case Start:
                // InflateFast reads input and writes output without checking either, so it runs
                // only with at least 258 bytes of room and 10 input bytes; otherwise decoding goes
                // one symbol at a time.
                if (space >= 258 && available >= 10) {
                    // Cursors are stored first because InflateFast reads them from the window and
                    // stream, and they are reloaded from there afterwards.
                    StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                    result = InflateFast((int)lbits, (int)dbits, ltree, ltreeIndex, dtree, dtreeIndex, window, stream);
                    inputIndex = stream.InputOffset;
                    available = stream.AvailableInput;
                    bitBuffer = window.advx;
                    bitCount = window.advw;
                    writeIndex = window.adwc;
                    space = FreeSpace(window, writeIndex);
                    if (result != 0) {
                        // 1 from the fast path means end of block, which goes to Wash; any other
                        // non-zero value is an invalid code.
                        mode = result == 1 ? Wash : BadCode;
                        break;
                    }
                }
                need = lbits;
                tree = ltree;
                treeIndex = ltreeIndex;
                mode = Len;
                break;
            case Len:
                needed = need;
                // Pulls bytes into the bit buffer until enough bits exist; when input runs out the
                // state is saved and the call returns, and re-entry repeats this loop with need
                // intact. result becomes 0 once a byte is consumed.
                while (bitCount < needed) {
                    if (available == 0) {
                        StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                        return window.adwh(stream, result);
                    }
                    result = 0;
                    available--;
                    bitBuffer |= (stream.InputBuffer[inputIndex++] & 255) << bitCount;
                    bitCount += 8;
                }
                // Looks up the entry at the table base plus the low need bits; with treeIndex 0
                // and low bits 419 the entry starts at element 1257.
                tableIndex = (treeIndex + (bitBuffer & InflateMask[needed])) * 3;
                bitBuffer >>= tree[tableIndex + 1];
                bitCount -= tree[tableIndex + 1];
                entry = tree[tableIndex];
                // Entry 0 is a literal; bit 16 marks a length base with entry&15 extra bits; bit
                // 64 clear marks a link to a subtable; bits 64 and 32 together end the block;
                // anything else is invalid.
                if (entry == 0) {
                    lit = tree[tableIndex + 2];
                    mode = Literal;
                    break;
                }
                if ((entry & 16) != 0) {
                    get = entry & 15;
                    len = tree[tableIndex + 2];
                    mode = LenExt;
                    break;
                }
                if ((entry & 64) == 0) {
                    need = entry;
                    // The subtable starts at the current entry's position plus its offset; the
                    // entry value becomes the bit count for the next lookup, and mode stays Len.
                    treeIndex = tableIndex / 3 + tree[tableIndex + 2];
                    break;
                }
                if ((entry & 32) != 0) {
                    mode = Wash;
                    break;
                }
                mode = BadCode;
                stream.Message = "invalid literal/length code";
                result = -3;
                StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                return window.adwh(stream, result);
            case LenExt:
                needed = get;
                while (bitCount < needed) {
                    if (available == 0) {
                        StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                        return window.adwh(stream, result);
                    }
                    result = 0;
                    available--;
                    bitBuffer |= (stream.InputBuffer[inputIndex++] & 255) << bitCount;
                    bitCount += 8;
                }
                // Adds the extra bits to the length base, then switches to the distance table for
                // the next code.
                len += bitBuffer & InflateMask[needed];
                bitBuffer >>= needed;
                bitCount -= needed;
                need = dbits;
                tree = dtree;
                treeIndex = dtreeIndex;
                mode = Dist;
                break;
            case Dist:
                needed = need;
                while (bitCount < needed) {
                    if (available == 0) {
                        StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                        return window.adwh(stream, result);
                    }
                    result = 0;
                    available--;
                    bitBuffer |= (stream.InputBuffer[inputIndex++] & 255) << bitCount;
                    bitCount += 8;
                }
                tableIndex = (treeIndex + (bitBuffer & InflateMask[needed])) * 3;
                bitBuffer >>= tree[tableIndex + 1];
                bitCount -= tree[tableIndex + 1];
                entry = tree[tableIndex];
                // Distance entries have no literal or end case: only a base with extra bits, a
                // subtable link, or an invalid code.
                if ((entry & 16) != 0) {
                    get = entry & 15;
                    dist = tree[tableIndex + 2];
                    mode = DistExt;
                    break;
                }
                if ((entry & 64) == 0) {
                    need = entry;
                    treeIndex = tableIndex / 3 + tree[tableIndex + 2];
                    break;
                }
                mode = BadCode;
                stream.Message = "invalid distance code";
                result = -3;
                StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                return window.adwh(stream, result);
            case DistExt:
                needed = get;
                while (bitCount < needed) {
                    if (available == 0) {
                        StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                        return window.adwh(stream, result);
                    }
                    result = 0;
                    available--;
                    bitBuffer |= (stream.InputBuffer[inputIndex++] & 255) << bitCount;
                    bitCount += 8;
                }
                dist += bitBuffer & InflateMask[needed];
                bitBuffer >>= needed;
                bitCount -= needed;
                mode = CopyBytes;
                break;
            case CopyBytes:
                // The source lies dist bytes behind the write position, wrapping around the window
                // end.
                copyFrom = writeIndex - dist;
                while (copyFrom < 0) {
                    copyFrom += window.adwa;
                }
                // Copies one byte at a time so a distance shorter than the length repeats freshly
                // written bytes; distance 1 with length 4 writes the previous byte four times.
                while (len != 0) {
                    if (space == 0) {
                        // At the window end, writing wraps to the start when adwb is not 0.
                        if (writeIndex == window.adwa && window.adwb != 0) {
                            writeIndex = 0;
                            space = FreeSpace(window, writeIndex);
                        }
                        // Still full: output is flushed via window.adwh and space recomputed; if
                        // there is still no room the state is saved with mode CopyBytes and the
                        // remaining len, so the copy continues on the next call.
                        if (space == 0) {
                            window.adwc = writeIndex;
                            result = window.adwh(stream, result);
                            writeIndex = window.adwc;
                            space = FreeSpace(window, writeIndex);
                            if (writeIndex == window.adwa && window.adwb != 0) {
                                writeIndex = 0;
                                space = FreeSpace(window, writeIndex);
                            }
                            if (space == 0) {
                                StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                                return window.adwh(stream, result);
                            }
                        }
                    }
                    window.advz[writeIndex++] = window.advz[copyFrom++];
                    space--;
                    // The source wraps independently of the write position.
                    if (copyFrom == window.adwa) {
                        copyFrom = 0;
                    }
                    len--;
                }
                mode = Start;
                break;
            case Literal:
                // Same room check as CopyBytes; returning leaves mode Literal so the pending lit
                // byte is written on the next call.
                if (space == 0) {
                    if (writeIndex == window.adwa && window.adwb != 0) {
                        writeIndex = 0;
                        space = FreeSpace(window, writeIndex);
                    }
                    if (space == 0) {
                        window.adwc = writeIndex;
                        result = window.adwh(stream, result);
                        writeIndex = window.adwc;
                        space = FreeSpace(window, writeIndex);
                        if (writeIndex == window.adwa && window.adwb != 0) {
                            writeIndex = 0;
                            space = FreeSpace(window, writeIndex);
                        }
                        if (space == 0) {
                            StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                            return window.adwh(stream, result);
                        }
                    }
                }
                result = 0;
                window.advz[writeIndex++] = (byte)lit;
                space--;
                mode = Start;
                break;
            case Wash:
                // More than 7 buffered bits means a whole byte was read ahead; it is given back to
                // the input.
                if (bitCount > 7) {
                    bitCount -= 8;
                    available++;
                    inputIndex--;
                }
                // Flushes output; the block counts as ended only once adwb equals adwc after the
                // flush, otherwise the call returns and Wash runs again next time.
                window.adwc = writeIndex;
                result = window.adwh(stream, result);
                writeIndex = window.adwc;
                space = FreeSpace(window, writeIndex);
                if (window.adwb != window.adwc) {
                    StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                    return window.adwh(stream, result);
                }
                mode = End;
                break;
            case End:
                // End and BadCode keep returning the same result on later calls until Init resets
                // the mode.
                result = 1;
                StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                return window.adwh(stream, result);
            case BadCode:
                result = -3;
                StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                return window.adwh(stream, result);
            default:
                result = -2;
                StoreState(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                return window.adwh(stream, result);
            }
        }
    }
    internal void Reset(DeflateStream stream) {
    }
    /// <summary>
    /// Decodes symbols in a tight loop on local cursors while at least 258 bytes of room and 10
    /// input bytes remain. It returns 0 when that headroom runs out, 1 at end of block and -3 on an
    /// invalid code. Every exit first returns unread bytes and stores the cursors.
    /// </summary>
    internal int InflateFast(int literalBits, int distanceBits, int[] literalTree, int literalTreeIndex, int[] distanceTree, int distanceTreeIndex, WindowBuffer window, DeflateStream stream) {
        int inputIndex = stream.InputOffset;
        int available = stream.AvailableInput;
        int bitBuffer = window.advx;
        int bitCount = window.advw;
        int writeIndex = window.adwc;
        int space = FreeSpace(window, writeIndex);
        int literalMask = InflateMask[literalBits];
        int distanceMask = InflateMask[distanceBits];
        int[] table;
        int tableBase;
        int tableIndex;
        int code;
        int entry;
        int length;
        int distance;
        int from;
        do {
            // Tops the bit buffer up to at least 20 bits; available is decremented without a test,
            // relying on the entry condition.
            while (bitCount < 20) {
                available--;
                bitBuffer |= (stream.InputBuffer[inputIndex++] & 255) << bitCount;
                bitCount += 8;
            }
            // Same table layout and flags as in Process; a subtable link adds its offset and the
            // next entry-width bits to code, and the loop ends at a literal or a length base.
            code = bitBuffer & literalMask;
            table = literalTree;
            tableBase = literalTreeIndex;
            tableIndex = (tableBase + code) * 3;
            entry = table[tableIndex];
            while (true) {
                bitBuffer >>= table[tableIndex + 1];
                bitCount -= table[tableIndex + 1];
                if (entry == 0 || (entry & 16) != 0) {
                    break;
                }
                // Bit 64 with bit 32 ends the block; bit 64 alone is an invalid code.
                if ((entry & 64) != 0) {
                    if ((entry & 32) != 0) {
                        ReturnUnusedInput(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                        return 1;
                    }
                    stream.Message = "invalid literal/length code";
                    ReturnUnusedInput(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                    return -3;
                }
                code += table[tableIndex + 2];
                code += bitBuffer & InflateMask[entry];
                tableIndex = (tableBase + code) * 3;
                entry = table[tableIndex];
            }
            // A literal is written directly; room for it is guaranteed by the loop condition.
            if (entry == 0) {
                window.advz[writeIndex++] = (byte)table[tableIndex + 2];
                space--;
                continue;
            }
            // Keeps only the extra-bit count and adds that many bits to the length base.
            entry &= 15;
            length = table[tableIndex + 2] + (bitBuffer & InflateMask[entry]);
            bitBuffer >>= entry;
            bitCount -= entry;
            // 15 bits cover the first distance lookup; extra bits are topped up separately below.
            while (bitCount < 15) {
                available--;
                bitBuffer |= (stream.InputBuffer[inputIndex++] & 255) << bitCount;
                bitCount += 8;
            }
            code = bitBuffer & distanceMask;
            table = distanceTree;
            tableBase = distanceTreeIndex;
            tableIndex = (tableBase + code) * 3;
            entry = table[tableIndex];
            while (true) {
                bitBuffer >>= table[tableIndex + 1];
                bitCount -= table[tableIndex + 1];
                if ((entry & 16) != 0) {
                    break;
                }
                if ((entry & 64) != 0) {
                    stream.Message = "invalid distance code";
                    ReturnUnusedInput(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
                    return -3;
                }
                code += table[tableIndex + 2];
                code += bitBuffer & InflateMask[entry];
                tableIndex = (tableBase + code) * 3;
                entry = table[tableIndex];
            }
            entry &= 15;
            // Distance extra bits may exceed what is buffered, so the buffer is refilled for them.
            while (bitCount < entry) {
                available--;
                bitBuffer |= (stream.InputBuffer[inputIndex++] & 255) << bitCount;
                bitCount += 8;
            }
            distance = table[tableIndex + 2] + (bitBuffer & InflateMask[entry]);
            bitBuffer >>= entry;
            bitCount -= entry;
            // Room is charged for the whole copy in advance.
            space -= length;
            // The source lies wholly before the write position; two bytes are copied first, one at
            // a time when the distance is 1, so the second byte copies the first one just written.
            if (writeIndex >= distance) {
                from = writeIndex - distance;
                if (writeIndex - from > 0 && 2 > writeIndex - from) {
                    window.advz[writeIndex++] = window.advz[from++];
                    window.advz[writeIndex++] = window.advz[from++];
                    length -= 2;
                } else {
                    System.Array.Copy(window.advz, from, window.advz, writeIndex, 2);
                    writeIndex += 2;
                    from += 2;
                    length -= 2;
                }
            } else {
                // Otherwise the source starts in the previous pass of the window: adwa is added
                // until it is non-negative, and entry is reused as the byte count up to the window
                // end.
                from = writeIndex - distance;
                do {
                    from += window.adwa;
                } while (from < 0);
                entry = window.adwa - from;
                // When the copy runs past the window end, the part up to the end is copied first
                // and the source restarts at 0.
                if (length > entry) {
                    length -= entry;
                    if (writeIndex - from > 0 && entry > writeIndex - from) {
                        do {
                            window.advz[writeIndex++] = window.advz[from++];
                        } while (--entry != 0);
                    } else {
                        System.Array.Copy(window.advz, from, window.advz, writeIndex, entry);
                        writeIndex += entry;
                        from += entry;
                        entry = 0;
                    }
                    from = 0;
                }
            }
            // Array.Copy on overlapping ranges of one array acts as if the source were read first,
            // which would not repeat newly written bytes, so a byte loop is used when the source
            // is less than length bytes behind.
            if (writeIndex - from > 0 && length > writeIndex - from) {
                do {
                    window.advz[writeIndex++] = window.advz[from++];
                } while (--length != 0);
            } else {
                System.Array.Copy(window.advz, from, window.advz, writeIndex, length);
                writeIndex += length;
                from += length;
                length = 0;
            }
        } while (space >= 258 && available >= 10);
        // Headroom is gone; Process carries on one symbol at a time.
        ReturnUnusedInput(window, stream, bitBuffer, bitCount, available, inputIndex, writeIndex);
        return 0;
    }
}
/// <summary>
/// Holds one of two setups, either key, IV and size or chain pieces with indexes, plus flags; each
/// Configure method clears the other setup first and returns this for chaining.
/// </summary>
public sealed class CipherSettings2 {
    protected internal int flags;
    protected internal byte[] key;
    protected internal byte[] iv;
    protected internal int size;
    protected internal ChainElement[] pieces;
    protected internal int[] indexes;
    /// <summary>
    /// The key and IV arrays are stored by reference, not copied. A null IV is replaced with 16
    /// bytes from the system cryptographic random generator, so two calls with a null IV get
    /// different IVs.
    /// </summary>
    public CipherSettings2 Configure(byte[] key, byte[] iv, int size, int flags) {
        this.Clear();
        this.key = key;
        if (iv != null) {
            this.iv = iv;
        } else {
            this.iv = new byte[16];
            FillRandom(this.iv);
        }
        this.size = size;
        this.flags = flags;
        return this;
    }
    /// <summary>
    /// Clear drops key and IV, so HasIv is false afterwards, while size keeps any earlier value
    /// because Clear does not reset it.
    /// </summary>
    public CipherSettings2 ConfigurePieces(ChainElement[] pieces, int[] indexes, int flags) {
        this.Clear();
        this.pieces = pieces;
        this.indexes = indexes;
        this.flags = flags;
        return this;
    }
    /// <summary>
    /// Tells which setup is present; after ConfigurePieces HasIv is false, and after Configure
    /// HasPieces is false.
    /// </summary>
    internal bool HasIv() {
        return iv != null;
    }
    internal bool HasPieces() {
        return pieces != null;
    }
    /// <summary>
    /// size and flags are left alone; both Configure methods set flags themselves.
    /// </summary>
    private void Clear() {
        pieces = null;
        indexes = null;
        key = null;
        iv = null;
    }
    private static void FillRandom(byte[] buffer) {
        System.Security.Cryptography.RandomNumberGenerator generator = System.Security.Cryptography.RandomNumberGenerator.Create();
        generator.GetBytes(buffer);
    }
}
/// <summary>
/// Pairs an integer code with an ElementContext target; equality and hashing use both, so an
/// instance used as a dictionary key must not have its target changed while stored.
/// </summary>
internal class CodedValue {
    protected internal int code;
    protected internal ElementContext target;
    public CodedValue(int code, ElementContext target) {
        this.code = code;
        this.target = target;
    }
    public virtual int GetCode() {
        return code;
    }
    public virtual ElementContext GetTarget() {
        return target;
    }
    public virtual void SetTarget(ElementContext target) {
        this.target = target;
    }
    /// <summary>
    /// MemberwiseClone copies the code, then the target is replaced by the result of target.jht();
    /// a null target throws here.
    /// </summary>
    public virtual CodedValue Clone() {
        CodedValue copy = (CodedValue)MemberwiseClone();
        copy.target = target.jht();
        return copy;
    }
    /// <summary>
    /// Only the exact same runtime type can compare equal, so a subclass instance never equals a
    /// base instance; targets are compared with target.xxi, and a null target throws.
    /// </summary>
    public override bool Equals(object obj) {
        if (obj == null || GetType() != obj.GetType()) {
            return false;
        }
        CodedValue other = (CodedValue)obj;
        return code == other.code && target.xxi(other.target);
    }
    /// <summary>
    /// Mixes the code with the target's hash code through HashCodeBuilder, matching the two fields
    /// Equals compares.
    /// </summary>
    public override int GetHashCode() {
        HashCodeBuilder builder = new HashCodeBuilder();
        builder.Add(code).Add(target.GetHashCode());
        return builder.GetHashCode();
    }
    /// <summary>
    /// Formats the target text and the code with a backslash between them.
    /// </summary>
    public override string ToString() {
        return MessageFormatter.abzr("{0}\\{1}", new object[]{target.ToString(), code});
    }
}
internal sealed partial class ReferenceResolver : BuilderBase {
    /// <summary>
    /// Set by SetResolver; when null, Execute skips the whole step.
    /// </summary>
    private IRenderer resolver;
    /// <summary>
    /// Walks every section, lets the resolver replace each child font, linked resources and some
    /// subtype lists, then calls the resolver once more; replacement is tested by reference, so
    /// getting the same object back leaves the document unchanged.
    /// </summary>
    private void SelectFonts(Context context, ErrorLog log) {
        // Sections are numbered from 1 through context.hvq() inclusive.
        for (int sectionIndex = 1; sectionIndex <= context.hvq(); sectionIndex++) {
            Section section = context.hvm(sectionIndex);
            // The section's own value goes to the resolver before any of its child fonts.
            resolver.lwg((Value)section.lqq(), log);
            for (int fontIndex = 0; fontIndex < section.GetChildCount(); fontIndex++) {
                AttributeNode font = section.GetChildAt(fontIndex);
                try {
                    AttributeNode selected = resolver.lwg(font, section.GetLayoutFrame(), log);
                    if ((object)selected != (object)font) {
                        // A section with a single font stores the replacement directly under aeox;
                        // otherwise the list under aeox is updated at the same index.
                        if (section.GetChildCount() == 1) {
                            section.SetValue(AttributeKey.aeox, (Value)selected);
                        } else {
                            section.lqq().aags(AttributeKey.aeox).wld(fontIndex, (Value)selected);
                        }
                        log.wlt(AccessLevel.Basic, "Selected font program {0}", font.adqh());
                    }
                } catch (ConfigurationException) {
                    throw;
                } catch (System.Exception) {
                    log.wlt(AccessLevel.Premium, "Couldn't get font program for font {0}; substituting font", font.adqh());
                }
            }
            foreach (ElementScope scope in section.GetLinks()) {
                AttributeSet resources = scope.fus();
                if (resources != null) {
                    // Each linked scope's resources are passed to wnt for three keys; scopes
                    // without resources skip this.
                    wnt(resources, AttributeKey.afat, log);
                    wnt(resources, AttributeKey.afft, log);
                    wnt(resources, AttributeKey.aepk, log);
                }
                AttributeKey subtype = scope.fuj();
                // Only scopes of these five subtypes have their aewo list passed to the resolver,
                // and the list is written back only when a different object comes back.
                if (AttributeKey.aeyr.Equals((object)subtype) || AttributeKey.afjc.Equals((object)subtype) || AttributeKey.aeny.Equals((object)subtype) || AttributeKey.afeq.Equals((object)subtype) || AttributeKey.afer.Equals((object)subtype)) {
                    NodeList list = scope.lqq().aags(AttributeKey.aewo);
                    if (list != null) {
                        NodeList replaced = resolver.lwg(list);
                        if ((object)replaced != (object)list) {
                            scope.lqq().aagt(AttributeKey.aewo, (Value)replaced);
                        }
                    }
                }
            }
        }
        // The closing resolver call also rethrows configuration errors and only logs anything
        // else.
        try {
            resolver.lwg(log);
            log.wlt(AccessLevel.Basic, "Font program selection finished");
        } catch (ConfigurationException) {
            throw;
        } catch (System.Exception) {
            log.wlt(AccessLevel.Premium, "Couldn't select font program for font {0}; substituting font");
        }
    }
    /// <summary>
    /// Returns the replacement font, or null when the resolver returns the same font or fails with
    /// anything but a ConfigurationException, so callers must read null as keep the original.
    /// </summary>
    private AttributeNode SelectFont(AttributeNode font, ErrorLog log) {
        try {
            resolver.lwg((Value)font, log);
            AttributeNode selected = resolver.lwg(font, (LayoutFrame)null, log);
            if ((object)font != (object)selected) {
                log.wlt(AccessLevel.Basic, "Selected font program {0}", font.adqh());
                return selected;
            }
        } catch (ConfigurationException) {
            throw;
        } catch (System.Exception) {
            log.wlt(AccessLevel.Premium, "Couldn't select font program for font {0}; substituting font", font.adqh());
        }
        return null;
    }
    public IRenderer GetResolver() {
        return resolver;
    }
    /// <summary>
    /// Reports PDF/A when the context's afaf metadata parses and pw.hru returns non-null for it;
    /// missing metadata or a RecordException while parsing gives false.
    /// </summary>
    private bool IsPdfA(Context context) {
        AttributeNode metadata = context.hwb().lqq().aagv(AttributeKey.afaf);
        if (metadata == null) {
            return false;
        }
        try {
            return pw.hru(SharedProvider.LoadFromBytes(metadata.tiy())) != null;
        } catch (RecordException) {
            return false;
        }
    }
    /// <summary>
    /// Order matters: the PDF/A rules are checked before wnu and font selection run, so
    /// configuration errors surface before any font is replaced, and cmap and fallback data are
    /// written last.
    /// </summary>
    protected internal override void Execute(Context context, ErrorLog log) {
        if (resolver == null) {
            log.wlt(AccessLevel.Standard, "No font selection set, selection step skipped");
            return;
        }
        ResourceHolder holder;
        bool pdfA;
        // Empty collections are registered in the log under fixed names, along with the PDF/A
        // flag, before any selection runs.
        System.Collections.Generic.Stack<AttributeSet> embeddedFontStack = new System.Collections.Generic.Stack<AttributeSet>();
        System.Collections.Generic.ICollection<OrderedEntry> embeddedFontList = new System.Collections.Generic.HashSet<OrderedEntry>();
        System.Collections.Generic.Stack<LayoutFrame> alphabets = new System.Collections.Generic.Stack<LayoutFrame>();
        log.wlt("embFontStack", (object)embeddedFontStack);
        log.wlt("embFontList", (object)embeddedFontList);
        log.wlt("alphabetsSet", (object)alphabets);
        pdfA = IsPdfA(context);
        log.wlt("pdfa", (object)pdfA);
        holder = resolver.lwg();
        // For PDF/A, a source equal to amf.NORMAL without a fallback target is rejected, and so is
        // a fallback target whose aaho value is not aevp.
        if (pdfA) {
            if (holder.GetSource() == amf.NORMAL && holder.GetTarget() == null) {
                throw new ConfigurationException("Only embedded fonts are allowed in PDF/A. Enable performedFontSelection to make it happened.");
            }
        }
        if (pdfA && holder.GetTarget() != null && !AttributeKey.aevp.Equals((object)holder.GetTarget().aaho())) {
            throw new ConfigurationException("Only Arimo and Times New Roman are supported with PDF/A as fallback fonts.");
        }
        wnu(context, log);
        SelectFonts(context, log);
        // The cmap entries are written only for PDF/A with a source equal to 0.
        if (pdfA && holder.GetSource() == 0) {
            WriteCmap(context, log);
        }
        ResetFallbackInfo(context, log);
    }
    /// <summary>
    /// Reached only for PDF/A, where IsPdfA has already confirmed the metadata exists, so metadata
    /// is not null here; after the four appends the store goes back through context.hvl, and a
    /// RecordException is only logged.
    /// </summary>
    private void WriteCmap(Context context, ErrorLog log) {
        AttributeNode metadata = context.hwb().lqq().aagv(AttributeKey.afaf);
        try {
            IDataStore store = SharedProvider.LoadFromBytes(metadata.tiy());
            log.wlt(AccessLevel.Standard, "OpenType cmap written to standard 3,0");
            store.Append("cmap", "\x0001");
            store.Append("cmap", "\x0000");
            store.Append("cmap", "\x0003");
            store.Append("cmap", "\x0000");
            context.hvl(store);
        } catch (RecordException) {
            log.wlt(AccessLevel.Premium, "Could not write OpenType cmap to standard 3,0");
        }
    }
    /// <summary>
    /// Does nothing unless the resolver has a fallback target and the context has an afcz list;
    /// that list is then reworked with the fallback's value.
    /// </summary>
    private void ResetFallbackInfo(Context context, ErrorLog log) {
        ServiceDescriptor fallback = resolver.lwg().GetTarget();
        if (fallback == null) {
            return;
        }
        NodeList info = context.hwb().lqq().aags(AttributeKey.afcz);
        if (info == null) {
            return;
        }
        info.piq();
        info.piq((Value)fallback.lqq());
        log.wlt(AccessLevel.Basic, "L2F dictionary in CIDSystemInfo dictionary reinitialized (Identity/Identity/0)");
    }
    /// <summary>
    /// Passing null disables the step, since Execute returns early without a resolver.
    /// </summary>
    public ReferenceResolver SetResolver(IRenderer resolver) {
        this.resolver = resolver;
        return this;
    }
}
/// <summary>
/// Converts between 64-bit values and eight bytes, most significant first.
/// </summary>
internal sealed class BigEndianCodec : Packet {
    /// <summary>
    /// 0x0102030405060708 becomes bytes 01 02 03 04 05 06 07 08; negative values keep their
    /// two's-complement bits.
    /// </summary>
    protected static byte[] ToBigEndianBytes(long value) {
        byte[] bytes = new byte[8];
        bytes[0] = (byte)(value >> 56);
        bytes[1] = (byte)(value >> 48);
        bytes[2] = (byte)(value >> 40);
        bytes[3] = (byte)(value >> 32);
        bytes[4] = (byte)(value >> 24);
        bytes[5] = (byte)(value >> 16);
        bytes[6] = (byte)(value >> 8);
        bytes[7] = (byte)value;
        return bytes;
    }
    /// <summary>
    /// Reads the first eight bytes of Body, which must hold at least eight; each byte is widened to
    /// long before shifting because an int shift uses only the low five bits of the count, so a
    /// shift by 56 would act as a shift by 24.
    /// </summary>
    public long ReadBigEndianInt64() {
        return (long)(Body[0] & 255) << 56 | (long)(Body[1] & 255) << 48 | (long)(Body[2] & 255) << 40 | (long)(Body[3] & 255) << 32 | (long)(Body[4] & 255) << 24 | (long)(Body[5] & 255) << 16 | (long)(Body[6] & 255) << 8 | Body[7] & 255L;
    }
}
/// <summary>
/// Renders a section by writing it into a statement through a bse writer and returning the
/// statement's text.
/// </summary>
internal sealed class ReportFormatter {
    /// <summary>
    /// The renderers dictionary is handed to bse as given, and the text is read from the statement
    /// only after tcx has written the section.
    /// </summary>
    public static string Render(Section section, INamedStatement statement, System.Collections.Generic.IDictionary<string, ILayoutRenderer> renderers) {
        bse writer = new bse((IStatementSource)statement, renderers);
        writer.tcx(section);
        return statement.GetText();
    }
    /// <summary>
    /// Uses an empty renderer dictionary.
    /// </summary>
    public static string Render(Section section, INamedStatement statement) {
        return Render(section, statement, (System.Collections.Generic.IDictionary<string, ILayoutRenderer>)new System.Collections.Generic.Dictionary<string, ILayoutRenderer>());
    }
    /// <summary>
    /// Starts from a new buu statement on every call.
    /// </summary>
    public static string Render(Section section) {
        return Render(section, (INamedStatement)new buu());
    }
}
