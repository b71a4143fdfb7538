/*
 * Provides the shared behaviour of a PDF font. It holds style flags, encoding, subtype and size,
 * measures text from a per-character width table, and fills its own inherited name table with font
 * entries before serializing it. Both constructors run Initialize, which sets Type1,
 * WinAnsiEncoding and 12 points and adds a default name entry. Measuring flows from MeasureText
 * through MeasureString to MeasureChar, which scales GetCharWidths entries by FontSize. WriteTo
 * adds descriptor and encoding entries, lets the base table write itself, then marks the font as
 * subset-enabled, so a font name must be set through SetFontName or LoadFrom before writing.
 */
using System;
using System.Diagnostics;
using System.Drawing;

using math = System.Math;

/// <summary>
/// Subclasses supply line metrics and may replace the width table, glyph measuring and the
/// serialization steps.
/// </summary>
internal abstract class FontBase : NamedObjectTable, Font2
{
    #region - Fields -
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ObjectUri fontName;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private StandardFontFace fontFamily;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private FontFileFormat fontSubtype;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private CMapEncoding encoding;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float fontSize;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool embedded;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool kerned = true;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private FontDescriptor2 descriptor;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool bold;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool italic;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool subset;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool strikeout;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool vertical;
    #endregion

    /// <summary>
    /// MeasureText multiplies the number of text pieces by this value to get the height.
    /// </summary>
    public abstract float LineHeight { get; }
    protected internal abstract float Ascent();
    protected internal abstract float Descent();
    /// <summary>
    /// MeasureString adds this value twice to every string width it returns.
    /// </summary>
    protected internal abstract float Spacing();

    public FontBase()
    {
        fontFamily = StandardFontFace.Helvetica;

        // Runs after the base constructor has created the entry table, so ContainsName and
        // AddNamedItem in Initialize have a table to work on.
        Initialize();
    }

    protected FontBase(StandardFontFace family)
    {
        fontFamily = family;

        Initialize();
    }

    public StandardFontFace FontFamily
    {
        get { return fontFamily; }
    }

    public FontFileFormat GetFontSubtype()
    {
        return fontSubtype;
    }

    public virtual bool IsBold
    {
        get { return bold; }
        set
        {
            if (bold != value) {
                bold = value;
            }
        }
    }

    public virtual bool IsItalic
    {
        get { return italic; }
        set
        {
            if (italic != value) {
                italic = value;
            }
        }
    }

    public virtual bool IsStrikeout
    {
        get { return strikeout; }
        set
        {
            if (strikeout != value) {
                strikeout = value;
            }
        }
    }

    public virtual bool IsVertical
    {
        get { return vertical; }
        set
        {
            if (vertical != value) {
                vertical = value;
            }
        }
    }

    public CMapEncoding GetEncoding()
    {
        return encoding;
    }
    public void SetEncoding(CMapEncoding value)
    {
        if (encoding != value) {
            encoding = value;
        }
    }

    public bool IsEmbedded()
    {
        return embedded;
    }
    public void SetEmbedded(bool value)
    {
        if (embedded != value) {
            embedded = value;
        }
    }

    public bool GetKerned()
    {
        return kerned;
    }
    public void SetKerned(bool value)
    {
        if (kerned != value) {
            kerned = value;
        }
    }

    /// <summary>
    /// Derived from FontFamily, not from the fontSubtype field; IsSameAs compares fonts by this
    /// string.
    /// </summary>
    public virtual string GetFontSubtypeName
    {
        get { return DrawingHelpers.EnumToName(FontFamily); }
    }

    protected internal ObjectUri GetFontName()
    {
        return fontName;
    }
    /// <summary>
    /// Null is refused here, while ReadFontName assigns the field directly.
    /// </summary>
    protected internal void SetFontName(ObjectUri value)
    {
        if (value == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        fontName = value;
    }

    internal FontDescriptor2 GetDescriptor()
    {
        return descriptor;
    }
    internal void SetDescriptor(FontDescriptor2 value)
    {
        if (descriptor != value) {
            descriptor = value;
        }
    }

    /// <summary>
    /// Requires fontName to be set first; WriteDescriptors calls this during WriteTo.
    /// </summary>
    internal string GetFontNameText()
    {
        return fontName.GetPath();
    }

    internal bool IsSubsetEnabled()
    {
        return subset;
    }
    /// <summary>
    /// WriteTo sets this to true after every write.
    /// </summary>
    internal void SetSubset(bool value)
    {
        if (subset != value) {
            subset = value;
        }
    }

    public SizeF MeasureText(string text)
    {
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // An empty string gives a zero size, but a non-empty text whose pieces are all empty still
        // gets a height.
        if (text.Length == 0) {
            return SizeF.Empty;
        }
        SizeF sizeF = SizeF.Empty;
        // Width is that of the widest non-empty piece and height counts every piece, empty ones
        // included; three pieces with a LineHeight of 14 give a height of 42.
        string[] array = DrawingHelpers.ExtractCaptureGroups(text);
        float num = 0f;
        for (int i = 0; i < array.Length; i++) {
            string line = array[i];
            if (line != null && line.Length > 0) {
                num = math.Max(num, MeasureString(line));
            }
        }
        sizeF.Width = num;
        sizeF.Height = array.Length * LineHeight;
        return sizeF;
    }

    public virtual float MeasureChar(char c)
    {
        // The width table starts at the space character: ' ' (32) maps to index 0, and every code
        // below 32 is clamped to index 0 as well.
        int num = c - 32;
        num = ((num >= 0) ? num : 0);
        // Entries are in thousandths of the font size, so an entry of 500 at 12 points gives 500 *
        // 0.001 * 12 = 6.0; codes past the end of the table throw.
        if (num < GetCharWidths().Length) {
            return (float)GetCharWidths()[num] * 0.001f * FontSize;
        }
        throw new IndexOutOfRangeException(StringResolver.Decode(-75891670));
    }

    public virtual float MeasureString(string text)
    {
        if (text == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        float num = 0f;
        for (int i = 0; i < text.Length; i++) {
            char c = text[i];
            // Line-break characters add no width.
            if (!DrawingHelpers.IsLineBreakChar(c)) {
                num += MeasureChar(c);
            }
        }
        // This is applied even to an empty string, which therefore measures 2 * Spacing().
        num += 2f * Spacing();
        return num;
    }

    public virtual float MeasureGlyphs(ushort[] glyphs)
    {
        // The base font always throws here; glyph measuring needs a subclass override.
        throw new Exception(StringResolver.Decode(-75891263));
    }

    public virtual string GetDefaultName()
    {
        return StringResolver.Decode(-75596960);
    }

    public virtual int[] GetCharWidths()
    {
        return LookupTables3.Lookup0;
    }

    public virtual float FontSize
    {
        get { return fontSize; }
        set
        {
            // The size is written under a lock on this instance; reads take no lock.
            if (fontSize != value) {
                lock (this) {
                    fontSize = value;
                }
            }
        }
    }

    public virtual Font GetMenuFont()
    {
        // Copies the name, point size and style into a new Font that the caller owns.
        using (Font menuFont = SystemFonts.MenuFont) {
            //---------------------------------------------------------
            return new Font(menuFont.Name, menuFont.SizeInPoints, menuFont.Style);
        }
    }

    /// <summary>
    /// The document is not used; this delegates to CreateObject.
    /// </summary>
    public virtual Font2 CreateFromSource(Document2 document)
    {
        return CreateObject();
    }

    public virtual Font2 CreateObject()
    {
        Font2 font = null;
        // Only built-in fonts are recreated, from FontFamily and with only FontSize copied; any
        // other descriptor yields null.
        if (GetDescriptor() == FontDescriptor2.Builtin) {
            font = FontFactory.CreateStandardFont(FontFamily);
            font.FontSize = FontSize;
        }
        return font;
    }

    public virtual bool IsSameAs(FontBase other)
    {
        bool result = false;
        if (other != null) {
            // Uses == on both the subtype name string and the descriptor.
            result = (GetFontSubtypeName == other.GetFontSubtypeName && GetDescriptor() == other.GetDescriptor());
        }
        return result;
    }

    /// <summary>
    /// Entries must be added before base.WriteTo serializes the table. AddNamedItem overwrites
    /// existing keys, so writing twice replaces entries instead of duplicating them.
    /// </summary>
    public override void WriteTo(CompressingWriter writer)
    {
        if (writer == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        //---------------------------------------------------------
        WriteDescriptors();
        //---------------------------------------------------------
        WriteEncodingEntry();
        //---------------------------------------------------------
        base.WriteTo(writer);
        //---------------------------------------------------------
        SetSubset(true);
    }

    /// <summary>
    /// Only the font name is taken from the document.
    /// </summary>
    protected internal virtual void LoadFrom(Document2 document)
    {
        ReadFontName(document);
    }

    private void Initialize()
    {
        fontSubtype = FontFileFormat.Type1;
        encoding = CMapEncoding.WinAnsiEncoding;
        fontSize = 12f;
        // The default entry is added only when absent, so a value already in the table is kept.
        if (!ContainsName(StringResolver.Decode(-75527449))) {
            ObjectUri defaultName = new ObjectUri(StringResolver.Decode(-75596960));
            AddNamedItem(StringResolver.Decode(-75527449), defaultName);
        }
    }

    protected internal virtual void ReadFontName(Document2 document)
    {
        // The name comes from the document's unique id and bypasses SetFontName's null check.
        string text = document.GenerateUniqueId();
        fontName = new ObjectUri(text);
    }

    protected void SetFontFamily(StandardFontFace family)
    {
        fontFamily = family;
    }

    protected void SetFontSubtype(FontFileFormat format)
    {
        fontSubtype = format;
    }

    protected virtual void WriteDescriptors()
    {
        // The subtype entry uses fontSubtype.ToString(), the default entry uses GetDefaultName(),
        // and the base font entry needs fontName already set.
        ObjectUri subtypeName = new ObjectUri(GetFontSubtype().ToString());
        AddNamedItem(StringResolver.Decode(-75527467), subtypeName);
        ObjectUri baseFontName = new ObjectUri(GetFontNameText());
        AddNamedItem(StringResolver.Decode(-75528125), baseFontName);
        ObjectUri defaultName = new ObjectUri(GetDefaultName());
        AddNamedItem(StringResolver.Decode(-75528016), defaultName);
    }

    protected virtual void WriteEncodingEntry()
    {
        // No entry is written for CMapEncoding.Empty; IdentityH uses a resolved string and other
        // encodings use their enum name.
        if (GetEncoding() != CMapEncoding.Empty) {
            ObjectUri encodingName = new ObjectUri((GetEncoding() == CMapEncoding.IdentityH) ? StringResolver.Decode(-75528296) : GetEncoding().ToString());
            AddNamedItem(StringResolver.Decode(-75528045), encodingName);
        }
    }
}
