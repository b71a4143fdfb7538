internal sealed partial class EmptyValue : ValueBase
{
	/// <summary>
	/// Shared instance used wherever an empty value is needed.
	/// </summary>
	public static readonly EmptyValue Instance = new EmptyValue(true);

	/// <summary>
	/// Filled from the same table text that ToString returns, decoded as Base64.
	/// </summary>
	private static readonly byte[] data = Base64Codec.ToBytes(StringTable.Get(-1703219770));

	public override byte GetTypeCode()
	{
		return 7;
	}

	public override string ToString()
	{
		return StringTable.Get(-1703219770);
	}

	protected internal override void InitializeData()
	{
		Data = data;
	}

	protected internal override Value CreateInstance()
	{
		return new EmptyValue();
	}

	/// <summary>
	/// Writes nothing for this value.
	/// </summary>
	protected internal override void WriteTo(Value output, Context writer)
	{
	}

	public override bool Equals(object obj)
	{
		if (this == obj)
		{
			return true;
		}
		if (obj == null)
		{
			return false;
		}
		// Every EmptyValue equals every other, so the constant hash code of 0 stays consistent.
		return GetType() == obj.GetType();
	}

	public override int GetHashCode()
	{
		return 0;
	}
}
