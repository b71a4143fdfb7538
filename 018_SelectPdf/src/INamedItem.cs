/// <summary>
/// An element with a name that can be read and written.
/// </summary>
internal interface INamedItem : IElementBase {
    string Name();
    void Name(string value);
}
