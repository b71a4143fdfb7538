/*
 * Declares a drawing surface modelled on System.Drawing.Graphics. It strokes and fills shapes,
 * draws images and text, and sets transforms, page scale and unit, and clip. BeginContainer and
 * Save return GraphicsContainer and GraphicsState tokens, which callers later pass to EndContainer
 * and Restore, so nested scopes open and close in matching order. Nearly every member passes
 * System.Drawing objects straight through. Flush, ResetClip, ResetTransform, ResetState and
 * ReleaseHdc take no arguments.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

internal interface IGraphicsContext
{
    GraphicsContainer BeginContainer();

    /// <summary>
    /// This overload takes a destination and a source rectangle measured in unit. Its token goes to
    /// EndContainer, the same as the token from the parameterless overload.
    /// </summary>
    GraphicsContainer BeginContainer(RectangleF destination, RectangleF source, GraphicsUnit unit);

    void Clear(Color color);

    void DrawArc(Pen pen, RectangleF bounds, float startAngle, float sweepAngle);

    void DrawCurve(Pen pen, PointF[] points);

    /// <summary>
    /// In this method tension comes before fillMode, which is the reverse of the order in
    /// FillClosedCurve.
    /// </summary>
    void DrawClosedCurve(Pen pen, PointF[] points, float tension, FillMode fillMode);

    /// <summary>
    /// offset and segmentCount choose part of points instead of the whole array, unlike DrawCurve.
    /// </summary>
    void DrawCurveSegment(Pen pen, PointF[] points, int offset, int segmentCount, float tension);

    void DrawEllipse(Pen pen, RectangleF bounds);

    void DrawImage(Image image, RectangleF destination, RectangleF source, GraphicsUnit unit);

    void DrawImagePolygon(Image image, PointF[] destinationPoints, RectangleF source, GraphicsUnit unit);

    void DrawImageBrush(Image image, Brush brush, RectangleF destination, RectangleF source, uint flags);

    void DrawImageBrushDetailed(Image image, Brush brush, RectangleF destination, RectangleF source, uint flags, bool firstOption, Bitmap bitmap, bool secondOption);

    void DrawPolygon( Pen pen, PointF[] points);

    void DrawPath(Pen pen, GraphicsPath path);

    void DrawPie(Pen pen, RectangleF bounds, float startAngle, float sweepAngle);

    void DrawLines(Pen pen, PointF[] points);

    void DrawRectangles(Pen pen, RectangleF[] rectangles);

    void DrawString(string text, Font font, Brush brush, RectangleF layout);

    void DrawStringFormatted(string text, Font font, Brush brush, RectangleF layout, StringFormat format);

    void EndContainer(GraphicsContainer container);

    /// <summary>
    /// Here fillMode comes before tension, the reverse of DrawClosedCurve, so check both arguments
    /// when moving a call from one method to the other.
    /// </summary>
    void FillClosedCurve(Brush brush, PointF[] points, FillMode fillMode, float tension);

    void FillEllipse(Brush brush, RectangleF bounds);

    void FillPath(Brush brush, GraphicsPath path);

    /// <summary>
    /// Unlike DrawPie and FillEllipse, this method takes the bounds as four separate floats, not as
    /// a RectangleF.
    /// </summary>
    void FillPie(Brush brush, float x, float y, float width, float height, float startAngle, float sweepAngle);

    void FillPolygon(Brush brush, PointF[] points);

    void FillRectangles(Brush brush, RectangleF[] rectangles);

    void FillRegion(Brush brush, Region region);

    void MultiplyTransform(Matrix matrix, MatrixOrder order);

    void ScaleTransform(float scaleX, float scaleY);

    void ResetTransform();

    void ResetClip();

    void Restore(GraphicsState state);

    void RotateTransform(float angle, MatrixOrder order);

    GraphicsState Save();

    void TranslateTransform(float dx, float dy, MatrixOrder order);

    void IntersectClipPath(GraphicsPath path, CombineMode mode);

    void IntersectClipRect(RectangleF rect, CombineMode mode);

    void IntersectClipRegion(Region region, CombineMode mode);

    void Flush();

    /// <summary>
    /// SetClipRect takes an integer Rectangle and SetClipRectF takes a RectangleF. Neither takes
    /// the CombineMode that the IntersectClip members use.
    /// </summary>
    void SetClipRect(Rectangle rect);

    void SetClipRegion(Region region);

    void SetClipRectF(RectangleF rect);

    void ExcludeClip(Region region);

    void OffsetClip(Point offset);

    Matrix GetTransform();

    void SetTransform(Matrix matrix);

    float GetPageScale();

    void SetPageScale(float scale);

    GraphicsUnit GetPageUnit();

    void SetPageUnit(GraphicsUnit unit);

    /// <summary>
    /// Unlike ScaleTransform, this method takes a MatrixOrder, as RotateTransform and
    /// TranslateTransform do.
    /// </summary>
    void ScaleTransformOrdered(float scaleX, float scaleY, MatrixOrder order);

    void TransformPoints(CoordinateSpace destinationSpace, CoordinateSpace sourceSpace, PointF[] points);

    void ReleaseHdc();

    void ResetState();

    void HandleException(Exception exception);


}
