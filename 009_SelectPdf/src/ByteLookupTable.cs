/// <summary>
/// Reads a 256-entry byte table after skipping two 16-bit values, then maps an input through it.
/// Inputs of 256 or more return 0.
/// </summary>
internal sealed class ByteLookupTable : Segment2
{
    private ushort mode;
    public byte[] table;

    public override ushort Mode()
    {
        return mode;
    }

    public override ushort Mode(ushort value)
    {
        if (value >= 0 && value < table.Length)
        {
            return table[value];
        }

        return 0;
    }

    public override void Load(ByteReader3 source)
    {
        source.ReadUInt16();
        source.ReadUInt16();

        table = new byte[256];
        for (int i = 0; i < 256; i++)
        {
            table[i] = source.ReadByte();
        }
    }
}
