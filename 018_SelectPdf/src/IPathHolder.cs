/// <summary>
/// A path string with its kind, per-element states and a flag saying whether the path is closed.
/// </summary>
internal interface IPathHolder : IDocumentProvider {
    string Path();
    void Path(string value);
    PathKind Kind();
    void Kind(PathKind value);
    IElementState[] States();
    void States(IElementState[] value);
    bool Closed();
    void Closed(bool value);
}
