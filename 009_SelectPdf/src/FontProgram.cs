/// <summary>
/// Serves one font program's data for rendering, read lazily from the key/value entries and the
/// reader that the base ValueTable provides. The static keys, fixed once by the static constructor,
/// pick the entry each getter reads. Each getter computes its value on the first call and caches it
/// in a field; a null field or an empty nullable means the value is not loaded yet. The lookup
/// tables depend on each other: a custom character encoding needs the name table, and a custom name
/// table needs the glyph table's tag number, so loading one table can load the others.
/// </summary>
internal sealed class FontProgram : ValueTable, IDataSource
{
    private ICharacterFormatter characterFormatter;
    private RecordCache glyphTable;
    private NameTable nameTable;
    private string postScriptName;
    private AffineMatrix2? fontMatrix;
    private LayerElement glyphOffsets;
    private int? unitsPerEm;
    private int? ascent;
    private int? descent;
    private bool? hasFlag;
    /// <summary>
    /// Entry keys are shared by all instances and set only in the static constructor, through the
    /// private setters below; each public accessor just returns its key.
    /// </summary>
    private static ByteKey2 nameKey;
    private static ByteKey2 maxProfileKey;
    private static ByteKey2 cmapKey;
    private static ByteKey2 glyphKey;
    private static ByteKey2 advanceKey;
    private static ByteKey2 unitsPerEmKey;
    private static ByteKey2 hmtxKey;
    private static ByteKey2 matrixKey;
    private static ByteKey2 glyphOffsetKey;
    private static ByteKey2 ascentKey;
    private static ByteKey2 descentKey;
    private static ByteKey2 flagsKey;
    private static ByteKey2 kerningKey;
    private static ByteKey2 postKey;
    /// <summary>
    /// Runs once before the class is first used, so every key accessor returns a key that is
    /// already set. Some keys are built from one byte and others from a two-byte array passed
    /// through Conversions.huf; several also take a second argument, such as the six-element list
    /// given with the matrix key.
    /// </summary>
    static FontProgram()
    {
        SetMatrixKey(new ByteKey2(Conversions.huf(new byte[] { 12, 7 }), new ObjectList2(new object[] { 0.001, 0, 0, 0.001, 0, 0 })));
        SetNameKey(new ByteKey2((byte)3));
        SetMaxProfileKey(new ByteKey2((byte)4));
        SetAdvanceKey(new ByteKey2(Conversions.huf(new byte[] { 12, 2 }), 0));
        SetUnitsPerEmKey(new ByteKey2(Conversions.huf(new byte[] { 12, 6 }), 2));
        SetHmtxKey(new ByteKey2((byte)15, 0));
        SetCmapKey(new ByteKey2((byte)16, 0));
        SetGlyphKey(new ByteKey2((byte)17));
        SetGlyphOffsetKey(new ByteKey2((byte)18));
        SetAscentKey(new ByteKey2((byte)20, 0));
        SetDescentKey(new ByteKey2((byte)21, 0));
        SetFlagsKey(new ByteKey2(Conversions.huf(new byte[] { 12, 30 })));
        SetKerningKey(new ByteKey2(Conversions.huf(new byte[] { 12, 36 })));
        SetPostKey(new ByteKey2(Conversions.huf(new byte[] { 12, 37 })));
    }
    public static ByteKey2 NameKey()
    {
        return nameKey;
    }
    private static void SetNameKey(ByteKey2 a)
    {
        nameKey = a;
    }
    public static ByteKey2 MaxProfileKey()
    {
        return maxProfileKey;
    }
    private static void SetMaxProfileKey(ByteKey2 a)
    {
        maxProfileKey = a;
    }
    public static ByteKey2 CmapKey()
    {
        return cmapKey;
    }
    private static void SetCmapKey(ByteKey2 a)
    {
        cmapKey = a;
    }
    public static ByteKey2 GlyphKey()
    {
        return glyphKey;
    }
    private static void SetGlyphKey(ByteKey2 a)
    {
        glyphKey = a;
    }
    public static ByteKey2 AdvanceKey()
    {
        return advanceKey;
    }
    private static void SetAdvanceKey(ByteKey2 a)
    {
        advanceKey = a;
    }
    public static ByteKey2 UnitsPerEmKey()
    {
        return unitsPerEmKey;
    }
    private static void SetUnitsPerEmKey(ByteKey2 a)
    {
        unitsPerEmKey = a;
    }
    public static ByteKey2 HmtxKey()
    {
        return hmtxKey;
    }
    private static void SetHmtxKey(ByteKey2 a)
    {
        hmtxKey = a;
    }
    public static ByteKey2 MatrixKey()
    {
        return matrixKey;
    }
    private static void SetMatrixKey(ByteKey2 a)
    {
        matrixKey = a;
    }
    public static ByteKey2 GlyphOffsetKey()
    {
        return glyphOffsetKey;
    }
    private static void SetGlyphOffsetKey(ByteKey2 a)
    {
        glyphOffsetKey = a;
    }
    public static ByteKey2 AscentKey()
    {
        return ascentKey;
    }
    private static void SetAscentKey(ByteKey2 a)
    {
        ascentKey = a;
    }
    public static ByteKey2 DescentKey()
    {
        return descentKey;
    }
    private static void SetDescentKey(ByteKey2 a)
    {
        descentKey = a;
    }
    public static ByteKey2 FlagsKey()
    {
        return flagsKey;
    }
    private static void SetFlagsKey(ByteKey2 a)
    {
        flagsKey = a;
    }
    public static ByteKey2 KerningKey()
    {
        return kerningKey;
    }
    private static void SetKerningKey(ByteKey2 a)
    {
        kerningKey = a;
    }
    public static ByteKey2 PostKey()
    {
        return postKey;
    }
    private static void SetPostKey(ByteKey2 a)
    {
        postKey = a;
    }
    /// <summary>
    /// Reads the integer under UnitsPerEmKey once and reuses it after that; GetAscent and
    /// GetDescent work the same way.
    /// </summary>
    public int GetUnitsPerEm()
    {
        if (!unitsPerEm.HasValue)
        {
            unitsPerEm = new int?(GetInt(UnitsPerEmKey()));
        }
        return unitsPerEm.Value;
    }
    public ICharacterFormatter GetCmap()
    {
        if (characterFormatter == null)
        {
            LoadCmap();
        }
        return characterFormatter;
    }
    /// <summary>
    /// Returns the NameTable that LoadNameTable builds from the entry under HmtxKey; FindGlyphIndex
    /// uses it to turn a glyph name into an index.
    /// </summary>
    public NameTable GetHmtx()
    {
        if (nameTable == null)
        {
            LoadNameTable();
        }
        return nameTable;
    }
    public RecordCache GetGlyphTable()
    {
        if (glyphTable == null)
        {
            LoadGlyphTable();
        }
        return glyphTable;
    }
    public string GetPostScriptName()
    {
        if (postScriptName == null)
        {
            // The integer is cast to ushort before the reader resolves it, so a value above 65535
            // wraps around; for example, 65536 becomes 0.
            postScriptName = GetReader().GetName((ushort)GetInt(NameKey()));
        }
        return postScriptName;
    }
    public AffineMatrix2 GetFontMatrix()
    {
        if (!fontMatrix.HasValue)
        {
            fontMatrix = new AffineMatrix2?(GetList(MatrixKey()).ToMatrix());
        }
        return fontMatrix.Value;
    }
    public LayerElement GetGlyphOffsets()
    {
        if (glyphOffsets == null)
        {
            LoadGlyphOffsets();
        }
        return glyphOffsets;
    }
    public int GetAscent()
    {
        if (!ascent.HasValue)
        {
            ascent = new int?(GetInt(AscentKey()));
        }
        return ascent.Value;
    }
    public int GetDescent()
    {
        if (!descent.HasValue)
        {
            descent = new int?(GetInt(DescentKey()));
        }
        return descent.Value;
    }
    public bool HasFlag()
    {
        if (!hasFlag.HasValue)
        {
            // True whenever the value map holds FlagsKey at all; the stored value itself is never
            // examined.
            hasFlag = new bool?(GetValueMap().ContainsKey(FlagsKey()));
        }
        return hasFlag.Value;
    }
    public byte[] GetGlyphData(int a)
    {
        return GetGlyphOffsets().GetLayer()[a];
    }
    public byte[] GetTableData(int a)
    {
        return GetReader().GetCffTable()[a];
    }
    public ContentSlot GetGlyph(string a)
    {
        return GetGlyphTable()[FindGlyphIndex(a)];
    }
    public ushort FindGlyphIndex(string a)
    {
        return GetHmtx()[a];
    }
    /// <summary>
    /// Turns the value into a name through the reader, then looks that name up in the name table.
    /// </summary>
    public ushort MapCodeToGlyph(ushort a)
    {
        return FindGlyphIndex(GetReader().GetName(a));
    }
    internal string GetGlyphName(ushort a)
    {
        return GetCmap().FormatCharacter(GetReader(), a);
    }
    public ushort ScaleGlyphValue(ushort a)
    {
        // Passes the value and the cached ascent and descent to the glyph table's roi, then
        // narrows the result to ushort, so any result outside 0..65535 wraps.
        return (ushort)GetGlyphTable().roi(a, GetAscent(), GetDescent());
    }
    public void SetGlyphValue(RenderSettings2 c, double a)
    {
        GetGlyphTable().roi(c, a);
    }
    private void LoadCmap()
    {
        int val = GetInt(CmapKey());
        if (CodeTable.IsZeroOrOne(val))
        {
            characterFormatter = CodeTable.SelectTable(val);
            return;
        }
        CharacterEncoding encoding = new CharacterEncoding(GetReader(), GetHmtx(), val);
        // The encoding goes through the reader's WriteTo before it is cached, so if that call
        // throws, the field stays null and the next GetCmap call tries again.
        GetReader().WriteTo(encoding);
        characterFormatter = encoding;
    }
    private void LoadGlyphOffsets()
    {
        ObjectDeque val = GetItem(GlyphOffsetKey());
        // Both integers come from the end of the deque, and C# evaluates arguments left to right.
        // So for a deque ending in [10, 20], the first argument is 20 and the second is 10.
        glyphOffsets = new LayerElement(this, val.PopLastInt(), val.PopLastInt());
        GetReader().WriteTo(glyphOffsets);
    }
    private void LoadNameTable()
    {
        int val = GetInt(HmtxKey());
        // A known kind gets a name table built from a predefined map and needs no further reading.
        // Any other value is passed on as a long together with the glyph table's tag number, which
        // loads the glyph table if it is not loaded yet.
        if (CodeMapTable.IsKnownKind(val))
        {
            nameTable = new NameTable(GetReader(), CodeMapTable.GetMap(val));
            return;
        }
        nameTable = new NameTable(GetReader(), (long)val, (int)GetGlyphTable().GetTagNumber());
        GetReader().WriteTo(nameTable);
    }
    private void LoadGlyphTable()
    {
        // Depends on no other cached table, so loading it never triggers another load.
        glyphTable = new RecordCache(this, GetInt(GlyphKey()));
        GetReader().WriteTo(glyphTable);
    }
}
