/// <summary>
/// Checks each 8-byte block from offset up to end with IsWeakKey, stopping at the first weak block.
/// </summary>
internal sealed class TripleDesKeyBuilder : ByteUtil
{
	internal static bool HasWeakKey(byte[] key, int offset, int end)
	{
		for (int i = offset; i < end; i += 8)
		{
			if (ByteUtil.IsWeakKey(key, i))
			{
				return true;
			}
		}
		return false;
	}
}
