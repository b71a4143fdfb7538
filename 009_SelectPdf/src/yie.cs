/// <summary>
/// Supports turning compact font outline programs into drawing paths, plus several small helpers
/// for encoding and key operations. ContentInterpreter reads a byte program and queues each operand
/// on Pending. It sends each one-byte or escaped two-byte operator to a registered handler. The
/// handlers work on the shared path, current point, subpath start, mark and stem-bit count.
/// PointPair is a path item holding two points that can be cloned and moved by an affine matrix.
/// TransformFilter runs a block through a codec as a big integer and, when the key has an exponent,
/// blinds it with a random factor; FourCharTag, BinaryChunk, ItemRegistry and BoardModel hold a
/// four-letter tag, an empty encoded value, a name-to-object map and a grid filled from a wrapped
/// source.
/// </summary>
internal sealed class PointPair : PathItem {
    public PointD Start() {
        return start;
    }
    public void Start(PointD value) {
        start = value;
    }
    public PointD End() {
        return end;
    }
    public void End(PointD value) {
        end = value;
    }
    /// <summary>
    /// Builds a new pair from this pair's two points, so a later setter call or Visit on either
    /// object replaces only that object's own fields.
    /// </summary>
    public override PathItem Clone() {
        PointPair copy = new PointPair();
        copy.Start(this.Start());
        copy.End(this.End());
        return copy;
    }
    /// <summary>
    /// Replaces both points with their images under the matrix, so the pair is changed in place;
    /// clone it first if the untransformed points are still needed.
    /// </summary>
    public override void Visit(AffineMatrix2 matrix) {
        this.Start(matrix.Transform(this.Start()));
        this.End(matrix.Transform(this.End()));
    }
    private PointD start;
    private PointD end;
}
/// <summary>
/// Maps names to objects, with one entry per name.
/// </summary>
internal sealed class ItemRegistry {
    internal ItemRegistry() {
        this.entries = new System.Collections.Generic.Dictionary<string, PdfObject2>();
    }
    internal System.Collections.Generic.Dictionary<string, PdfObject2> Entries() {
        return this.entries;
    }
    internal void Entries(System.Collections.Generic.Dictionary<string, PdfObject2> value) {
        entries = value;
    }
    /// <summary>
    /// Adding to the dictionary with Add would throw on a name that is already present, so an
    /// existing name is overwritten instead and the last reference set for a name wins.
    /// </summary>
    internal void Set(string name, PdfObject2 reference) {
        if (this.entries.ContainsKey(name)) {
            this.entries[name] = reference;
            return;
        }
        this.entries.Add(name, reference);
    }
    /// <summary>
    /// After Reset the field is null, so Set or Entries callers fail until Entries(value) supplies
    /// a new dictionary.
    /// </summary>
    internal void Reset() {
        this.entries.Clear();
        this.entries = null;
    }
    private System.Collections.Generic.Dictionary<string, PdfObject2> entries;
}
/// <summary>
/// Exposes a grid read through a wrapped source and, after LoadCells, a jagged integer copy of it.
/// </summary>
internal sealed class BoardModel {
    public int Width() {
        return this.source.Row();
    }
    public int Height() {
        return this.source.Column();
    }
    public TransformBase Options() {
        return this.options;
    }
    public bool IsActive() {
        return this.active;
    }
    public static string[][] GetLabels() {
        return labels;
    }
    public bool HasCell(int x, int y) {
        return this.source.AreLinked(x, y);
    }
    public QuadNode2 GetCell(int x, int y) {
        return this.source.ReadEntry(x, y);
    }
    public bool IsReady() {
        return this.ready;
    }
    /// <summary>
    /// Fills cells with rowCount arrays of columnCount integers and mirrors every value into
    /// settings.Values at the same row and column. For example, with Area 2 and SecondaryCount 3,
    /// it reads columns 2, 1, 0 for row 0, calls Normalize once, then reads columns 2, 1, 0 for row
    /// 1.
    /// </summary>
    private void LoadCells(ClientSettings settings) {
        int row, column, rowCount, index, value, columnCount;
        ValueTable table = settings.Values;
        rowCount = source.Area();
        columnCount = source.SecondaryCount();
        cells = new int[rowCount][];
        for (index = 0; index < rowCount; index++) {
            cells[index] = new int[columnCount];
        }
        // The source offset is reset so the first row is read from the start of the source.
        source.SetPrimaryOffsetAt(0, 0);
        for (row = 0; row < rowCount; row++) {
            // Columns are read from the last to the first, but each value is stored under its own
            // column index, so the order changes only the order of the GetKeyIndex calls.
            for (column = columnCount - 1; column >= 0; column--) {
                value = source.GetKeyIndex(column);
                cells[row][column] = value;
                table.SetValue(row, column, (object)value);
            }
            // Normalize runs between rows but not after the last, so it is called rowCount minus
            // one times.
            if (row < rowCount - 1) {
                source.Normalize();
            }
        }
        // The offset is reset again so later readers of the source start at the beginning.
        source.SetPrimaryOffsetAt(0, 0);
    }
    private int[][] cells;
    private bool ready;
    private bool active;
    private int mode;
    private TransformBase options;
    private IntMatrix matrix;
    private WrapperBase source;
    /// <summary>
    /// A four-by-four table of labels; the last entry of the first row is null, so callers must
    /// allow null.
    /// </summary>
    private static readonly string[][] labels = new string[][] {new string[] {StringResolver.Decode(-75582952),StringResolver.Decode(-75584400),StringResolver.Decode(-75584101),(string)null},new string[] {StringResolver.Decode(-75584661),StringResolver.Decode(-75527493),StringResolver.Decode(-75584668),StringResolver.Decode(-75634077)},new string[] {StringResolver.Decode(-75585454),StringResolver.Decode(-75585439),StringResolver.Decode(-75585421),StringResolver.Decode(-75565485)},new string[] {StringResolver.Decode(-75585219),StringResolver.Decode(-75527493),StringResolver.Decode(-75585844),StringResolver.Decode(-75634077)}};
}
/// <summary>
/// An encoded value with no content, shared through Instance.
/// </summary>
internal sealed class BinaryChunk : BinaryPayload {
    static BinaryChunk() {
        BinaryChunk.Instance = new BinaryChunk(0);
    }
    /// <summary>
    /// The argument is ignored; every instance carries the same empty data.
    /// </summary>
    internal BinaryChunk(int value) {
    }
    /// <summary>
    /// Writes type code 5 with a zero-length byte array.
    /// </summary>
    internal override void WriteTo(TlvWriter writer) {
        writer.WriteBytes(5, this.data);
    }
    /// <summary>
    /// Any two BinaryChunk objects compare equal, since none of them has content to tell them
    /// apart.
    /// </summary>
    protected override bool IsEqualTo(EncodedValue other) {
        return other is BinaryChunk;
    }
    /// <summary>
    /// Returns -1 rather than the length of data.
    /// </summary>
    public override int ContentLength() {
        return -1;
    }
    private byte[] data = new byte[0];
    internal static readonly BinaryChunk Instance;
}
/// <summary>
/// Interprets outline programs: operands are queued on Pending and operators are looked up in a
/// shared static table.
/// </summary>
internal sealed class ContentInterpreter {
    /// <summary>
    /// The table must exist before RegisterOperators fills it, so it is created first.
    /// </summary>
    static ContentInterpreter() {
        ContentInterpreter.operators = new System.Collections.Generic.Dictionary<ByteKey2, PathBuilder2>();
        ContentInterpreter.RegisterOperators();
    }
    public ContentInterpreter(IDataSource owner) {
        this.source = owner;
    }
    internal ObjectDeque Pending() {
        return this.pending;
    }
    internal ObjectDeque Operands() {
        return this.operands;
    }
    internal ElementSet2 Matrix() {
        return this.matrix;
    }
    internal void Matrix(ElementSet2 value) {
        matrix = value;
    }
    internal ItemList3 Path() {
        return this.path;
    }
    private void Path(ItemList3 value) {
        path = value;
    }
    internal PointD CurrentPoint() {
        return this.currentPoint;
    }
    internal void CurrentPoint(PointD value) {
        currentPoint = value;
    }
    internal PointD SubpathStart() {
        return this.subpathStart;
    }
    internal void SubpathStart(PointD value) {
        subpathStart = value;
    }
    internal System.Nullable<int> Mark() {
        return this.mark;
    }
    internal void Mark(System.Nullable<int> value) {
        mark = value;
    }
    internal int BitOffset() {
        return this.bitOffset;
    }
    internal void BitOffset(int value) {
        bitOffset = value;
    }
    /// <summary>
    /// Moves the current point by (dx, dy), stores the result and returns it with Y negated. For
    /// example, (10, 20) moved by (5, -3) stores (15, 17) and returns (15, -17).
    /// </summary>
    internal static PointD Translate(ContentInterpreter interpreter, int dx, int dy) {
        PointD point = interpreter.CurrentPoint();
        double x = point.GetX() + dx;
        point = interpreter.CurrentPoint();
        interpreter.CurrentPoint(new PointD(x, point.GetY() + dy));
        point = interpreter.CurrentPoint();
        double newX = point.GetX();
        point = interpreter.CurrentPoint();
        return new PointD(newX, -point.GetY());
    }
    /// <summary>
    /// Keys 1, 18 and 23 each get their own ParityAssigner, and key 3 gets the shared stemCounter.
    /// Dispatch treats all four the same way: it adds their stem count to BitOffset.
    /// </summary>
    private static void RegisterOperators() {
        ContentInterpreter.operators[new ByteKey2((byte)1)] = new ParityAssigner();
        // This instance is kept so Dispatch can count stems before a ProcessingStep even though
        // key 3 also uses it.
        ContentInterpreter.stemCounter = new ParityAssigner();
        ContentInterpreter.operators[new ByteKey2((byte)3)] = ContentInterpreter.stemCounter;
        ContentInterpreter.operators[new ByteKey2((byte)4)] = new SequenceRewriter();
        ContentInterpreter.operators[new ByteKey2((byte)5)] = new PairCommandReader();
        ContentInterpreter.operators[new ByteKey2((byte)6)] = new TrackEventReader();
        ContentInterpreter.operators[new ByteKey2((byte)7)] = new OperandReverser();
        ContentInterpreter.operators[new ByteKey2((byte)8)] = new CurveSegmentReader();
        // Execute stops after dispatching this key, so bytes after it in the program are never
        // read.
        ContentInterpreter.endKey = new ByteKey2((byte)14);
        ContentInterpreter.operators[ContentInterpreter.endKey] = new TextPairOperation();
        ContentInterpreter.operators[new ByteKey2((byte)18)] = new ParityAssigner();
        ContentInterpreter.operators[new ByteKey2((byte)19)] = new ProcessingStep();
        ContentInterpreter.operators[new ByteKey2((byte)20)] = new ProcessingStep();
        ContentInterpreter.operators[new ByteKey2((byte)21)] = new PairFrameHandler();
        ContentInterpreter.operators[new ByteKey2((byte)22)] = new ContentWriter();
        ContentInterpreter.operators[new ByteKey2((byte)23)] = new ParityAssigner();
        ContentInterpreter.operators[new ByteKey2((byte)24)] = new LegacyV2Reader();
        ContentInterpreter.operators[new ByteKey2((byte)25)] = new AnnotationCommand();
        ContentInterpreter.operators[new ByteKey2((byte)26)] = new OperatorReader();
        ContentInterpreter.operators[new ByteKey2((byte)27)] = new ImageRunDecoder();
        ContentInterpreter.operators[new ByteKey2((byte)30)] = new PixelBlockReader();
        ContentInterpreter.operators[new ByteKey2((byte)31)] = new CurveCommandReader();
        ContentInterpreter.operators[new ByteKey2((byte)11)] = new NullCodec();
        ContentInterpreter.operators[new ByteKey2((byte)10)] = new ChainVisitor();
        ContentInterpreter.operators[new ByteKey2((byte)9)] = new CriticalFlagVisitor();
        ContentInterpreter.operators[new ByteKey2((byte)13)] = new CodecRecordReader();
        ContentInterpreter.operators[new ByteKey2((byte)29)] = new ReversingEmitter();
        // Two-byte operators are keyed by combining the escape byte 12 with the byte that follows
        // it, the same way Execute builds keys from the stream.
        ContentInterpreter.operators[new ByteKey2(Conversions.CombineBytes(new byte[] {12, 12}))] = new RatioNormalizer();
        ContentInterpreter.operators[new ByteKey2(Conversions.CombineBytes(new byte[] {12, 35}))] = new TransformSerializer();
        ContentInterpreter.operators[new ByteKey2(Conversions.CombineBytes(new byte[] {12, 37}))] = new QuadPointsReader();
        ContentInterpreter.operators[new ByteKey2(Conversions.CombineBytes(new byte[] {12, 34}))] = new PathOperator();
        ContentInterpreter.operators[new ByteKey2(Conversions.CombineBytes(new byte[] {12, 36}))] = new LegacyV1Reader();
        ContentInterpreter.operators[new ByteKey2(Conversions.CombineBytes(new byte[] {12, 16}))] = new ArrayFormatHandler();
        ContentInterpreter.operators[new ByteKey2(Conversions.CombineBytes(new byte[] {12, 17}))] = new ContentVisitor();
        ContentInterpreter.operators[new ByteKey2(Conversions.CombineBytes(new byte[] {12, 6}))] = new StringRecordHandler();
        ContentInterpreter.operators[new ByteKey2(Conversions.CombineBytes(new byte[] {12, 7}))] = new BoundsSerializer();
        ContentInterpreter.operators[new ByteKey2(Conversions.CombineBytes(new byte[] {12, 33}))] = new PairRecordReader();
    }
    /// <summary>
    /// Byte 28 is excluded so Execute passes it to ReadOperand; every other byte from 0 to 31 is an
    /// operator, and bytes above 31 are operands.
    /// </summary>
    private static bool IsOperator(byte value) {
        if (value == 28) {
            return false;
        }
        return value <= 31;
    }
    private static bool IsEscape(byte value) {
        return value == 12;
    }
    /// <summary>
    /// Runs the resource program against the current state without resetting it, so its output is
    /// appended to the path being built.
    /// </summary>
    public void RunResource(int index) {
        byte[] array = this.source.GetResource(index);
        this.Execute(array);
    }
    public void RunDefault(int index) {
        byte[] array = this.source.GetDefault(index);
        this.Execute(array);
    }
    /// <summary>
    /// Both paths are cloned so that ApplyAll moves only the copies, not the paths held by the
    /// source. The base items are appended first, then the accent shifted by (dx, dy) through an
    /// identity matrix with that offset.
    /// </summary>
    public void AppendTransformed(string accentName, string baseName, int dx, int dy) {
        ItemList3 accent = this.source.GetResource(accentName).GetPath().CloneAll();
        ItemList3 baseItems = this.source.GetResource(baseName).GetPath().CloneAll();
        this.Path().AddRange(baseItems);
        accent.ApplyAll(new AffineMatrix2(1.0, 0.0, 0.0, 1.0, dx, dy));
        this.Path().AddRange(accent);
    }
    /// <summary>
    /// Clears the operand queues, path, current point, mark and stem count before running, so each
    /// program starts fresh. Matrix and SubpathStart are not reset.
    /// </summary>
    public void Initialize(byte[] data) {
        this.operands = new ObjectDeque();
        this.pending = new ObjectDeque();
        this.Path(new ItemList3());
        this.CurrentPoint(default(PointD));
        this.Mark(default(System.Nullable<int>));
        this.BitOffset(0);
        this.Execute(data);
    }
    /// <summary>
    /// Reads until the end of the data or the end key. Operator bytes are consumed here, and an
    /// escape byte takes the following byte too.
    /// </summary>
    private void Execute(byte[] data) {
        ValueReader2 reader = new ValueReader2(data, ConverterBase2.GetWriteRegistry());
        while (!reader.IsAtEnd()) {
            byte value = reader.PeekByteAt(0);
            if (ContentInterpreter.IsOperator(value)) {
                ByteKey2 key;
                if (ContentInterpreter.IsEscape(value)) {
                    key = new ByteKey2(Conversions.CombineBytes(new byte[] {reader.ReadByte(), reader.ReadByte()}));
                } else {
                    key = new ByteKey2(reader.ReadByte());
                }
                this.Dispatch(key, reader);
                if (key.Equals(ContentInterpreter.endKey)) {
                    break;
                }
            } else {
                // Non-operator bytes start an operand, which ReadOperand consumes from the stream
                // in full.
                this.Pending().AddLast(reader.ReadOperand());
            }
        }
    }
    /// <summary>
    /// Rounds the stem count up to whole bytes, one bit per stem: an offset of 9 gives 1 plus 1 for
    /// the remainder, so 2.
    /// </summary>
    private int MaskByteCount() {
        int num = this.BitOffset() / 8;
        if (this.BitOffset() % 8 != 0) {
            num++;
        }
        return num;
    }
    /// <summary>
    /// A key with no handler drops all queued operands and reads nothing more.
    /// </summary>
    private void Dispatch(ByteKey2 key, ValueReader2 reader) {
        PathBuilder2 handler;
        if (!ContentInterpreter.operators.TryGetValue(key, out handler)) {
            this.Pending().Clear();
            return;
        }
        // The mask bytes follow the operator in the stream and must be consumed here. Otherwise
        // Execute would read them as operators or operands. Stems implied by the queued operands
        // are counted first, so the mask length includes them.
        if (handler is ProcessingStep) {
            int num;
            ContentInterpreter.stemCounter.CountStems(this, out num);
            this.BitOffset(this.BitOffset() + num);
            // For example, 12 stems in total give a mask of 2 bytes.
            byte[] array = new byte[this.MaskByteCount()];
            reader.ReadBytes(array, array.Length);
            ((ProcessingStep)handler).ProcessInput(this, array);
            return;
        }
        // Stem operators only add their count to BitOffset and never draw.
        if (handler is ParityAssigner) {
            int num2;
            ((ParityAssigner)handler).CountStems(this, out num2);
            this.BitOffset(this.BitOffset() + num2);
            return;
        }
        handler.Draw(this);
    }
    private ObjectDeque operands;
    private ObjectDeque pending;
    private ElementSet2 matrix;
    private ItemList3 path;
    private PointD currentPoint;
    private PointD subpathStart;
    private System.Nullable<int> mark;
    /// <summary>
    /// The running stem count across the program, which sets mask lengths.
    /// </summary>
    private int bitOffset;
    private static readonly System.Collections.Generic.Dictionary<ByteKey2, PathBuilder2> operators;
    private static ByteKey2 endKey;
    private static ParityAssigner stemCounter;
    private readonly IDataSource source;
}
/// <summary>
/// Processes one block as a big integer through a codec, optionally blinded with a random factor.
/// </summary>
internal sealed class TransformFilter : BlockEngineBase {
    public TransformFilter() {
    }
    [System.Runtime.CompilerServices.SpecialName]
    public string AlgorithmName() {
        return StringResolver.Decode(-75933109);
    }
    /// <summary>
    /// The parameters must be a DualKeyPair, or the cast throws; a new random source is created on
    /// each Init.
    /// </summary>
    public void Init(bool forEncryption, ByteSource2 parameters) {
        this.codec.SetSource(forEncryption, parameters);
        this.key = (DualKeyPair)parameters;
        this.random = new RandomSource();
    }
    [System.Runtime.CompilerServices.SpecialName]
    public int Length() {
        return this.codec.GetPrimaryByteLength();
    }
    [System.Runtime.CompilerServices.SpecialName]
    public int OutputLength() {
        return this.codec.GetAlternateByteLength();
    }
    /// <summary>
    /// Converts the input slice to an integer, passes it to ComputeSum, and returns the result as
    /// padded bytes.
    /// </summary>
    public byte[] ProcessBlock(byte[] input, int offset, int length) {
        BigInteger result;
        // A null key means Init has not stored parameters, so processing cannot go on.
        if (this.key == null) {
            throw new System.InvalidOperationException(StringResolver.Decode(-75924977));
        }
        BigInteger value = this.codec.CreatePoint(input, offset, length);
        if (this.key is CompositeKey) {
            CompositeKey compositeKey = (CompositeKey)this.key;
            BigInteger exponent = compositeKey.KeyOne();
            // With an exponent, the input is multiplied by blinding to that exponent before
            // ComputeSum, and the output by the inverse of blinding after it. The value ComputeSum
            // sees therefore depends on a fresh random number each call. Without an exponent,
            // ComputeSum gets the input directly.
            if (exponent != null) {
                BigInteger modulus = compositeKey.GetFirst();
                // The factor is picked between 1 and modulus minus 1, so it is never zero.
                BigInteger blinding = this.SolveRange(BigInteger.One, modulus.Subtract(BigInteger.One), this.random);
                BigInteger blindFactor = blinding.ModPow(exponent, modulus);
                BigInteger blinded = blindFactor.Multiply(value).Mod(modulus);
                BigInteger processed = this.codec.ComputeSum(blinded);
                // ModInverse needs blinding to share no factor with the modulus.
                BigInteger inverse = blinding.ModInverse(modulus);
                result = processed.Multiply(inverse).Mod(modulus);
            } else {
                result = this.codec.ComputeSum(value);
            }
        } else {
            result = this.codec.ComputeSum(value);
        }
        return this.codec.ToPaddedBytes(result);
    }
    /// <summary>
    /// Returns a random integer from min to max inclusive, or min itself when min is not below max.
    /// </summary>
    internal BigInteger SolveRange(BigInteger min, BigInteger max, RandomSource random) {
        if (min.CompareTo(max) >= 0) {
            return min;
        }
        // When min is large compared with max, the range is moved down to start at zero and min is
        // added back, so random draws are not wasted below min.
        if (min.BitLength() > max.BitLength() / 2) {
            return this.SolveRange(BigInteger.Zero, max.Subtract(min), random).Add(min);
        }
        // Each try draws a number of max's bit length and keeps it only if it lies in range. For
        // min 1 and max 100, draws are 7-bit numbers and those from 1 to 100 are kept.
        for (int attempt = 0; attempt < 1000; attempt++) {
            BigInteger candidate = new BigInteger(max.BitLength(), random);
            if (candidate.CompareTo(min) >= 0 && candidate.CompareTo(max) <= 0) {
                return candidate;
            }
        }
        // After 1000 failed tries it draws one bit fewer than the width of max minus min, so the
        // sum stays below max.
        return new BigInteger(max.Subtract(min).BitLength() - 1, random).Add(min);
    }
    private EcPointCodec codec = new EcPointCodec();
    private DualKeyPair key;
    private RandomSource random;
}
/// <summary>
/// A four-byte tag of ASCII letters, marked known or not.
/// </summary>
internal sealed class FourCharTag {
    static FourCharTag() {
        // Runs after all the field initializers above, so StandardTag18 is the last tag created.
        FourCharTag.StandardTag18 = new FourCharTag(StringResolver.Decode(-75626982), true);
    }
    /// <summary>
    /// The text must encode to exactly four UTF-8 bytes, all ASCII letters. Known comes only from
    /// the argument, not from the knownTags list.
    /// </summary>
    internal FourCharTag(string text, bool known = false) {
        // Each instance fills its own list with the same five entries.
        this.RegisterKnown();
        this.text = text;
        this.known = known;
        byte[] bytes = System.Text.Encoding.UTF8.GetBytes(text);
        this.Validate(bytes);
        this.bytes = bytes;
    }
    /// <summary>
    /// The byte array is kept as given, not copied, so a caller changing it later changes the tag's
    /// bytes but not its text.
    /// </summary>
    internal FourCharTag(byte[] a) {
        this.RegisterKnown();
        this.Validate(a);
        this.bytes = a;
        this.text = System.Text.Encoding.UTF8.GetString(this.bytes, 0, this.bytes.Length);
        // Here known is looked up in the list, unlike in the text constructor.
        this.known = this.knownTags.Contains(this.text);
    }
    internal byte[] Bytes() {
        return this.bytes;
    }
    internal bool IsKnown() {
        return this.known;
    }
    private void RegisterKnown() {
        this.knownTags.Add(StringResolver.Decode(-75626783));
        this.knownTags.Add(StringResolver.Decode(-75626898));
        this.knownTags.Add(StringResolver.Decode(-75626896));
        this.knownTags.Add(StringResolver.Decode(-75626993));
        this.knownTags.Add(StringResolver.Decode(-75626982));
    }
    /// <summary>
    /// Length is checked first, so "ab" fails on length and "abc1" fails on its last byte.
    /// </summary>
    private void Validate(byte[] data) {
        if (data.Length != 4) {
            throw new System.Exception(StringResolver.Decode(-75626991));
        }
        byte[] array = data;
        for (int index = 0; index < array.Length; index++) {
            byte value = array[index];
            if (!this.IsLetter(value)) {
                throw new System.Exception(StringResolver.Decode(-75626546));
            }
        }
    }
    private bool IsLetter(byte value) {
        // Accepts only A to Z (65 to 90) and a to z (97 to 122), so case matters in the tag.
        return value >= 65 && value <= 90 || (value >= 97 && value <= 122);
    }
    public override string ToString() {
        return this.text;
    }
    /// <summary>
    /// Compares bytes one by one, ignoring text and known.
    /// </summary>
    public bool SameAs(FourCharTag other) {
        byte[] array = other.Bytes();
        if (array.Length != this.bytes.Length) {
            return false;
        }
        for (int i = 0; i < this.bytes.Length; i++) {
            if (array[i] != this.bytes[i]) {
                return false;
            }
        }
        return true;
    }
    private bool known;
    private byte[] bytes;
    private System.Collections.Generic.List<string> knownTags = new System.Collections.Generic.List<string>();
    private string text = string.Empty;
    public static readonly FourCharTag StandardTag01 = new FourCharTag(StringResolver.Decode(-75626785));
    public static readonly FourCharTag StandardTag02 = new FourCharTag(StringResolver.Decode(-75626774));
    public static readonly FourCharTag StandardTag03 = new FourCharTag(StringResolver.Decode(-75626783), true);
    public static readonly FourCharTag StandardTag04 = new FourCharTag(StringResolver.Decode(-75626756));
    public static readonly FourCharTag StandardTag05 = new FourCharTag(StringResolver.Decode(-75626869));
    public static readonly FourCharTag StandardTag06 = new FourCharTag(StringResolver.Decode(-75626874));
    public static readonly FourCharTag StandardTag07 = new FourCharTag(StringResolver.Decode(-75626851));
    public static readonly FourCharTag StandardTag08 = new FourCharTag(StringResolver.Decode(-75626840));
    public static readonly FourCharTag StandardTag09 = new FourCharTag(StringResolver.Decode(-75626841));
    public static readonly FourCharTag StandardTag10 = new FourCharTag(StringResolver.Decode(-75626830));
    public static readonly FourCharTag StandardTag11 = new FourCharTag(StringResolver.Decode(-75626935));
    public static readonly FourCharTag StandardTag12 = new FourCharTag(StringResolver.Decode(-75626940));
    public static readonly FourCharTag StandardTag13 = new FourCharTag(StringResolver.Decode(-75626925));
    public static readonly FourCharTag StandardTag14 = new FourCharTag(StringResolver.Decode(-75626898), true);
    public static readonly FourCharTag StandardTag15 = new FourCharTag(StringResolver.Decode(-75626907));
    public static readonly FourCharTag StandardTag16 = new FourCharTag(StringResolver.Decode(-75626896), true);
    public static readonly FourCharTag StandardTag17 = new FourCharTag(StringResolver.Decode(-75626993), true);
    /// <summary>
    /// Set in the static constructor rather than here.
    /// </summary>
    public static readonly FourCharTag StandardTag18;
}
