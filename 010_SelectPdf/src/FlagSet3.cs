/// <summary>
/// Holds an int of bit flags: Merge ORs another set's bits into this one in place, Intersect
/// returns a new set holding only the bits both share, and comparisons read the other set's integer
/// through ToBitSet.
/// </summary>
internal sealed class FlagSet3
{
	private int value;

	internal FlagSet3(int value)
	{
		this.value = value;
	}

	internal static readonly FlagSet3 DefaultMask = new FlagSet3(33023);

	internal void Merge(FlagSet3 other)
	{
		value |= other.ToBitSet().GetValue();
	}

	internal bool IsDefaultMask()
	{
		return value == DefaultMask.value;
	}

	internal FlagSet3 Intersect(FlagSet3 other)
	{
		FlagSet3 result = new FlagSet3(0);
		result.Merge(new FlagSet3(value & other.ToBitSet().GetValue()));
		return result;
	}

	internal bool HasDifference(FlagSet3 other)
	{
		return (other.ToBitSet().GetValue() ^ value) != 0;
	}

	public BitSet ToBitSet()
	{
		return new BitSet(value);
	}
}
