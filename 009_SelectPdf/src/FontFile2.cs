/// <summary>
/// Parses a font file from a byte array into a chain of table objects read one after another.
/// ReadTables builds each table at the end offset of the one before it, so the order head, maxp,
/// hmtx, name, cff cannot change without moving every later start. The first FontProgram in the
/// hmtx list supplies the units-per-em passed to the cff reader, and is also the program the font
/// table is built from.
/// </summary>
internal sealed class FontFile2
{
    private readonly BinaryDataReader2 reader;
    private ItemProperty fontTable;
    private BytePairRecord headTable;
    private StringTable maxpTable;
    private LazyEntryList hmtxTable;
    private StringTable3 nameTable;
    private PagedBlockReader cffTable;

    public FontFile2( byte[] data )
    {
        // Parsing happens here, in the constructor, so a constructed instance already holds every
        // table.
        reader = new BinaryDataReader2( data );
        ReadTables();
    }

    public ItemProperty GetFontTable()
    {
        return fontTable;
    }

    public BytePairRecord GetHeadTable()
    {
        return headTable;
    }

    private void SetHeadTable( BytePairRecord value )
    {
        headTable = value;
    }

    public StringTable GetMaxpTable()
    {
        return maxpTable;
    }

    private void SetMaxpTable( StringTable value )
    {
        maxpTable = value;
    }

    public LazyEntryList GetHmtxTable()
    {
        return hmtxTable;
    }

    private void SetHmtxTable( LazyEntryList value )
    {
        hmtxTable = value;
    }

    public StringTable3 GetNameTable()
    {
        return nameTable;
    }

    private void SetNameTable( StringTable3 value )
    {
        nameTable = value;
    }

    public PagedBlockReader GetCffTable()
    {
        return cffTable;
    }

    private void SetCffTable( PagedBlockReader value )
    {
        cffTable = value;
    }

    public BinaryDataReader2 GetReader()
    {
        return reader;
    }

    public string GetName( ushort id )
    {
        return GetNameTable()[id];
    }

    internal void WriteTo( SourceReader table )
    {
        // Seeks the shared reader to the table's start and lets the table read from there, between
        // PushPosition and PopPosition.
        GetReader().PushPosition();
        GetReader().Seek( table.GetPosition(), System.IO.SeekOrigin.Begin );
        table.Apply( GetReader() );
        GetReader().PopPosition();
    }

    private void ReadTables()
    {
        SetHeadTable( new BytePairRecord( this ) );
        WriteTo( ( SourceReader )GetHeadTable() );
        SetMaxpTable( new StringTable( this, GetHeadTable().GetEndOffset() ) );
        WriteTo( ( SourceReader )GetMaxpTable() );
        SetHmtxTable( new LazyEntryList( this, GetMaxpTable().GetEndOffset() ) );
        WriteTo( ( SourceReader )GetHmtxTable() );
        SetNameTable( new StringTable3( this, GetHmtxTable().GetEndOffset() ) );
        WriteTo( ( SourceReader )GetNameTable() );
        // Taken only after the four earlier tables are read, because the cff reader needs its
        // units-per-em value and its start offset.
        FontProgram program = GetHmtxTable()[0];
        SetCffTable( new PagedBlockReader( this, program.GetUnitsPerEm(), GetNameTable().GetEndOffset() ) );
        WriteTo( ( SourceReader )GetCffTable() );
        fontTable = new ItemProperty( this, program );
    }
}
