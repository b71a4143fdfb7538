/// <summary>
/// Sets the inherited QuerySelectorAll text once, at construction, from StringResolver.
/// </summary>
internal sealed class QuerySelectorAllSource : DomQueryBase {
    internal QuerySelectorAllSource() {
        QuerySelectorAll = StringResolver.Decode(-75656191);
    }
}
