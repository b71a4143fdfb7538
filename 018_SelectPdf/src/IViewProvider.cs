/// <summary>
/// An element that exposes a read-only view destination.
/// </summary>
internal interface IViewProvider : IElementBase {
    IPointState Destination();
}
