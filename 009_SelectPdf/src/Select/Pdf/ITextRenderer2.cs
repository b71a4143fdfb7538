/*
 * Core drawing contract for text, lines, shapes, glyphs and images. IGraphicsContext extends it,
 * so every graphics context also implements these members. Every member except MeasureImage and
 * MeasureString ends with a RenderContext2 and a RectangleF; those two take only their inputs.
 */
namespace Select.Pdf
{
    using System.Drawing;

    internal interface ITextRenderer2
    {
        void DrawTextAtPoint(PointF szlTextPos, string strText, Font2 fntFont, RenderContext2 strfmtString, RectangleF rclClipRectangle);
        /// <summary>
        /// Returns a string, whereas MeasureString and MeasureImage below return a SizeF.
        /// </summary>
        string MeasureTextInRect(RectangleF szlLayoutRect, string strText, Font2 fntFont, RenderContext2 strfmtString, RectangleF rclContainer);
        void DrawPolyline(PointF[] paszlArcPts, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
        void DrawGlyphs(PointF szlTextPos, PathSegment2[] achChars, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
        void DrawSegment(PointF szlStart, PointF szlEnd, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
        void DrawRect(RectangleF rclArcRect, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
        void DrawArcAt(PointF szlStart, float fSweepAngle, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
        void DrawBezierAt(PointF szlStart, float fSweepAngle, float fCenterX, float fCenterY, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
        /// <summary>
        /// Returns an ImageSource, as does DrawImagePair; the other drawing members return nothing.
        /// </summary>
        ImageSource DrawImageAt(PointF szlTopLeft, ImageSource pdibDib, SizeF szlExtent, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
        void DrawCurve(PointF szlCenter, PointF szlAxis1, PointF szlAxis2, PointF szlAngleDef, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
        ImageSource DrawImagePair(PointF szlTopLeftDest, SizeF szlDestExt, ImageSource pdibDib, ImageSource pdibMask, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
        void DrawRectSpan(RectangleF szlLayoutRect, float fParagraphIndent, float fLineIndent, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
        void FillRectSpan(RectangleF szlLayoutRect, float fParagraphIndent, float fLineIndent, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
        /// <summary>
        /// Image measurement takes a TextAlignment2 argument and no drawing context.
        /// </summary>
        SizeF MeasureImage(ImageSource pdibDib, TextAlignment2 puntUnit);
        SizeF MeasureString(string strText, Font2 fntFont);
        /// <summary>
        /// The only layout member here; the DrawLayout overloads of IGraphicsContext take the same
        /// ContentBlock type.
        /// </summary>
        void DrawLayoutAt(PointF szlTextPos, SizeF szlTargetSize, ContentBlock pphPath, RenderContext2 pfigCurFigure, RectangleF rclDirtyBounds);
    }
}
