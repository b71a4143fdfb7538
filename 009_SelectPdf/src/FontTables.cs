/*
 * Holds a font's primary and secondary font files in value slots, together with raw table bytes
 * keyed by integer index.
 */
using System.Collections.Generic;

internal sealed class FontTables : Component
{
    private readonly ValueSlot2<MatrixArray> _primaryFontFile;
    private readonly ValueSlot2<MatrixArray> _secondaryFontFile;
    private readonly Dictionary<int, byte[]> _tableData;

    public MatrixArray GetPrimaryFontFile()
    {
        return _primaryFontFile.GetValue();
    }

    public MatrixArray GetSecondaryFontFile()
    {
        return _secondaryFontFile.GetValue();
    }
}
