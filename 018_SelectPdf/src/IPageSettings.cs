/// <summary>
/// Per-item settings bound to a read-only Document and configuration entry. They include a label,
/// title, description, timestamp, selection flags, an active flag and an input handler.
/// </summary>
internal interface IPageSettings {
    Document Document();
    string Label();
    void Label(string value);
    AnnotationFlags Selection();
    void Selection(AnnotationFlags value);
    IArchiveEntry Configuration();
    string Title();
    void Title(string value);
    string Description();
    void Description(string value);
    System.DateTime Timestamp();
    void Timestamp(System.DateTime value);
    bool IsActive();
    void IsActive(bool value);
    InputHandler InputHandler();
    void InputHandler(InputHandler value);
}
