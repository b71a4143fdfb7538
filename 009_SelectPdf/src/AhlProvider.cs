/// <summary>
/// Returns the base handler as a TextRegion, or null when the handler is some other type.
/// </summary>
internal sealed class AhlProvider : ConnectionContext
{
    public TextRegion GetAhl()
    {
        return GetHandler() as TextRegion;
    }
}
