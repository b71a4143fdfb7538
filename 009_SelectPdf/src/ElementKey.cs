/// <summary>
/// Holds a 32-bit identifier and a 16-bit ordinal, which LoadFrom reads in that order; the setters
/// are private, so only LoadFrom fills them, and ToString encodes only the identifier through
/// KeyTable.
/// </summary>
internal sealed class ElementKey
{
	private uint identifier;

	private ushort ordinal;

	public uint Identifier()
	{
		return this.identifier;
	}

	private void SetIdentifier(uint value)
	{
		this.identifier = value;
	}

	public ushort Ordinal()
	{
		return this.ordinal;
	}

	private void SetOrdinal(ushort value)
	{
		this.ordinal = value;
	}

	public void LoadFrom(BinaryPacketReader reader)
	{
		this.SetIdentifier(reader.ReadUInt32());
		this.SetOrdinal(reader.ReadUInt16());
	}

	public override string ToString()
	{
		return KeyTable.EncodeToString(this.Identifier());
	}
}
