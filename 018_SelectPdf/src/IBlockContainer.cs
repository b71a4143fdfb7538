/// <summary>
/// A provider that carries a KeepTogether flag and a replaceable array of element states.
/// </summary>
internal interface IBlockContainer : IDocumentProvider {
    bool KeepTogether();
    void KeepTogether(bool value);
    IElementState[] States();
    void States(IElementState[] value);
}
