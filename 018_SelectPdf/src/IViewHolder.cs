/// <summary>
/// A document provider whose view destination can be read and replaced.
/// </summary>
internal interface IViewHolder : IDocumentProvider {
    IPointState Destination();
    void Destination(IPointState value);
}
