/// <summary>
/// Builds a Pair from two values, letting the compiler infer both type arguments.
/// </summary>
internal static class PairFactory
{
	public static Pair<T1, T2> CreatePair<T1, T2>(T1 item1, T2 item2)
	{
		return new Pair<T1, T2>(item1, item2);
	}
}
