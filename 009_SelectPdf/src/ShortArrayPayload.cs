/// <summary>
/// Holds an array of unsigned 16-bit values with a length prefix.
/// </summary>
internal sealed class ShortArrayPayload
{
    private ushort[] values;

    public ushort[] GetValues()
    {
        return values;
    }

    private void SetValues(ushort[] a)
    {
        values = a;
    }

    /// <summary>
    /// Reads a 16-bit count and then that many 16-bit values, replacing any earlier array; a count
    /// of 0 gives an empty array.
    /// </summary>
    public void ReadFrom(BinaryPacketReader a)
    {
        ushort count = a.ReadUInt16();
        SetValues(new ushort[count]);
        for (int i = 0; i < count; i++)
        {
            GetValues()[i] = a.ReadUInt16();
        }
    }

    /// <summary>
    /// Writes the same layout ReadFrom reads. The (ushort) cast keeps only the low 16 bits of the
    /// length, so more than 65535 values would write a wrong count.
    /// </summary>
    internal void WriteTo(BinarySerializer a)
    {
        a.WriteUInt16((ushort)GetValues().Length);
        for (int i = 0; i < GetValues().Length; i++)
        {
            a.WriteUInt16(GetValues()[i]);
        }
    }

    internal void Load(BinaryPacketReader a)
    {
        ReadFrom(a);
    }
}
