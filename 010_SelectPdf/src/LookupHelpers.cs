internal sealed partial class LookupHelpers
{
	public static readonly string LookupName = StringTable.GetString(-1703390390);

	/// <summary>
	/// Uses the bit length of the order when it is known, and otherwise the field size plus one,
	/// e.g. no order and a field size of 255 give 256.
	/// </summary>
	public static int GetNextIndex(CipherFactory3 factory)
	{
		BigNumber order = factory.GetOrder();
		if (order != null)
		{
			return order.GetBitLength();
		}
		return factory.GetFieldSize() + 1;
	}

	/// <summary>
	/// Returns null rather than throwing when info is of another type.
	/// </summary>
	public static PrecomputedInfo CastToAsc(IPrecomputedInfo info)
	{
		return info as PrecomputedInfo;
	}

	/// <summary>
	/// The factory looks up or builds the precomputation stored under LookupName, with a
	/// ResolverAdapter around the element.
	/// </summary>
	public static PrecomputedInfo ResolveAsc(FieldElement2 element)
	{
		CipherFactory3 factory = element.GetFactory();
		return (PrecomputedInfo)factory.Precompute(element, LookupName, new ResolverAdapter(element));
	}

	private sealed partial class ResolverAdapter : IMapTransform
	{
		private readonly FieldElement2 element;

		internal ResolverAdapter(FieldElement2 element)
		{
			this.element = element;
		}
	}
}
