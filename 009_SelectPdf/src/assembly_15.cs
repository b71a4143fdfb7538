/// <summary>
/// Collects several independent internals: a queue that records in-flight tasks so one caller can
/// wait for all of them, a request that sends an accept flag and text through a client, small data
/// holders, a base for JPEG-style Huffman decoding, a CCITT Group 4 encoder and a table record. The
/// task queue shares one list between enqueuing and draining, and every access to it is guarded by
/// a lock on that list. The decoder base builds canonical code tables from per-length counts and
/// reads bits MSB-first from an integer accumulator, refilling it from a byte source while
/// honouring 0xFF byte stuffing and markers. The encoder codes each packed 1-bit row against the
/// previous row, and the bit accumulator and output list persist from row to row until the final
/// flush.
/// </summary>
internal sealed class TaskQueue {
    /// <summary>
    /// Holds only tasks that had not finished when they were enqueued; an entry is removed when it
    /// completes, whether EnqueueTask or DrainPendingTasks notices first.
    /// </summary>
    private readonly System.Collections.Generic.List<System.Threading.Tasks.Task> _pendingTasks = new System.Collections.Generic.List<System.Threading.Tasks.Task>();

    /// <summary>
    /// Runs the generator synchronously on the caller's thread, then awaits the task it returns, so
    /// the returned task completes, faults or cancels along with the generated one.
    /// </summary>
    public async System.Threading.Tasks.Task EnqueueTask(System.Func<System.Threading.Tasks.Task> taskGenerator)
    {
        System.Threading.Tasks.Task task = taskGenerator();
        // An already-completed task is never added, so a drain in progress never waits on it.
        if (task.IsCompleted)
        {
            await task.ConfigureAwait(false);
            return;
        }
        try
        {
            lock (this._pendingTasks)
            {
                this._pendingTasks.Add(task);
            }
            // ConfigureAwait(false) lets the continuation, and so the removal below, run without
            // the caller's synchronization context.
            await task.ConfigureAwait(false);
        }
        finally
        {
            // Runs on success and on failure, so a faulted task never stays listed; List.Remove
            // returns false for an absent item, so removal here and in the drain loop can both
            // happen without harm.
            lock (this._pendingTasks)
            {
                this._pendingTasks.Remove(task);
            }
        }
    }

    /// <summary>
    /// Awaits the oldest listed task repeatedly until the list is empty, so tasks enqueued during
    /// the drain are awaited too; a faulted task's exception leaves the loop and stops the drain,
    /// and cancellation is checked only between tasks.
    /// </summary>
    public async System.Threading.Tasks.Task DrainPendingTasks(System.Threading.CancellationToken cancellationToken)
    {
        while (!cancellationToken.IsCancellationRequested)
        {
            System.Threading.Tasks.Task task;
            lock (this._pendingTasks)
            {
                if (this._pendingTasks.Count == 0)
                {
                    break;
                }
                // The task stays listed while it is awaited, so a concurrent enqueue or drain
                // still sees it until one of the removals runs.
                task = this._pendingTasks[0];
            }
            try
            {
                await task.ConfigureAwait(false);
            }
            finally
            {
                lock (this._pendingTasks)
                {
                    this._pendingTasks.Remove(task);
                }
            }
        }
        // Throws OperationCanceledException when cancellation was requested, even if the loop had
        // already emptied the list.
        cancellationToken.ThrowIfCancellationRequested();
    }
}
internal sealed class PromptRequest : RequestBase {
    private readonly ApiClient _client;
    public PromptRequest(ApiClient client, RequestOptions options, string sessionId, string targetId) : base(options, sessionId, targetId) {
        _client = client;
    }
    /// <summary>
    /// Packs accept and promptText into a PromptOptions and hands it to the client under a command
    /// name from StringResolver; the client's task is returned without being awaited.
    /// </summary>
    internal override System.Threading.Tasks.Task SendPromptAsync(bool accept, string promptText)
    {
        ApiClient client = this._client;
        string method = StringResolver.Decode(-75663730);
        PromptOptions options = new PromptOptions();
        options.Accept = accept;
        options.PromptText = promptText;
        return client.__n760200659df085811df77693(method, options, true, null);
    }
}
/// <summary>
/// Wraps a fixed array of 64 shorts; an index outside 0 to 63 throws IndexOutOfRangeException from
/// the array itself. TryDecode receives arrays of these.
/// </summary>
internal sealed class ShortTable {
    public ShortTable()
    {
        this.Buffer = new short[64];
    }

    public short this[int index]
    {
        get
        {
            return this.Buffer[index];
        }
        set
        {
            this.Buffer[index] = value;
        }
    }
    /// <summary>
    /// Exposed as a field, so callers may read or replace the array without going through the
    /// indexer.
    /// </summary>
    internal short[] Buffer;
}
/// <summary>
/// Plain state holder whose get/set pairs add no checks; the constructor sets every default, so no
/// getter returns null on a fresh instance.
/// </summary>
internal sealed class CompressorState {
    private int _bitLength;
    private int _width;
    private int _depth;
    private byte _marker;
    private int _offset;
    private System.Collections.Generic.Dictionary<int, byte[]> _cache;
    private byte[] _payload;
    private int _phase;
    private System.Collections.Generic.List<int> _indices;
    private System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>> _groups;
    private System.Collections.Generic.List<int> _order;

    /// <summary>
    /// Defaults: 13 group lists keyed 0 to 12 with capacity 512, an index list with capacity 65536,
    /// width 32768, depth 12, offset -1, marker and phase 0, a 20480-byte payload and empty cache
    /// and order collections.
    /// </summary>
    internal CompressorState()
    {
        // Keys 0 to 12 are created up front so GetGroups()[i] for those keys never throws
        // KeyNotFoundException.
        this.SetGroups(new System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>>(13));
        for (int i = 0; i < 13; i++)
        {
            this.GetGroups()[i] = new System.Collections.Generic.List<int>(512);
        }
        this.SetIndices(new System.Collections.Generic.List<int>(65536));
        this.SetWidth(32768);
        this.SetBitLength(0);
        this.SetDepth(12);
        this.SetOffset(-1);
        this.SetMarker(0);
        this.SetPhase(0);
        this.SetPayload(new byte[20480]);
        this.SetCache(new System.Collections.Generic.Dictionary<int, byte[]>());
        this.SetOrder(new System.Collections.Generic.List<int>());
    }

    internal int GetBitLength()
    {
        return this._bitLength;
    }

    internal void SetBitLength(int value)
    {
        this._bitLength = value;
    }

    internal int GetWidth()
    {
        return this._width;
    }

    internal void SetWidth(int value)
    {
        this._width = value;
    }

    internal int GetDepth()
    {
        return this._depth;
    }

    internal void SetDepth(int value)
    {
        this._depth = value;
    }

    internal byte GetMarker()
    {
        return this._marker;
    }

    internal void SetMarker(byte value)
    {
        this._marker = value;
    }

    internal int GetOffset()
    {
        return this._offset;
    }

    internal void SetOffset(int value)
    {
        this._offset = value;
    }

    internal System.Collections.Generic.Dictionary<int, byte[]> GetCache()
    {
        return this._cache;
    }

    internal void SetCache(System.Collections.Generic.Dictionary<int, byte[]> value)
    {
        this._cache = value;
    }

    internal byte[] GetPayload()
    {
        return this._payload;
    }

    internal void SetPayload(byte[] value)
    {
        this._payload = value;
    }

    internal int GetPhase()
    {
        return this._phase;
    }

    internal void SetPhase(int value)
    {
        this._phase = value;
    }

    internal System.Collections.Generic.List<int> GetIndices()
    {
        return this._indices;
    }

    internal void SetIndices(System.Collections.Generic.List<int> value)
    {
        this._indices = value;
    }

    internal System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>> GetGroups()
    {
        return this._groups;
    }

    internal void SetGroups(System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>> value)
    {
        this._groups = value;
    }

    internal System.Collections.Generic.List<int> GetOrder()
    {
        return this._order;
    }

    internal void SetOrder(System.Collections.Generic.List<int> value)
    {
        this._order = value;
    }
}
internal abstract class DecoderBase {
    private static readonly int[] ExtendTest;
    private static readonly int[] ExtendOffset;
    protected DecoderContext Context;
    protected bool Flushed;
    /// <summary>
    /// Adds ExtendOffset[length] only when value is below ExtendTest[length] for that bit length;
    /// any other value is returned unchanged.
    /// </summary>
    protected static int AdjustDistance(int value, int length)
    {
        if (value < DecoderBase.ExtendTest[length])
        {
            return value + DecoderBase.ExtendOffset[length];
        }
        return value;
    }

    /// <summary>
    /// Copies the accumulator and its bit count out of the stream into locals and points position
    /// at this decoder's Context; after decoding with the locals, StoreCoderState must write them
    /// back or the consumed bits are read again.
    /// </summary>
    protected void LoadCoderState(BitStream stream, out int buffer, out int bitsLeft, ref BitPosition position)
    {
        position.ygf = this.Context;
        buffer = stream.gth;
        bitsLeft = stream.gti;
    }

    protected static void StoreCoderState(ref BitStream stream, int buffer, int bitsLeft)
    {
        stream.gth = buffer;
        stream.gti = bitsLeft;
    }

    /// <summary>
    /// Builds a canonical Huffman table from the counts for code lengths 1 to 16 and their symbol
    /// list. Example: one code of length 2 and two of length 3 give codes 00, 010, 011; yhb gets 0
    /// and 3, yhc gets 0 and -1, and the 8-bit lookup maps entries 0 to 63, 64 to 95 and 96 to 127
    /// to the three symbols.
    /// </summary>
    protected void BuildHuffmanTable(bool isDc, int tableIndex, ref HuffmanCode table)
    {
        CodeTables tables = isDc ? this.Context.ajpv[tableIndex] : this.Context.ajpw[tableIndex];
        // The table is passed by ref, so a null one is allocated here and the caller receives the
        // new instance; an existing one is overwritten in place.
        if (table == null)
        {
            table = new HuffmanCode();
        }
        table.yhd = tables;
        int position = 0;
        char[] sizes = new char[257];
        for (int length = 1; length <= 16; length++)
        {
            int count = (int)tables.GetLengthCounts()[length];
            // Caps the total at 256 symbols so the sizes array always keeps room for its
            // terminating zero.
            if (count > 256 - position)
            {
                throw new System.IO.InvalidDataException();
            }
            while (count > 0)
            {
                sizes[position++] = (char)length;
                count--;
            }
        }
        sizes[position] = '\0';
        int code = 0;
        int size = (int)sizes[0];
        int[] codes = new int[257];
        position = 0;
        while (sizes[position] != '\0')
        {
            while (sizes[position] == (char)size)
            {
                codes[position++] = code;
                code++;
            }
            // More codes of one length than that many bits can hold makes the table invalid.
            if (code > 1 << size)
            {
                throw new System.IO.InvalidDataException();
            }
            code <<= 1;
            size++;
        }
        position = 0;
        for (int length = 1; length <= 16; length++)
        {
            if (tables.GetLengthCounts()[length] != 0)
            {
                // yhc stores the difference between a code's symbol index and its code, so
                // DecodeValue finds the symbol as code plus yhc[length]; yhb keeps the largest
                // code of each length, and -1 for unused lengths so every code compares above it.
                table.yhc[length] = position - codes[position];
                position += (int)tables.GetLengthCounts()[length];
                table.yhb[length] = codes[position - 1];
            }
            else
            {
                table.yhb[length] = -1;
            }
        }
        // Sentinel above any code, so the lengthening loop in DecodeValue always stops by length
        // 17.
        table.yhb[17] = 1048575;
        // Zero in yhe marks a lookup miss, so entries left from an earlier build of a reused table
        // must be cleared; yhf is read only where yhe is non-zero.
        System.Array.Clear(table.yhe, 0, table.yhe.Length);
        position = 0;
        for (int length = 1; length <= 8; length++)
        {
            int index = 1;
            while (index <= (int)tables.GetLengthCounts()[length])
            {
                // Left-aligns the code in 8 bits and fills every suffix, so any byte whose top
                // bits match resolves in one lookup.
                int lookup = codes[position] << 8 - length;
                int repeat = 1 << 8 - length;
                while (repeat > 0)
                {
                    table.yhe[lookup] = (byte)length;
                    table.yhf[lookup] = tables.GetSymbols()[position];
                    lookup++;
                    repeat--;
                }
                index++;
                position++;
            }
        }
    }

    /// <summary>
    /// Succeeds without reading when enough bits are buffered; otherwise it refills and adopts the
    /// accumulator FillBuffer left in position.
    /// </summary>
    protected static bool TryRenormalize(ref BitPosition position, int count, ref int buffer, ref int bitsLeft)
    {
        if (bitsLeft >= count)
        {
            return true;
        }
        if (!DecoderBase.FillBuffer(ref position, buffer, bitsLeft, count))
        {
            return false;
        }
        buffer = position.ygd;
        bitsLeft = position.yge;
        return true;
    }

    /// <summary>
    /// The fast path peeks 8 bits and uses the lookup table; a miss falls back to DecodeValue from
    /// length 9, and fewer than 8 bits after a refill forces a bit-by-bit decode from length 1. On
    /// success buffer and bitsLeft reflect only the bits actually used.
    /// </summary>
    protected static bool DecodeSymbol(out int symbol, ref BitPosition position, HuffmanCode table, ref int buffer, ref int bitsLeft)
    {
        int length = 0;
        bool slowPath = false;
        if (bitsLeft < 8)
        {
            if (!DecoderBase.FillBuffer(ref position, buffer, bitsLeft, 0))
            {
                symbol = -1;
                return false;
            }
            buffer = position.ygd;
            bitsLeft = position.yge;
            if (bitsLeft < 8)
            {
                length = 1;
                slowPath = true;
            }
        }
        if (!slowPath)
        {
            int lookup = DecoderBase.PeekBits(8, buffer, bitsLeft);
            if ((length = (int)table.yhe[lookup]) != 0)
            {
                // Only the code's real length is consumed; the remaining peeked bits stay for the
                // next read.
                DecoderBase.ConsumeBits(length, ref bitsLeft);
                symbol = (int)table.yhf[lookup];
                return true;
            }
            length = 9;
        }
        symbol = DecoderBase.DecodeValue(ref position, buffer, bitsLeft, table, length);
        if (symbol < 0)
        {
            return false;
        }
        buffer = position.ygd;
        bitsLeft = position.yge;
        return true;
    }

    /// <summary>
    /// Reads minLength bits, then adds one bit at a time while the code is above the largest code
    /// of its length. Example with the table built above: bits 011 read as 01, which is above
    /// yhb[2] of 0, extend to 011, which is not above yhb[3] of 3, giving symbol index 3 + (-1) =
    /// 2.
    /// </summary>
    protected static int DecodeValue(ref BitPosition position, int buffer, int bitsLeft, HuffmanCode table, int minLength)
    {
        int length = minLength;
        if (!DecoderBase.TryRenormalize(ref position, length, ref buffer, ref bitsLeft))
        {
            return -1;
        }
        int code = DecoderBase.ReadBits(length, buffer, ref bitsLeft);
        while (code > (int)table.yhb[length])
        {
            code <<= 1;
            if (!DecoderBase.TryRenormalize(ref position, 1, ref buffer, ref bitsLeft))
            {
                return -1;
            }
            code |= DecoderBase.ReadBits(1, buffer, ref bitsLeft);
            length++;
        }
        // Publishes the advanced accumulator through position, where DecodeSymbol reads it back.
        position.ygd = buffer;
        position.yge = bitsLeft;
        // A code that runs past 16 bits yields symbol 0 rather than a failure.
        if (length > 16)
        {
            return 0;
        }
        return (int)table.yhd.GetSymbols()[code + table.yhc[length]];
    }

    /// <summary>
    /// Takes the count bits directly below bitsLeft, MSB first. Example: buffer 1011 with bitsLeft
    /// 4 and count 2 leaves bitsLeft 2 and returns 10, that is 2; PeekBits returns the same bits
    /// without moving bitsLeft.
    /// </summary>
    protected static int ReadBits(int count, int buffer, ref int bitsLeft)
    {
        bitsLeft -= count;
        return buffer >> bitsLeft & (1 << count) - 1;
    }

    protected static int PeekBits(int count, int buffer, int bitsLeft)
    {
        return buffer >> bitsLeft - count & (1 << count) - 1;
    }

    protected static void ConsumeBits(int count, ref int bitsLeft)
    {
        bitsLeft -= count;
    }

    /// <summary>
    /// Appends bytes until at least 25 bits are buffered, leaving between 25 and 32; older bits
    /// shifted past the top of the int are already consumed. It always returns true.
    /// </summary>
    protected static bool FillBuffer(ref BitPosition position, int buffer, int bitsLeft, int requiredBits)
    {
        bool markerFound = false;
        // Once ajrb holds a marker no further bytes are read from ajon, so every later call takes
        // the padding branch.
        if (position.ygf.ajrb == 0)
        {
            while (bitsLeft < 25)
            {
                int value;
                position.ygf.ajon.__na7a09d7d34f6636ad68c1e40(out value);
                // In JPEG entropy-coded data, 0xFF followed by 0x00 stands for a data byte 0xFF,
                // repeated 0xFF bytes are fill, and 0xFF followed by anything else is a marker
                // that ends the data.
                if (value == 255)
                {
                    do
                    {
                        position.ygf.ajon.__na7a09d7d34f6636ad68c1e40(out value);
                    }
                    while (value == 255);
                    if (value == 0)
                    {
                        value = 255;
                    }
                    else
                    {
                        position.ygf.ajrb = value;
                        markerFound = true;
                        break;
                    }
                }
                buffer = (buffer << 8 | value);
                bitsLeft += 8;
            }
        }
        else
        {
            markerFound = true;
        }
        if (markerFound && requiredBits > bitsLeft)
        {
            if (!position.ygf.ajri.Flushed)
            {
                position.ygf.ajri.Flushed = true;
            }
            // Pads with zero bits up to 25 so decoding can finish. Example: 10 bits left shifts by
            // 15 and leaves 25.
            buffer <<= 25 - bitsLeft;
            bitsLeft = 25;
        }
        position.ygd = buffer;
        position.yge = bitsLeft;
        return true;
    }

    public abstract void Reset();

    public abstract bool TryDecode(ShortTable[] blocks);
}
internal sealed class RunLengthEncoder {
    /// <summary>
    /// Expects rows packed 1 bit per pixel, MSB first, each padded to whole bytes, with at least
    /// rowBytes times height bytes of data. Pixels set to 0 start white runs. The first row is
    /// coded against an all-zero reference line, and the output always ends with the end-of-block
    /// codes.
    /// </summary>
    public byte[] Encode(byte[] data, int width, int height)
    {
        if (data == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75524558));
        }
        this._rowPixels = width;
        // Rounds partial bytes up: a width of 10 gives 1.25, which becomes 2 bytes per row.
        this._rowBytes = (int)System.Math.Ceiling((double)(this._rowPixels / 8f));
        this._referenceLine = new byte[this._rowBytes];
        this._data = data;
        this._offset = 0;
        // Counts bytes rather than rows; a height of 0 codes no rows but still writes the end
        // codes.
        int remaining = this._rowBytes * height;
        while (remaining > 0)
        {
            this.EncodeRow();
            // The row just coded becomes the reference for the next row, so the copy must come
            // after EncodeRow.
            System.Array.Copy(this._data, this._offset, this._referenceLine, 0, this._rowBytes);
            this._offset += this._rowBytes;
            remaining -= this._rowBytes;
        }
        this.Flush();
        byte[] result = new byte[this._output.Count];
        int i = 0;
        int count = this._output.Count;
        while (i < count)
        {
            result[i] = this._output[i];
            i++;
        }
        return result;
    }

    /// <summary>
    /// Each entry is length, bit pattern, and an unused 0, indexed by b1 - a1 + 3 for differences
    /// -3 to 3; a difference of 0 uses the single bit 1.
    /// </summary>
    private static void InitializeVerticalCodes()
    {
        RunLengthEncoder.VerticalCodes = new int[][]
        {
            new int[] { 7, 3, 0 },
            new int[] { 6, 3, 0 },
            new int[] { 3, 3, 0 },
            new int[] { 1, 1, 0 },
            new int[] { 3, 2, 0 },
            new int[] { 6, 2, 0 },
            new int[] { 7, 2, 0 }
        };
    }

    private void PutCode(int[] code)
    {
        this.PutBits(code[1], code[0]);
    }

    /// <summary>
    /// Splits a run into makeup and terminating codes, each entry holding length, bits and the run
    /// it covers. Runs of 2624 or more repeatedly take codes[103]; a run of 64 or more picks
    /// codes[63 + span / 64], so 200 selects codes[66]; whatever remains indexes the terminating
    /// code.
    /// </summary>
    private void PutSpan(int span, int[][] codes)
    {
        int bits;
        int length;
        while (span >= 2624)
        {
            int[] code = codes[103];
            bits = code[1];
            length = code[0];
            this.PutBits(bits, length);
            span -= code[2];
        }
        if (span >= 64)
        {
            int[] code2 = codes[63 + (span >> 6)];
            bits = code2[1];
            length = code2[0];
            this.PutBits(bits, length);
            span -= code2[2];
        }
        bits = codes[span][1];
        length = codes[span][0];
        this.PutBits(bits, length);
    }

    /// <summary>
    /// Packs bits MSB first into _currentByte, flushing each full byte. Example: 3 bits 011 into an
    /// empty byte give 0x60 with 5 bits free; a 12-bit value 1 then emits 0x60 and leaves 0x02 with
    /// 1 bit free.
    /// </summary>
    private void PutBits(int bits, int length)
    {
        while (length > this._bitsFree)
        {
            this._currentByte |= bits >> length - this._bitsFree;
            length -= this._bitsFree;
            this._output.Add((byte)this._currentByte);
            this._currentByte = 0;
            this._bitsFree = 8;
        }
        this._currentByte |= (bits & RunLengthEncoder.BitMasks[length]) << this._bitsFree - length;
        this._bitsFree -= length;
        if (this._bitsFree == 0)
        {
            this._output.Add((byte)this._currentByte);
            this._currentByte = 0;
            this._bitsFree = 8;
        }
    }

    /// <summary>
    /// Chooses a coding mode from changing pixels: a0 is the current position, a1 the next colour
    /// change on this row, b1 and b2 the next changes on the reference row. If b2 lies left of a1 a
    /// pass code is written; if b1 is within 3 of a1 a vertical code is written; otherwise two runs
    /// are written. The row ends once a0 reaches the width.
    /// </summary>
    private void EncodeRow()
    {
        int a0 = 0;
        int a1;
        if (this.GetPixel(this._data, this._offset, 0) == 0)
        {
            a1 = this.FindDifference(this._data, this._offset, 0, this._rowPixels, 0);
        }
        else
        {
            a1 = 0;
        }
        int b1;
        if (this.GetPixel(this._referenceLine, 0, 0) == 0)
        {
            b1 = this.FindDifference(this._referenceLine, 0, 0, this._rowPixels, 0);
        }
        else
        {
            b1 = 0;
        }
        while (true)
        {
            // Bounded so a b1 at or past the row end yields the width rather than reading beyond
            // the row.
            int b2 = this.FindDifferenceBounded(this._referenceLine, 0, b1, this._rowPixels, this.GetPixel(this._referenceLine, 0, b1));
            if (b2 >= a1)
            {
                int delta = b1 - a1;
                if (-3 > delta || delta > 3)
                {
                    int a2 = this.FindDifferenceBounded(this._data, this._offset, a1, this._rowPixels, this.GetPixel(this._data, this._offset, a1));
                    this.PutCode(RunLengthEncoder.HorizontalCode);
                    // At row start with a black first pixel, a0 and a1 are both 0, so a
                    // zero-length white run is written before the black run.
                    if (a0 + a1 == 0 || this.GetPixel(this._data, this._offset, a0) == 0)
                    {
                        this.PutSpan(a1 - a0, RunLengthEncoder.WhiteCodes);
                        this.PutSpan(a2 - a1, RunLengthEncoder.BlackCodes);
                    }
                    else
                    {
                        this.PutSpan(a1 - a0, RunLengthEncoder.BlackCodes);
                        this.PutSpan(a2 - a1, RunLengthEncoder.WhiteCodes);
                    }
                    a0 = a2;
                }
                else
                {
                    this.PutCode(RunLengthEncoder.VerticalCodes[delta + 3]);
                    a0 = a1;
                }
            }
            else
            {
                // Pass mode moves a0 under b2 without changing colour, and the next pass
                // recomputes a1 from there.
                this.PutCode(RunLengthEncoder.PassCode);
                a0 = b2;
            }
            if (a0 >= this._rowPixels)
            {
                break;
            }
            // a1 is the first pixel after a0's run on this row, and b1 is first moved to a pixel
            // of a0's colour on the reference row.
            a1 = this.FindDifference(this._data, this._offset, a0, this._rowPixels, this.GetPixel(this._data, this._offset, a0));
            b1 = this.FindDifference(this._referenceLine, 0, a0, this._rowPixels, this.GetPixel(this._data, this._offset, a0) ^ 1);
            // Skipping a0's colour on the reference row leaves b1 on the next change to the
            // opposite colour.
            b1 = this.FindDifference(this._referenceLine, 0, b1, this._rowPixels, this.GetPixel(this._data, this._offset, a0));
        }
    }

    /// <summary>
    /// Writes two 12-bit codes of value 1, then flushes a partial byte padded with zero bits.
    /// </summary>
    private void Flush()
    {
        this.PutBits(1, 12);
        this.PutBits(1, 12);
        if (this._bitsFree != 8)
        {
            this._output.Add((byte)this._currentByte);
            this._currentByte = 0;
            this._bitsFree = 8;
        }
    }

    /// <summary>
    /// Bits past the row width read as 0; otherwise bit 10 is taken from byte 1, shifted right by
    /// 5.
    /// </summary>
    private int GetPixel(byte[] line, int offset, int bit)
    {
        if (bit >= this._rowPixels)
        {
            return 0;
        }
        return (int)(line[offset + (bit >> 3)] & byte.MaxValue) >> 7 - (bit & 7) & 1;
    }

    /// <summary>
    /// Returns the length of the run of ones from start, never past end; OneRuns is read as the
    /// count of leading one bits in a byte. Example: start 5 in byte 00000111 shifts to 11100000, a
    /// run of 3 that reaches the byte end, so counting continues in the next byte.
    /// </summary>
    private int FindOneSpan(byte[] line, int offset, int start, int end)
    {
        int remaining = end - start;
        int span;
        if (remaining > 0)
        {
            int bitOffset = start & 7;
            int index = offset + (start >> 3);
            if (bitOffset != 0)
            {
                span = (int)RunLengthEncoder.OneRuns[line[index] << bitOffset & byte.MaxValue];
                if (span > 8 - bitOffset)
                {
                    span = 8 - bitOffset;
                }
                if (span > remaining)
                {
                    span = remaining;
                }
                if (bitOffset + span < 8)
                {
                    return span;
                }
                remaining -= span;
                index++;
            }
            else
            {
                span = 0;
            }
            while (remaining >= 8)
            {
                if (line[index] != 255)
                {
                    return span + (int)RunLengthEncoder.OneRuns[(int)line[index] & 255];
                }
                span += 8;
                remaining -= 8;
                index++;
            }
            if (remaining > 0)
            {
                int tail = (int)RunLengthEncoder.OneRuns[(int)line[index] & 255];
                span += ((tail > remaining) ? remaining : tail);
            }
        }
        else
        {
            span = 0;
        }
        return span;
    }

    private int FindZeroSpan(byte[] line, int offset, int start, int end)
    {
        int remaining = end - start;
        int span;
        if (remaining > 0)
        {
            int bitOffset = start & 7;
            int index = offset + (start >> 3);
            if (bitOffset != 0)
            {
                // Shifting left brings zeros in from the right, so the table value can exceed the
                // bits that really remain in this byte; the cap to 8 - bitOffset corrects that.
                span = (int)RunLengthEncoder.ZeroRuns[line[index] << bitOffset & byte.MaxValue];
                if (span > 8 - bitOffset)
                {
                    span = 8 - bitOffset;
                }
                if (span > remaining)
                {
                    span = remaining;
                }
                if (bitOffset + span < 8)
                {
                    return span;
                }
                remaining -= span;
                index++;
            }
            else
            {
                span = 0;
            }
            while (remaining >= 8)
            {
                if (line[index] != 0)
                {
                    return span + (int)RunLengthEncoder.ZeroRuns[(int)line[index] & 255];
                }
                span += 8;
                remaining -= 8;
                index++;
            }
            if (remaining > 0)
            {
                int tail = (int)RunLengthEncoder.ZeroRuns[(int)line[index] & 255];
                span += ((tail > remaining) ? remaining : tail);
            }
        }
        else
        {
            span = 0;
        }
        return span;
    }

    /// <summary>
    /// Returns the absolute position of the first pixel after the run of the given colour, or end
    /// if the run reaches it.
    /// </summary>
    private int FindDifference(byte[] line, int offset, int start, int end, int color)
    {
        int position = start;
        return position + ((color == 0) ? this.FindZeroSpan(line, offset, start, end) : this.FindOneSpan(line, offset, start, end));
    }

    /// <summary>
    /// A start at or past end returns end without reading the line.
    /// </summary>
    private int FindDifferenceBounded(byte[] line, int offset, int start, int end, int color)
    {
        int position = start;
        if (position < end)
        {
            return this.FindDifference(line, offset, start, end, color);
        }
        return end;
    }

    private static byte[] ZeroRuns;
    private static byte[] OneRuns;
    private static int[][] WhiteCodes;
    private static int[][] BlackCodes;
    private static int[] HorizontalCode;
    private static int[] PassCode;
    private static int[] BitMasks;
    private static int[][] VerticalCodes;
    private int _rowBytes;
    private int _rowPixels;
    /// <summary>
    /// Number of unused low bits in _currentByte; 8 means the byte is empty.
    /// </summary>
    private int _bitsFree = 8;
    private int _currentByte;
    private byte[] _referenceLine;
    private byte[] _data;
    private int _offset;
    private System.Collections.Generic.List<byte> _output = new System.Collections.Generic.List<byte>();
}
/// <summary>
/// Stores a code array, a base array, two bit counts and flags exactly as passed; Standard, Compact
/// and Extended are shared static instances, so their arrays are seen by every user.
/// </summary>
internal sealed class HuffmanTable {
    internal static readonly short[] ShortValues;
    internal static readonly short[] ShortBits;
    internal static readonly HuffmanTable Standard;
    internal static readonly HuffmanTable Compact;
    internal static readonly HuffmanTable Extended;
    internal short[] Codes;
    internal int[] Bases;
    internal int CodeBits;
    internal int ExtraBits;
    internal int Flags;
    internal HuffmanTable(short[] codes, int[] bases, int codeBits, int extraBits, int flags)
    {
        this.Codes = codes;
        this.Bases = bases;
        this.CodeBits = codeBits;
        this.ExtraBits = extraBits;
        this.Flags = flags;
    }
}
