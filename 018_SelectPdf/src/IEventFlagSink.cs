/// <summary>
/// Reads a handled flag, while the write overload takes a DocumentEngine instead of a bool.
/// </summary>
internal interface IEventFlagSink {
    bool Handled();
    void Handled(DocumentEngine engine);
}
