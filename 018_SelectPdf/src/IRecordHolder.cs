/// <summary>
/// A document provider that carries one RecordData value that can be read and written.
/// </summary>
internal interface IRecordHolder : IDocumentProvider {
    RecordData Record();
    void Record(RecordData value);
}
