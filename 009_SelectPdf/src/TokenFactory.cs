/// <summary>
/// Builds a token by joining the current ticks, the managed heap size and a post-incremented static
/// counter with a separator, then encoding the text as ASCII and passing the bytes through
/// ResourceReader.ReadEntryBytes.
/// </summary>
internal sealed class TokenFactory {
	internal static long tokenCounter = System.DateTime.Now.Ticks + System.Environment.TickCount;

	internal static byte[] CreateUniqueToken()
	{
		long ticks = System.DateTime.Now.Ticks + System.Environment.TickCount;
		long memory = System.GC.GetTotalMemory(forceFullCollection: false);
		long counter = tokenCounter;
		tokenCounter = counter + 1;
		string s = string.Concat(new string[]
		{
			ticks.ToString(),
			StringResolver.Decode(-75684067),
			memory.ToString(),
			StringResolver.Decode(-75684067),
			counter.ToString()
		});
		byte[] array = null;
		array = System.Text.Encoding.ASCII.GetBytes(s);
		return new ResourceReader().ReadEntryBytes(StringResolver.Decode(-75933365), array);
	}
}
