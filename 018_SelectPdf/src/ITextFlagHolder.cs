/// <summary>
/// Holds text together with a flag that says whether the text is HTML.
/// </summary>
internal interface ITextFlagHolder : IDocumentProvider {
    string Text();
    void Text(string value);
    bool IsHtml();
    void IsHtml(bool value);
}
