/// <summary>
/// Opens a font table section from the font's reader at a given offset and length, and lazily
/// builds a reader for its layer data that is shared by all later calls.
/// </summary>
internal sealed class LayerElement : ValueTable
{
    private readonly FontProgram fontProgram;
    private PagedBlockReader layerReader;
    private static ByteKey2 defaultColor;

    static LayerElement() => SetDefaultColor(new ByteKey2(19));

    public LayerElement(FontProgram font, long offset, int length) : base(font.GetReader(), offset, length) => this.fontProgram = font;

    public static ByteKey2 GetDefaultColor() => defaultColor;

    private static void SetDefaultColor(ByteKey2 value)
    {
        defaultColor = value;
    }

    public PagedBlockReader GetLayer()
    {
        if (this.layerReader == null)
        {
            // The layer starts at the section position plus an int read with the static key, uses
            // the font's units per em, and is registered with the reader only once.
            this.layerReader = new PagedBlockReader(this.GetReader(), this.fontProgram.GetUnitsPerEm(), this.GetPosition() + this.GetInt(GetDefaultColor()));
            this.GetReader().aqil(this.layerReader);
        }

        return this.layerReader;
    }
}
