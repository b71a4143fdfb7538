/// <summary>
/// Holds a byte array, an owner name and a parent number. The byte array is copied on both set and
/// get so callers never share it, while the other two are stored as given, and null stays null.
/// </summary>
internal class ParameterSet
{
	private byte[] data;

	private DistinguishedName owner;

	private BigInteger parent;

	internal byte[] GetData()
	{
		if (this.data != null)
		{
			return (byte[])this.data.Clone();
		}
		return null;
	}

	internal void SetData(byte[] value)
	{
		this.data = (value != null ? (byte[])value.Clone() : null);
	}

	internal DistinguishedName GetOwner()
	{
		return this.owner;
	}

	internal void SetOwner(DistinguishedName value)
	{
		this.owner = value;
	}

	internal BigInteger GetParent()
	{
		return this.parent;
	}

	internal void SetParent(BigInteger value)
	{
		this.parent = value;
	}
}
