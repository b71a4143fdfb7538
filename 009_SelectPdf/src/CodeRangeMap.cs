/// <summary>
/// Maps character codes in an inclusive range to glyph indexes, either by adding a fixed offset or
/// by looking up an array indexed from the first code and adding the offset to the result. Codes
/// outside the range, past the end of the array, or whose array entry is zero all map to glyph 0.
/// </summary>
internal sealed class CodeRangeMap
{
    private ushort _firstCode;
    private ushort _lastCode;
    private short _startGlyphID;
    private ushort[] _glyphArray;

    public CodeRangeMap(ushort firstCode, ushort lastCode, short startGlyphID)
    {
        _firstCode = firstCode;
        _lastCode = lastCode;
        _startGlyphID = startGlyphID;
    }

    public CodeRangeMap(ushort firstCode, ushort lastCode, short startGlyphID, ushort[] glyphArray)
    {
        _firstCode = firstCode;
        _lastCode = lastCode;
        _startGlyphID = startGlyphID;
        _glyphArray = glyphArray;
    }

    /// <summary>
    /// True when code does not exceed the last code of the range; the first code is not checked.
    /// </summary>
    public bool IsBeforeEnd(ushort code)
    {
        return _lastCode >= code;
    }

    public ushort GetGlyph(ushort code)
    {
        if (code < _firstCode || code > _lastCode)
        {
            return 0;
        }
        if (_glyphArray == null)
        {
            // The sum wraps within ushort; for example, a start of -29 with code 32 gives 3.
            return (ushort)(code + (ushort)_startGlyphID);
        }
        int num = code - _firstCode;
        if (num >= _glyphArray.Length || _glyphArray[num] == 0)
        {
            return 0;
        }
        // For example, with first code 65, array [0,5] and start 10, code 65 maps to 0 and code 66
        // maps to 15.
        return (ushort)(_glyphArray[num] + (ushort)_startGlyphID);
    }
}
