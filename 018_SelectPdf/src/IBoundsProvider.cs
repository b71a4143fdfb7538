/// <summary>
/// Box geometry with read-only metrics. Size, location and the combined bounds rectangle can each
/// be read and set separately.
/// </summary>
internal interface IBoundsProvider {
    BoxMetrics Metrics();
    System.Drawing.SizeF Size();
    void Size(System.Drawing.SizeF value);
    System.Drawing.PointF Location();
    void Location(System.Drawing.PointF value);
    System.Drawing.RectangleF Bounds();
    void Bounds(System.Drawing.RectangleF value);
}
