/// <summary>
/// Gives text direction; LeftToRight is zero and thus the default.
/// </summary>
internal enum TextDirection
{
	LeftToRight,
	RightToLeft
}
