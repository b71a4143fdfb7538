/// <summary>
/// Two masks are equal only when they are the same type and their bits arrays match through
/// DataHelper; both Equals and GetHashCode depend only on those bits.
/// </summary>
internal sealed class BitMask
{
	private readonly long[] bits;

	public override bool Equals(
		object obj)
	{
		if (this == obj)
		{
			return true;
		}

		if (obj == null || GetType() != obj.GetType())
		{
			return false;
		}

		BitMask other = (BitMask)obj;

		return DataHelper.ArraysEqual(this.bits, other.bits);
	}

	public override int GetHashCode()
	{
		return DataHelper.ArrayHashCode(this.bits);
	}
}
