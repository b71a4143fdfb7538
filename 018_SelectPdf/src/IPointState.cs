/// <summary>
/// A view destination: a position, a zoom, an optional target node, and how the view fits the page.
/// </summary>
internal interface IPointState {
    System.Drawing.PointF Position();
    void Position(System.Drawing.PointF value);
    float Zoom();
    void Zoom(float value);
    ElementNode Target();
    void Target(ElementNode value);
    DestinationFitKind FitKind();
    void FitKind(DestinationFitKind value);
}
