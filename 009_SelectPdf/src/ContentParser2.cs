/// <summary>
/// Interprets a byte-coded glyph outline program. Bytes that are not operators are resolved and
/// pushed onto the operand stack. Each operator byte, or each two-byte key starting with the escape
/// byte 12, is looked up in one static handler table that all instances share. Handlers read and
/// change the parser's state, including the stacks, points, pending count, bit count and element
/// list, through its accessors. Load must run first, because it creates the stacks and element list
/// that every parse uses, and parsing stops at the end of the data or after key 14.
/// </summary>
internal sealed class ContentParser2 {
    /// <summary>
    /// Only RegisterOperators, run once from the type initializer, writes this table, so the same
    /// handler objects serve every parser.
    /// </summary>
    private static readonly System.Collections.Generic.Dictionary<ByteKey, PathBuilder3> operators;
    private static ByteKey endOperatorKey;
    /// <summary>
    /// The same instance is stored under key 3, and ExecuteOperator also asks it for the count used
    /// by mask operators.
    /// </summary>
    private static ParityRenderStep stemHintOperator;
    private readonly IResourceProvider resources;
    private Deque graphicsStack;
    private Deque operandStack;
    private RenderState currentObject;
    private BnoList elements;
    private PointD currentPoint;
    private PointD startPoint;
    private System.Nullable<int> pendingCount;
    /// <summary>
    /// Running total of the counts added by ParityRenderStep and mask handlers; GetMaskLength turns
    /// it into a byte count.
    /// </summary>
    private int bitCount;
    static ContentParser2() {
        operators = new System.Collections.Generic.Dictionary<ByteKey, PathBuilder3>();
        RegisterOperators();
    }
    public ContentParser2(IResourceProvider resources) {
        this.resources = resources;
    }
    internal Deque GetOperandStack() {
        return operandStack;
    }
    internal Deque GetGraphicsStack() {
        return graphicsStack;
    }
    internal RenderState GetCurrentObject() {
        return currentObject;
    }
    internal void SetCurrentObject(RenderState value) {
        currentObject = value;
    }
    internal BnoList GetElements() {
        return elements;
    }
    private void SetElements(BnoList value) {
        elements = value;
    }
    internal PointD GetCurrentPoint() {
        return currentPoint;
    }
    internal void SetCurrentPoint(PointD value) {
        currentPoint = value;
    }
    internal PointD GetStartPoint() {
        return startPoint;
    }
    internal void SetStartPoint(PointD value) {
        startPoint = value;
    }
    internal System.Nullable<int> GetPendingCount() {
        return pendingCount;
    }
    internal void SetPendingCount(System.Nullable<int> value) {
        pendingCount = value;
    }
    internal int GetBitCount() {
        return bitCount;
    }
    internal void SetBitCount(int value) {
        bitCount = value;
    }
    /// <summary>
    /// Adds dx and dy to the stored current point and returns that point with Y negated, while the
    /// stored point keeps the unflipped Y. For example, current (10, 20) with dx 5 and dy -3 is
    /// stored as (15, 17) and returned as (15, -17).
    /// </summary>
    internal static PointD OffsetCurrentPoint(ContentParser2 parser, int dx, int dy) {
        PointD current = parser.GetCurrentPoint();
        double x = current.GetX() + dx;
        current = parser.GetCurrentPoint();
        parser.SetCurrentPoint(new PointD(x, current.GetY() + dy));
        current = parser.GetCurrentPoint();
        double newX = current.GetX();
        current = parser.GetCurrentPoint();
        return new PointD(newX, -current.GetY());
    }
    /// <summary>
    /// Keys 1, 3, 18 and 23 all map to ParityRenderStep, and 19 and 20 map to MaskOperator.
    /// ExecuteOperator treats these by type instead of calling Execute.
    /// </summary>
    private static void RegisterOperators() {
        operators[new ByteKey((byte)1)] = new ParityRenderStep();
        stemHintOperator = new ParityRenderStep();
        operators[new ByteKey((byte)3)] = stemHintOperator;
        operators[new ByteKey((byte)4)] = new PageWriter();
        operators[new ByteKey((byte)5)] = new PairSwapper();
        operators[new ByteKey((byte)6)] = new ArgumentReorderer();
        operators[new ByteKey((byte)7)] = new PairSwapOperator();
        operators[new ByteKey((byte)8)] = new MatrixCommandReader();
        endOperatorKey = new ByteKey((byte)14);
        operators[endOperatorKey] = new NamePairCommand();
        operators[new ByteKey((byte)18)] = new ParityRenderStep();
        operators[new ByteKey((byte)19)] = new MaskOperator();
        operators[new ByteKey((byte)20)] = new MaskOperator();
        operators[new ByteKey((byte)21)] = new PairWriter();
        operators[new ByteKey((byte)22)] = new ConfigApplier();
        operators[new ByteKey((byte)23)] = new ParityRenderStep();
        operators[new ByteKey((byte)24)] = new PolygonReader();
        operators[new ByteKey((byte)25)] = new ArgumentOperator();
        operators[new ByteKey((byte)26)] = new ImageRowDecoder();
        operators[new ByteKey((byte)27)] = new IntegerRunCodec();
        operators[new ByteKey((byte)30)] = new BlockDecoder2();
        operators[new ByteKey((byte)31)] = new BlockDecoder();
        operators[new ByteKey((byte)11)] = new NoOpVisitor();
        operators[new ByteKey((byte)10)] = new ItemRefresher();
        operators[new ByteKey((byte)9)] = new SoundMuteHandler();
        operators[new ByteKey((byte)13)] = new ValueCodec();
        operators[new ByteKey((byte)29)] = new SourceCopier();
        operators[new ByteKey(ValueConversion.CopyBytes(new byte[]{12, 12}))] = new RatioOperator();
        operators[new ByteKey(ValueConversion.CopyBytes(new byte[]{12, 35}))] = new PairedMatrixReader();
        operators[new ByteKey(ValueConversion.CopyBytes(new byte[]{12, 37}))] = new BlockTransformDecoder();
        operators[new ByteKey(ValueConversion.CopyBytes(new byte[]{12, 34}))] = new FrameWriter();
        operators[new ByteKey(ValueConversion.CopyBytes(new byte[]{12, 36}))] = new RecordDecoder2();
        operators[new ByteKey(ValueConversion.CopyBytes(new byte[]{12, 16}))] = new StackInstruction();
        operators[new ByteKey(ValueConversion.CopyBytes(new byte[]{12, 17}))] = new StyleApplier();
        operators[new ByteKey(ValueConversion.CopyBytes(new byte[]{12, 6}))] = new TextSegmentCommand();
        operators[new ByteKey(ValueConversion.CopyBytes(new byte[]{12, 7}))] = new RecordDecoder();
        operators[new ByteKey(ValueConversion.CopyBytes(new byte[]{12, 33}))] = new TextPositionOperator();
    }
    /// <summary>
    /// Byte values up to 31 are operators, except 28, which is left to be read as an operand.
    /// </summary>
    private static bool IsOperator(byte value) {
        if (value == 28) {
            return false;
        }
        if (0 > value) {
            return false;
        }
        return value <= 31;
    }
    private static bool IsEscape(byte value) {
        return value == 12;
    }
    /// <summary>
    /// ParseResource and ParseInlineResource continue with the current stacks, points and element
    /// list instead of resetting them, so they need Load to have run first.
    /// </summary>
    public void ParseResource(int index) {
        byte[] data = resources.GetBytes(index);
        this.Parse(data);
    }
    public void ParseInlineResource(int index) {
        byte[] data = resources.GetBlock(index);
        this.Parse(data);
    }
    /// <summary>
    /// Both element lists are duplicated so the stored resources are not altered. Base elements go
    /// in before the accent, and the accent copy's Duplicate is given a pure shift matrix of (1, 0,
    /// 0, 1, offsetX, offsetY).
    /// </summary>
    public void AppendTranslated(string name, string baseName, int offsetX, int offsetY) {
        BnoList accent = resources.GetResource(name).GetElementList().Duplicate();
        BnoList baseElements = resources.GetResource(baseName).GetElementList().Duplicate();
        GetElements().AddRange(baseElements);
        accent.Duplicate(new AffineTransform(1d, 0d, 0d, 1d, offsetX, offsetY));
        GetElements().AddRange(accent);
    }
    /// <summary>
    /// Resets the per-glyph state before parsing: the current point to default(PointD), the pending
    /// count to null and the bit count to zero.
    /// </summary>
    public void Load(byte[] data) {
        graphicsStack = new Deque();
        operandStack = new Deque();
        this.SetElements(new BnoList());
        this.SetCurrentPoint(default(PointD));
        this.SetPendingCount(default(System.Nullable<int>));
        this.SetBitCount(0);
        this.Parse(data);
    }
    private void Parse(byte[] data) {
        ResolvedObject reader = new ResolvedObject(data, ValidatorBase.GetSecondaryRegistry());
        while (!reader.IsAtEnd()) {
            byte next = reader.PeekByte(0);
            if (IsOperator(next)) {
                ByteKey key;
                if (IsEscape(next)) {
                    // The escape byte and the byte after it form one two-byte key; array
                    // initializers evaluate left to right, so the escape byte comes first.
                    key = new ByteKey(ValueConversion.CopyBytes(new byte[]{reader.ReadByte(), reader.ReadByte()}));
                }
                else {
                    key = new ByteKey(reader.ReadByte());
                }
                this.ExecuteOperator(key, reader);
                // Returns from this Parse call only, so bytes after the end key are not read.
                if (key.Equals(endOperatorKey)) {
                    return;
                }
            }
            else {
                this.GetOperandStack().Append(reader.Resolve());
            }
        }
    }
    /// <summary>
    /// Rounds the bit count up to whole bytes: 10 bits gives 10 / 8 = 1, plus 1 for the remainder,
    /// so 2 bytes.
    /// </summary>
    private int GetMaskLength() {
        int length = GetBitCount() / 8;
        if (GetBitCount() % 8 != 0) {
            length++;
        }
        return length;
    }
    private void ExecuteOperator(ByteKey key, ResolvedObject reader) {
        PathBuilder3 handler;
        // An unknown key discards all pending operands, and parsing goes on with the next byte.
        if (!operators.TryGetValue(key, out handler)) {
            this.GetOperandStack().Clear();
            return;
        }
        // Mask operators take their count from the shared stemHintOperator and add it to the bit
        // count. They then read that many mask bytes straight from the stream after the operator,
        // so the bit count must be updated before the length is computed.
        if (handler is MaskOperator) {
            int hintCount;
            stemHintOperator.GetHalfValue(this, out hintCount);
            this.SetBitCount(GetBitCount() + hintCount);
            byte[] mask = new byte[GetMaskLength()];
            reader.ReadBytes(mask, mask.Length);
            ((MaskOperator)handler).Apply(this, mask);
            return;
        }
        // These handlers only add their count to the bit count, and their Execute is never called
        // from here.
        if (handler is ParityRenderStep) {
            int stemCount;
            ((ParityRenderStep)handler).GetHalfValue(this, out stemCount);
            this.SetBitCount(GetBitCount() + stemCount);
            return;
        }
        handler.Execute(this);
    }
}
