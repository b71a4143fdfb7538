/// <summary>
/// Skips one byte and returns the next two as a big-endian signed short.
/// </summary>
internal class Int16Reader : ValidatorBase
{
	public override object Evaluate(ResolvedObject source)
	{
		source.ReadByte();
		byte high = source.ReadByte();
		byte low = source.ReadByte();
		return (short)((int)high << 8 | (int)low);
	}
}
