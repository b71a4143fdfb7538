/// <summary>
/// Holds four unsigned 32-bit values accessed by position; ReadFrom fills them from a
/// BinaryPacketReader, and ToString shows only the first value, encoded through
/// KeyTable.EncodeToString.
/// </summary>
internal sealed class UintQuad
{
    private uint _flags;
    private uint _harfPointSize;
    private uint _underline;
    private uint _color;

    public uint GetFirstValue()
    {
        return this._flags;
    }

    public void SetFirstValue(uint _flags)
    {
        this._flags = _flags;
    }

    public uint GetSecondValue()
    {
        return this._harfPointSize;
    }

    public void SetSecondValue(uint _harfPointSize)
    {
        this._harfPointSize = _harfPointSize;
    }

    public uint GetThirdValue()
    {
        return this._underline;
    }

    public void SetThirdValue(uint _underline)
    {
        this._underline = _underline;
    }

    public uint GetFourthValue()
    {
        return this._color;
    }

    public void SetFourthValue(uint _color)
    {
        this._color = _color;
    }

    /// <summary>
    /// Reads four consecutive values into the first, second, third and fourth fields in that order;
    /// reordering the calls would change which field receives which value.
    /// </summary>
    public void ReadFrom(BinaryPacketReader reader)
    {
        this.SetFirstValue(reader.ReadUInt32());
        this.SetSecondValue(reader.ReadUInt32());
        this.SetThirdValue(reader.ReadUInt32());
        this.SetFourthValue(reader.ReadUInt32());
    }

    public override string ToString()
    {
        return KeyTable.EncodeToString(this.GetFirstValue());
    }
}
