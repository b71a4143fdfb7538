/// <summary>
/// Empty sealed class with no members and no behaviour.
/// </summary>
internal sealed class NoOpHelper
{
}
