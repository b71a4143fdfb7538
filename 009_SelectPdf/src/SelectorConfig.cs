/// <summary>
/// DomQueryBase preset whose constructor fills both query selector properties from
/// StringResolver.Decode results.
/// </summary>
internal sealed class SelectorConfig : DomQueryBase
{
    internal SelectorConfig()
    {
        QuerySelector = StringResolver.Decode(-75653576);
        QuerySelectorAll = StringResolver.Decode(-75653219);
    }
}
