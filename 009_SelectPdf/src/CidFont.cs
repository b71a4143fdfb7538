/*
 * Represents a built-in Type 0 Asian-language font whose descriptor data comes from a static table
 * of cache entries, loaded once when the type is first used. Construction chooses a table slot
 * from the font kind and the writing modes in its name, and keeps a clone of that entry. Writing
 * runs PrepareDescriptor before the base write; it builds the descendant font dictionary and
 * stores the widths array. WriteDescriptors later passes that array as the CIDToGIDMap and throws
 * if it is still unset. Metrics are fixed values rather than read from font data.
 */
using System;

internal sealed partial class CidFont : FontBase
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private CjkFontInfo fontInfo;

    /// <summary>
    /// Shared by every instance; GetEntryIndex reads slots 0 through 27 from it.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private static CacheEntry[] entries;

    /// <summary>
    /// Null until SetDescendantFont runs, and SetCidToGidMap throws while it is still null.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfArray widthsArray;

    /// <summary>
    /// This instance's entry, cloned from the shared table in Configure and read for the name,
    /// descriptor, system info, data and key.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private CacheEntry entry;

    public CidFont(CjkFontInfo font) : this()
    {
        fontInfo = font;
        Configure();
    }

    static CidFont()
    {
        entries = LoadEntries();
    }

    public CjkFontInfo FontType()
    {
        return fontInfo;
    }

    /// <summary>
    /// When the font kind changes, the parameterless Configure runs again so entry is chosen
    /// for the new kind.
    /// </summary>
    public void Configure(CjkFontInfo font)
    {
        if (fontInfo != font)
        {
            fontInfo = font;
            Configure();
        }
    }

    private int GetLastChar()
    {
        return 255;
    }

    private int GetFirstChar()
    {
        return 0;
    }

    private PdfElement2 GetDescriptor()
    {
        return entry.Options();
    }

    private bool HasHorizontalMode()
    {
        // The writing mode is found by searching for a substring in the enum value's name, so one
        // name can match both modes.
        return fontInfo.ToString().IndexOf("Horizontal") != -1;
    }

    private bool HasVerticalMode()
    {
        return fontInfo.ToString().IndexOf("Vertical") != -1;
    }

    /// <summary>
    /// Each font kind owns four consecutive slots: base for neither mode, base+1 for Horizontal
    /// only, base+2 for Vertical only, base+3 for both. Here the base is 0, so a name containing
    /// only Vertical gives slot 2.
    /// </summary>
    private int GetHeiseiKakuGothicIndex()
    {
        int offset = 0;
        if (HasHorizontalMode())
        {
            if (HasVerticalMode())
            {
                offset = 3;
                return offset;
            }
        }

        if (HasHorizontalMode())
            offset = 1;
        else if (HasVerticalMode())
            offset = 2;
        return offset;
    }

    /// <summary>
    /// Same scheme with base 4, so a name carrying both modes gives slot 7.
    /// </summary>
    private int GetHeiseiMinchoIndex()
    {
        int offset = 4;
        if (HasHorizontalMode())
        {
            if (HasVerticalMode())
            {
                offset = 7;
                return offset;
            }
        }

        if (HasHorizontalMode())
            offset = 5;
        else if (HasVerticalMode())
            offset = 6;
        return offset;
    }

    private int GetHanyangGothicIndex()
    {
        int offset = 8;
        if (HasHorizontalMode())
        {
            if (HasVerticalMode())
            {
                offset = 11;
                return offset;
            }
        }

        if (HasHorizontalMode())
            offset = 9;
        else if (HasVerticalMode())
            offset = 10;
        return offset;
    }

    private int GetHanyangMyeongJoIndex()
    {
        int offset = 12;
        if (HasHorizontalMode())
        {
            if (HasVerticalMode())
            {
                offset = 15;
                return offset;
            }
        }

        if (HasHorizontalMode())
            offset = 13;
        else if (HasVerticalMode())
            offset = 14;
        return offset;
    }

    private int GetMonotypeHeiIndex()
    {
        int offset = 16;
        if (HasHorizontalMode())
        {
            if (HasVerticalMode())
            {
                offset = 19;
                return offset;
            }
        }

        if (HasHorizontalMode())
            offset = 17;
        else if (HasVerticalMode())
            offset = 18;
        return offset;
    }

    private int GetMonotypeSungIndex()
    {
        int offset = 20;
        if (HasHorizontalMode())
        {
            if (HasVerticalMode())
            {
                offset = 23;
                return offset;
            }
        }

        if (HasHorizontalMode())
            offset = 21;
        else if (HasVerticalMode())
            offset = 22;
        return offset;
    }

    private int GetSinoTypeSongIndex()
    {
        int offset = 24;
        if (HasHorizontalMode())
        {
            if (HasVerticalMode())
            {
                offset = 27;
                return offset;
            }
        }

        if (HasHorizontalMode())
            offset = 25;
        else if (HasVerticalMode())
            offset = 26;
        return offset;
    }

    /// <summary>
    /// The seven kinds use bases 0, 4, 8, 12, 16, 20 and 24. Any other kind leaves -1, and the
    /// array access in Configure then throws IndexOutOfRangeException.
    /// </summary>
    private int GetEntryIndex()
    {
        int id = -1;
        switch (FontType())
        {
            case CjkFontInfo.HeiseiKakuGothicW5:
            {
                id = GetHeiseiKakuGothicIndex();
                break;
            }

            case CjkFontInfo.HeiseiMinchoW3:
            {
                id = GetHeiseiMinchoIndex();
                break;
            }

            case CjkFontInfo.HanyangSystemsGothicMedium:
            {
                id = GetHanyangGothicIndex();
                break;
            }

            case CjkFontInfo.HanyangSystemsShinMyeongJoMedium:
            {
                id = GetHanyangMyeongJoIndex();
                break;
            }

            case CjkFontInfo.MonotypeHeiMedium:
            {
                id = GetMonotypeHeiIndex();
                break;
            }

            case CjkFontInfo.MonotypeSungLight:
            {
                id = GetMonotypeSungIndex();
                break;
            }

            case CjkFontInfo.SinoTypeSongLight:
            {
                id = GetSinoTypeSongIndex();
                break;
            }
        }

        return id;
    }

    private string GetEntryKey()
    {
        return entry.Key();
    }

    private PdfArray GetWidthsArray()
    {
        return widthsArray;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override string GetFontSubtypeName()
    {
        return DrawingHelpers.EnumToName(FontType());
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override string GetDefaultName()
    {
        // Comes from the cloned entry's options, so two fonts built on the same table slot report
        // the same name.
        return entry.Options().Name();
    }

    protected override void WriteDescriptors()
    {
        // After the base descriptors are written, ToUnicode receives a reference built from the
        // entry key, and CIDToGIDMap receives the array that SetDescendantFont stored.
        base.WriteDescriptors();
        SetToUnicode(GetEntryKey());
        SetCidToGidMap(GetWidthsArray());
    }

    public override void WriteTo(CompressingWriter writer)
    {
        if (writer == null)
        {
            throw new Exception("Trying to load null font.");
        }

        // Builds the descendant dictionary, stores the widths array and writes the entry's tags
        // onto the descriptor before base.WriteTo runs.
        PrepareDescriptor();
        base.WriteTo(writer);
    }

    public override bool IsSameAs(FontBase other)
    {
        if (other == null)
        {
            return false;
        }

        // Fonts compare equal when their default names match, whatever their size.
        return this.GetDefaultName() == other.GetDefaultName();
    }

    [System.Runtime.CompilerServices.SpecialName]
    protected internal override float Ascent()
    {
        return 0.0f;
    }

    [System.Runtime.CompilerServices.SpecialName]
    protected internal override float Descent()
    {
        return 0.0f;
    }

    [System.Runtime.CompilerServices.SpecialName]
    protected internal override float Spacing()
    {
        return 0.0f;
    }

    /// <summary>
    /// Width is a fixed 6 for codes below 256 and 12 for all others, so 'A' (65) measures 6 and
    /// U+4E2D measures 12. The font size is not applied.
    /// </summary>
    public override float MeasureChar(char character)
    {
        if (character < 256)
        {
            return 6.0f;
        }

        return 12.0f;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override float LineHeight()
    {
        return this.FontSize();
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override int[] GetCharWidths()
    {
        // An empty array, so this font reports no per-character width table.
        return new int[0];
    }

    public override Font2 CreateFromSource(Document2 controller)
    {
        return this.CreateObject();
    }

    public override Font2 CreateObject()
    {
        // The copy gets a fresh entry chosen from the font kind and takes over only the font size.
        CidFont type3 = new CidFont(FontType());
        type3.FontSize(this.FontSize());
        return type3;
    }

    internal void Configure()
    {
        SetFontSubtype(FontFileFormat.Type0);
        SetEncoding(CMapEncoding.Unknown);
        entry = entries[GetEntryIndex()].Clone() as CacheEntry;
    }

    private void PrepareDescriptor()
    {
        SetDescendantFont(GetDescriptor());
        GetDescriptor().WriteAttributes(entry.Tags());
    }

    private void SetDescendantFont(PdfElement2 fontDescriptor)
    {
        // A null descriptor stops the write before any dictionary is built.
        if (fontDescriptor == null)
        {
            throw new Exception("Invalid name.");
        }

        SerializableRecord dictionary = new SerializableRecord();

        // The dictionary carries the CIDFontType2 subtype, this font's name, the descriptor,
        // system info copied field by field from the entry's meta, the number 1000 and the entry's
        // data.
        dictionary.SetItem(CidFontSubtype.CIDFontType2);
        dictionary.SetText(GetDefaultName());
        dictionary.SetRecord(fontDescriptor);

        NamedAttribute systemInfo = new NamedAttribute();

        systemInfo.Name(entry.Meta().Name());
        systemInfo.Owner(entry.Meta().Owner2());
        systemInfo.Rank(entry.Meta().Rank());

        dictionary.SetTarget(systemInfo);

        dictionary.SetNumber(1000);
        dictionary.SetValue(entry.Data());

        RightsMetadataNode widths = new RightsMetadataNode();

        widths.SetOwner(GetDefaultName());
        PdfArray variableWidths = new PdfArray();
        WrappedSource array = new WrappedSource(dictionary);
        // The dictionary is wrapped as the only element of this array, which becomes widthsArray
        // and so the value later written as CIDToGIDMap.
        variableWidths.AddItem(array);

        this.widthsArray = variableWidths;

        widths.SetDetails(variableWidths);

        widths.SetTerms(entry.Key());
        widths.SetOwner(GetDefaultName());
    }

    private void SetToUnicode(string data)
    {
        // The entry key string becomes an object reference stored under ToUnicode.
        ObjectUri cmap = new ObjectUri(data);
        SetNamed("ToUnicode", cmap);
    }

    private void SetCidToGidMap(PdfArray data)
    {
        if (data == null)
        {
            throw new Exception("Invalid name.");
        }

        SetNamed("CIDToGIDMap", data);
    }

    /// <summary>
    /// Adds FirstChar 0 only when that name is absent, so an existing value is kept.
    /// </summary>
    protected void EnsureMinimum()
    {
        if (!ContainsName("FirstChar"))
        {
            FixedValue firstChar = new FixedValue(GetFirstChar());
            AddNamedItem("FirstChar", firstChar);
        }
    }

    /// <summary>
    /// Adds LastChar 255 only when absent, leaving any existing value in place.
    /// </summary>
    protected void EnsureMaximum()
    {
        if (!ContainsName("LastChar"))
        {
            FixedValue lastChar = new FixedValue(GetLastChar());
            AddNamedItem("LastChar", lastChar);
        }
    }
}
