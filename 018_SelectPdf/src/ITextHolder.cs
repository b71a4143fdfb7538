/// <summary>
/// A document provider that carries one text string that can be read and written.
/// </summary>
internal interface ITextHolder : IDocumentProvider {
    string Text();
    void Text(string value);
}
