/// <summary>
/// A document provider that carries a name that can be read and written.
/// </summary>
internal interface INameHolder : IDocumentProvider {
    string Name();
    void Name(string value);
}
