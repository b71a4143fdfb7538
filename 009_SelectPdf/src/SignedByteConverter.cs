/// <summary>
/// Reads one byte and returns it minus 139 as sbyte: 140 gives 1.
/// </summary>
internal sealed class SignedByteConverter : ValidatorBase
{
	public override object Evaluate(ResolvedObject value)
	{
		return (sbyte)(value.ReadByte() - 139);
	}
}
