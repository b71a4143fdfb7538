/// <summary>
/// A named record with a fixed Kind and a read-only Node. It carries settable context, owner,
/// selection, dirty and style values, plus a read-only EffectiveStyle.
/// </summary>
internal interface IDataRecord {
    string Name();
    RecordKind Kind();
    object Context();
    void Context(object value);
    object Owner();
    void Owner(object value);
    bool Selected();
    void Selected(bool value);
    bool Dirty();
    void Dirty(bool value);
    ElementNode Node();
    ITextStyle Style();
    void Style(ITextStyle value);
    ITextStyle EffectiveStyle();
}
