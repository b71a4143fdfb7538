/// <summary>
/// An outline entry with text, colour and font style. Children and a read-only Parent form a tree,
/// and each entry points to an IPointState destination.
/// </summary>
internal interface IElementDescriptor {
    string Text();
    void Text(string value);
    NativeColor Color();
    void Color(NativeColor value);
    BookmarkFontStyle FontStyle();
    void FontStyle(BookmarkFontStyle value);
    IElementList Children();
    IElementDescriptor Parent();
    IPointState Destination();
    void Destination(IPointState value);
    IDocumentProvider Provider();
    void Provider(IDocumentProvider value);
}
