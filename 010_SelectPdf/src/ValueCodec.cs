/// <summary>
/// Encodes character codes into byte sequences for a font encoding and checks codes against
/// code-space ranges. Two kinds are simple: codes pass through unchanged and are written as two
/// big-endian bytes. Other kinds use a ChunkStore, created by the factory or parsed from raw bytes.
/// The store supplies each code's bytes, a ByteMap for MapValue and the low/high range pairs used
/// by IsInRange. The constructor sets the mode once, and every method branches on the simple flag.
/// </summary>
internal sealed class ValueCodec {
    private string kind;
    private string parameter;
    private bool simple;
    private SimpleCodec simpleCodec;
    private ChunkStore store;
    private ByteMap byteMap;
    private global::System.Collections.Generic.IList<byte[]> ranges;

    public ValueCodec(string kind) {
        this.kind = kind;
        // This constructor only sets the simple flag and creates no store, unlike the two-argument
        // one.
        if (kind.Equals(StringTable.Get(-1703360513)) || kind.Equals(StringTable.Get(-1703010208))) {
            simple = true;
        }

        ranges = DefaultRanges;
    }

    public ValueCodec(string kind, string parameter) {
        this.kind = kind;
        this.parameter = parameter;
        if (kind.Equals(StringTable.Get(-1703360513)) || kind.Equals(StringTable.Get(-1703010208))) {
            // Simple kinds get a SimpleCodec from the parameter and keep the default ranges; other
            // kinds load their map and ranges from the store named by kind.
            simpleCodec = CodecFactory.CreateSimple(parameter);
            simple = true;
            ranges = DefaultRanges;
        }
        else {
            store = CodecFactory.CreateStore(kind);
            byteMap = store.GetMap();
            ranges = store.GetChunks();
        }
    }

    public ValueCodec(string kind, byte[] data) {
        this.kind = kind;
        store = new ChunkStore();
        try {
            string name = kind;
            ChunkStore target = store;
            ByteReader reader = new ByteReader(data);
            // The bytes are parsed into the store as a script under the given kind name.
            ScriptRunner.RunScript(name, target, reader);
            byteMap = store.GetMap();
            ranges = store.GetChunks();
        }
        catch (global::System.IO.IOException) {
            // Only IOException is caught; it is logged and then passed on to the caller.
            LogFactory.GetLogger(GetType()).Warn(StringTable.Get(-1703010185));
            throw;
        }
    }

    private static readonly global::System.Collections.Generic.IList<byte[]> DefaultRanges;
    public bool IsSimple() {
        ValueCodec codec = this;
        bool result = codec.simple;
        return result;
    }

    public bool HasParameter() {
        ValueCodec codec = this;
        if (codec.parameter != null) {
            ValueCodec current = this;
            // An empty parameter counts the same as a missing one.
            bool result = current.parameter.Length > 0;
            return result;
        }

        return false;
    }

    public string GetEncodingName() {
        ValueCodec codec = this;
        if (codec.IsSimple()) {
            return StringTable.Get(-1703010264);
        }

        ValueCodec current = this;
        string result = current.store.GetName();
        return result;
    }

    public string GetEncodingAlias() {
        ValueCodec codec = this;
        if (codec.IsSimple()) {
            return StringTable.Get(-1703010268);
        }

        ValueCodec current = this;
        string result = current.store.GetAlias();
        return result;
    }

    public int GetEncodingCode() {
        ValueCodec codec = this;
        if (codec.IsSimple()) {
            return 0;
        }

        ValueCodec current = this;
        int result = current.store.GetCode();
        return result;
    }

    public string GetParameter() {
        ValueCodec codec = this;
        string result = codec.parameter;
        return result;
    }

    public string GetKind() {
        ValueCodec codec = this;
        string result = codec.kind;
        return result;
    }

    public bool Matches(string name) {
        string value = name;
        ValueCodec codec = this;
        bool result = global::System.Object.Equals(value, codec.kind);
        return result;
    }

    public int ConvertCodeToValue(int code) {
        ValueCodec codec = this;
        if (codec.simple) {
            int value = code;
            return value;
        }

        ValueCodec current = this;
        // The store's bytes are folded big-endian into one int by ToInt.
        int result = ToInt(current.store.Encode(code));
        return result;
    }

    public byte[] EncodeToBytes(int code) {
        // The buffer is sized by a separate call, so a non-simple code is encoded twice, once to
        // measure it and once to write it.
        byte[] bytes = new byte[GetEncodedLength(code)];
        WriteValue(code, bytes, 0);
        return bytes;
    }

    public int WriteValue(int code, byte[] buffer, int offset) {
        if (simple) {
            // Writes the high byte, then the low byte. Bits above 16 are dropped, so 0x1234
            // becomes 0x12, 0x34.
            buffer[offset++] = (byte)((code & 65280) >> 8);
            buffer[offset++] = (byte)code;
        }
        else {
            byte[] encoded = store.Encode(code);
            for (int index = 0; index < encoded.Length; index++) {
                buffer[offset++] = encoded[index];
            }
        }

        // Returns the offset just past the last byte written, so successive writes can be chained.
        return offset;
    }

    public void WriteValueTo(int code, ByteSink sink) {
        if (simple) {
            sink.Write((byte)((code & 65280) >> 8));
            sink.Write((byte)code);
            return;
        }

        byte[] encoded = store.Encode(code);
        sink.Write(encoded);
    }

    public int GetEncodedLength(int code) {
        ValueCodec codec = this;
        if (codec.simple) {
            return 2;
        }

        ValueCodec current = this;
        int result = current.store.Encode(code).Length;
        return result;
    }

    public int MapValue(int value) {
        ValueCodec codec = this;
        if (codec.simple) {
            int result = value;
            return result;
        }

        ValueCodec current = this;
        int mapped = current.byteMap.Get(value);
        return mapped;
    }

    public bool IsInRange(int value, int length) {
        // ranges holds consecutive low/high pairs, and only pairs whose byte length equals length
        // are tested. Each byte of value is checked on its own against the matching low and high
        // bytes.
        for (int index = 0; index < ranges.Count; index += 2) {
            if (length == ranges[index].Length) {
                int mask = 255;
                int shift = 0;
                bool inside = true;
                byte[] low = ranges[index];
                byte[] high = ranges[index + 1];
                // Walks from the last, least significant byte toward the first, shifting the mask
                // 8 bits per step. For example, low {0x81,0x40} and high {0xFE,0xFC} with value
                // 0x8A50 check 0x50 in [0x40,0xFC] and 0x8A in [0x81,0xFE], so the result is true.
                for (int position = length - 1; position >= 0; position--) {
                    int part = (value & mask) >> shift;
                    // A failing byte only clears the flag; the loop still finishes before the next
                    // pair is tried.
                    if (part < (255 & low[position]) || part > (255 & high[position])) {
                        inside = false;
                    }

                    shift += 8;
                    mask <<= 8;
                }

                if (inside) {
                    return true;
                }
            }
        }

        return false;
    }

    private static int ToInt(byte[] bytes) {
        int result = 0;
        // Each byte shifts the total left by 8, so {0x81,0x40} gives 0x8140. More than four bytes
        // push the leading ones out of the int.
        for (int index = 0; index < bytes.Length; index++) {
            byte current = bytes[index];
            result <<= 8;
            result += current & 255;
        }

        return result;
    }
}
