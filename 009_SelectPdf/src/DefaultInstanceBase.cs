/// <summary>
/// Abstract base whose static readonly Empty field is shared by every subclass.
/// </summary>
internal abstract class DefaultInstanceBase
{
	public static readonly DefaultInstanceBase Empty;
}
