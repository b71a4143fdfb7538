/*
 * Full drawing-surface contract built on ITextRenderer2. It adds brush, pen, clip and antialias
 * state, text, shape and image drawing, measurement, and Save, Restore and Reset. Most operations
 * come in overload families named by suffix: Styled adds a RenderContext2, Clipped adds a
 * RectangleF clip and Sized adds a SizeF extent. Pair variants take a second input whose parameter
 * is named as a mask. Images arrive as a string, a System.Drawing Image or an ImageSource, and
 * image drawing returns an ImageSource.
 */
namespace Select.Pdf
{
    using System.Drawing;

    internal interface IGraphicsContext : ITextRenderer2
    {
        /// <summary>
        /// The brush is read and written as a MeasureUnit value.
        /// </summary>
        MeasureUnit GetBrush();
        void SetBrush(MeasureUnit value);

        /// <summary>
        /// The pen getter and QualityMode share the FillStyle type, and QualityMode is the only
        /// member that writes it.
        /// </summary>
        FillStyle GetPen();
        void QualityMode(FillStyle value);

        /// <summary>
        /// Clip bounds can be read and written; GetVisibleBounds below has no setter.
        /// </summary>
        RectangleF GetClipBounds();
        void SetClipBounds(RectangleF knVisibleRect);

        RectangleF GetVisibleBounds();
        bool GetAntiAlias();
        void SetAntiAlias(bool value);

        /// <summary>
        /// Boolean clipping flag, kept through its own getter and setter apart from the clip
        /// rectangle.
        /// </summary>
        bool IsClipped();
        void SetClipped(bool value);
        /// <summary>
        /// Text drawing family: box forms take four floats, AtSize forms take a PointF and a SizeF,
        /// and InRect forms take a RectangleF. Every one of these returns a string.
        /// </summary>
        string DrawStringInBox(float xTopLeft, float yTopLeft, float xExtents, float yExtents, string data, Font2 font);
        string DrawStringInBoxStyled(float xTopLeft, float yTopLeft, float xExtents, float yExtents, string data, Font2 font, RenderContext2 figCurFigure);
        string DrawStringAtSize(PointF szlTopLeft, SizeF szlExtent, string data, Font2 font);
        string DrawStringAtSizeStyled(PointF szlTopLeft, SizeF szlExtent, string data, Font2 font, RenderContext2 figCurFigure);
        string DrawStringInRect(RectangleF rclLayout, string data, Font2 font);
        string DrawStringInRectStyled(RectangleF rclLayout, string data, Font2 font, RenderContext2 figCurFigure);
        string DrawStringInBoxClipped(float xTopLeft, float yTopLeft, float xExtents, float yExtents, string data, Font2 font, RectangleF rclClipRectangle);
        string DrawStringInBoxClippedStyled(float xTopLeft, float yTopLeft, float xExtents, float yExtents, string data, Font2 font, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        string DrawStringAtSizeClipped(PointF szlTopLeft, SizeF szlExtent, string data, Font2 font, RectangleF rclClipRectangle);
        /// <summary>
        /// Unlike DrawStringInBoxClippedStyled, this member takes the clip rectangle before the
        /// RenderContext2, so positional arguments must follow each signature.
        /// </summary>
        string DrawStringAtSizeClippedStyled(PointF szlTopLeft, SizeF szlExtent, string data, Font2 font, RectangleF rclClipRectangle, RenderContext2 figCurFigure);
        string DrawStringInRectClipped(RectangleF rclLayout, string data, Font2 font, RectangleF rclClipRectangle);
        /// <summary>
        /// Takes a single extent float, xExtents, with no vertical extent, and puts the
        /// RenderContext2 before the clip.
        /// </summary>
        string DrawStringAtXYClipped(float xTopLeft, float yTopLeft, float xExtents, string data, Font2 font, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        /// <summary>
        /// Takes one float extent instead of a SizeF.
        /// </summary>
        string DrawStringAtPointScaled(PointF szlTopLeft, float iExtent, string data, Font2 font, RenderContext2 figCurFigure);
        /// <summary>
        /// Point-positioned text takes no extent and returns nothing, unlike the extent-taking
        /// forms above.
        /// </summary>
        void DrawStringAt(float xTopLeft, float yTopLeft, string data, Font2 font);
        void DrawStringAtStyled(float xTopLeft, float yTopLeft, string data, Font2 font, RenderContext2 figCurFigure);
        void DrawStringAtStyledClipped(float xTopLeft, float yTopLeft, string data, Font2 font, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        void DrawStringAtPoint(PointF szlTopLeft, string data, Font2 font);
        void DrawStringAtPointStyled(PointF szlTopLeft, string data, Font2 font, RenderContext2 figCurFigure);
        void DrawPolygon(PointF[] paszlPts);
        void DrawPolygonStyled(PointF[] paszlPts, RenderContext2 figCurFigure);
        /// <summary>
        /// Glyph runs take PathSegment2 arrays, positioned either by two floats or by a PointF.
        /// </summary>
        void DrawGlyphRun(float xTopLeft, float yTopLeft, PathSegment2[] achChars);
        void DrawGlyphRunStyled(float xTopLeft, float yTopLeft, PathSegment2[] achChars, RenderContext2 figCurFigure);
        void DrawGlyphRunClipped(float xTopLeft, float yTopLeft, PathSegment2[] achChars, RectangleF rclClipRectangle);
        void DrawGlyphRunStyledClipped(float xTopLeft, float yTopLeft, PathSegment2[] achChars, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        void DrawGlyphsAtPoint(PointF szlTopLeft, PathSegment2[] achChars);
        void DrawGlyphsAtPointStyled(PointF szlTopLeft, PathSegment2[] achChars, RenderContext2 figCurFigure);
        void DrawGlyphsAtPointClipped(PointF szlTopLeft, PathSegment2[] achChars, RectangleF rclClipRectangle);
        /// <summary>
        /// Rectangle outline from four floats; the Styled and StyledClipped variants add a context
        /// and then a clip, in that order.
        /// </summary>
        void DrawRectangleXYWH(float xStart, float yStart, float xEnd, float yEnd);
        void DrawRectangleXYWHStyled(float xStart, float yStart, float xEnd, float yEnd, RenderContext2 figCurFigure);
        void DrawRectangleXYWHStyledClipped(float xStart, float yStart, float xEnd, float yEnd, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        void DrawLine(PointF szlStart, PointF szlEnd);
        void DrawLineStyled(PointF szlStart, PointF szlEnd, RenderContext2 figCurFigure);
        /// <summary>
        /// Fill counterparts of the four-float rectangle members, with the same argument order.
        /// </summary>
        void FillRectangleXYWH(float xStart, float yStart, float xEnd, float yEnd);
        void FillRectangleXYWHStyled(float xStart, float yStart, float xEnd, float yEnd, RenderContext2 figCurFigure);
        void FillRectangleXYWHStyledClipped(float xStart, float yStart, float xEnd, float yEnd, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        void DrawRectangleAt(PointF szlPoint, SizeF szlExtent);
        void DrawRectangleAtStyled(PointF szlPoint, SizeF szlExtent, RenderContext2 figCurFigure);
        void DrawRectangleAtStyledClipped(PointF szlPoint, SizeF szlExtent, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        void FillRectangle(RectangleF rclArcRect);
        void DrawRectangleStyled(RectangleF rclArcRect, RenderContext2 figCurFigure);
        /// <summary>
        /// Circles take a position and one float extent, given either as two floats or as a PointF.
        /// </summary>
        void DrawCircle(float xTopLeft, float yTopLeft, float iExtent);
        void DrawCircleStyled(float xTopLeft, float yTopLeft, float iExtent, RenderContext2 figCurFigure);
        void DrawCircleStyledClipped(float xTopLeft, float yTopLeft, float iExtent, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        void DrawCircleAtPoint(PointF szlTopLeft, float iExtent);
        void DrawCircleAtPointStyled(PointF szlTopLeft, float iExtent, RenderContext2 figCurFigure);
        /// <summary>
        /// Ellipse and arc-sweep members take a start position, a sweep angle and a centre given as
        /// two floats.
        /// </summary>
        void DrawEllipse(float xStart, float yStart, float fSweepAngle, float fCenterX, float fCenterY);
        void DrawEllipseStyled(float xStart, float yStart, float fSweepAngle, float fCenterX, float fCenterY, RenderContext2 figCurFigure);
        void DrawEllipseStyledClipped(float xStart, float yStart, float fSweepAngle, float fCenterX, float fCenterY, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        void DrawArcSweep(PointF szlStart, float fSweepAngle, float fCenterX, float fCenterY);
        void DrawArcSweepStyled(PointF szlStart, float fSweepAngle, float fCenterX, float fCenterY, RenderContext2 figCurFigure);

        /// <summary>
        /// Named-image family: the image is supplied as a string, and each call returns an
        /// ImageSource.
        /// </summary>
        ImageSource DrawImageNamed(PointF szlTopLeft, string data);
        ImageSource DrawImageNamedSized(PointF szlTopLeft, string data, SizeF szlExtent);
        ImageSource DrawImageNamedSizedClipped(PointF szlTopLeft, string data, SizeF szlExtent, RectangleF rclClipRectangle);
        ImageSource DrawImageNamedSizedStyled(PointF szlTopLeft, string data, SizeF szlExtent, RenderContext2 figCurFigure);
        ImageSource DrawImageNamedSizedStyledClipped(PointF szlTopLeft, string data, SizeF szlExtent, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        ImageSource DrawImageNamedStyled(PointF szlTopLeft, string data, RenderContext2 figCurFigure);
        ImageSource DrawImageNamedStyledClipped(PointF szlTopLeft, string data, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        /// <summary>
        /// PlaceImage and Render overloads differ only in their trailing parameter types, so the
        /// argument types decide which one binds. For example, a SizeF followed by a RectangleF
        /// selects the sized, clipped Render.
        /// </summary>
        ImageSource PlaceImage(PointF szlTopLeft, Image dib);
        ImageSource PlaceImage(PointF szlTopLeft, Image dib, SizeF szlExtent);
        ImageSource PlaceImage(PointF szlTopLeft, Image dib, RenderContext2 figCurFigure);
        ImageSource Render(PointF szlTopLeft, Image dib, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        ImageSource Render(PointF szlTopLeft, Image dib, SizeF szlExtent, RectangleF rclClipRectangle);
        ImageSource Render(PointF szlTopLeft, Image dib, SizeF szlExtent, RenderContext2 figCurFigure);
        ImageSource Render(PointF szlTopLeft, Image dib, SizeF szlExtent, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        /// <summary>
        /// Bitmap family has the same shape as the named-image family but takes an ImageSource
        /// instead of a string.
        /// </summary>
        ImageSource DrawBitmap(PointF szlTopLeft, ImageSource pdibDib);
        ImageSource DrawBitmapAtSized(PointF szlTopLeft, ImageSource pdibDib, SizeF szlExtent);
        ImageSource DrawBitmapAtStyledClipped(PointF szlTopLeft, ImageSource pdibDib, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        ImageSource DrawBitmapAtSizedClipped(PointF szlTopLeft, ImageSource pdibDib, SizeF szlExtent, RectangleF rclClipRectangle);
        ImageSource DrawBitmapAtSizedStyled(PointF szlTopLeft, ImageSource pdibDib, SizeF szlExtent, RenderContext2 figCurFigure);
        ImageSource DrawBitmapAtStyled(PointF szlTopLeft, ImageSource pdibDib, RenderContext2 figCurFigure);
        /// <summary>
        /// Scaled forms add horizontal and vertical scale floats after the extent, followed by a
        /// context and a clip.
        /// </summary>
        ImageSource DrawImageScaledClipped(PointF szlTopLeft, Image dib, SizeF szlExtent, float iScaleX, float iScaleY, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        ImageSource DrawBitmapScaledClipped(PointF szlTopLeft, ImageSource pdibDib, SizeF szlExtent, float iScaleX, float iScaleY, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        /// <summary>
        /// Draws from an Image array. The implementation must assign all three out parameters
        /// before returning: an index named for dibs, a source rectangle and an array of
        /// destination rectangles.
        /// </summary>
        ImageSource DrawImageSequence(PointF szlTopLeft, Image[] dibs, float iScaleX, float iScaleY, float iZoom, RenderContext2 figCurFigure, RectangleF rclClipRectangle, out int pintIndexOfDib, out RectangleF rclSource, out RectangleF[] padestRect);
        /// <summary>
        /// Layout family places a ContentBlock at a point, optionally with a target size, a context
        /// and a clip.
        /// </summary>
        void DrawLayout(PointF szlTopLeft, ContentBlock pphPath);
        void DrawLayoutStyled(PointF szlTopLeft, ContentBlock pphPath, RenderContext2 figCurFigure);
        void DrawLayoutStyledClipped(PointF szlTopLeft, ContentBlock pphPath, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        void DrawLayoutSized(PointF szlTopLeft, SizeF szlTargetSize, ContentBlock pphPath);
        void DrawLayoutSizedStyled(PointF szlTopLeft, SizeF szlTargetSize, ContentBlock pphPath, RenderContext2 figCurFigure);
        /// <summary>
        /// Pair family takes a primary input and a mask-named input in three forms: two strings,
        /// two Images or two ImageSources.
        /// </summary>
        ImageSource DrawTextPair(PointF szlTopLeft, string data, string maskFileName);
        ImageSource DrawTextPairStyled(PointF szlTopLeft, string data, string maskFileName, RenderContext2 figCurFigure);
        ImageSource DrawTextPairSized(PointF szlTopLeft, SizeF szlExtent, string data, string maskFileName);
        ImageSource DrawTextPairSizedStyled(PointF szlTopLeft, SizeF szlExtent, string data, string maskFileName, RenderContext2 figCurFigure);
        ImageSource DrawImagePairAt(PointF szlTopLeft, Image dib, Image dibMask);
        ImageSource DrawImagePairAtStyled(PointF szlTopLeft, Image dib, Image dibMask, RenderContext2 figCurFigure);
        ImageSource DrawImagePairSizedClipped(PointF szlTopLeft, SizeF szlExtent, Image dib, Image dibMask, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        ImageSource DrawImagePairSized(PointF szlTopLeft, SizeF szlExtent, Image dib, Image dibMask);
        ImageSource DrawBitmapPair(PointF szlTopLeft, ImageSource pdibDib, ImageSource pdibMask);
        ImageSource DrawBitmapPairSized(PointF szlTopLeft, SizeF szlExtent, ImageSource pdibDib, ImageSource pdibMask);
        ImageSource DrawImagePairSizedStyled(PointF szlTopLeft, SizeF szlExtent, Image dib, Image dibMask, RenderContext2 figCurFigure);
        ImageSource DrawBitmapPairSizedStyled(PointF szlTopLeft, SizeF szlExtent, ImageSource pdibDib, ImageSource pdibMask, RenderContext2 figCurFigure);
        /// <summary>
        /// The Flag variants add a trailing disposeOriginals bool after the clip rectangle: one
        /// overload for Image inputs and one for ImageSource inputs.
        /// </summary>
        ImageSource DrawImagePairSizedStyledClippedFlag(PointF szlTopLeft, SizeF szlExtent, Image dib, Image dibMask, RenderContext2 figCurFigure, RectangleF rclClipRectangle, bool disposeOriginals);
        ImageSource DrawBitmapPairSizedStyledClippedFlag(PointF szlTopLeft, SizeF szlExtent, ImageSource pdibDib, ImageSource pdibMask, RenderContext2 figCurFigure, RectangleF rclClipRectangle, bool disposeOriginals);
        /// <summary>
        /// Measures by TextAlignment2 instead of by font; compare MeasureStringAs further down,
        /// which takes a Font2.
        /// </summary>
        SizeF MeasureStringSize(string data, TextAlignment2 uoMeasure);
        SizeF MeasureImageSize(Image dib, TextAlignment2 uoMeasure);
        /// <summary>
        /// DrawQuad's eight floats are a position, two radii, start, sweep and rotation angles and
        /// a scale. The other quad members take four corner points.
        /// </summary>
        void DrawQuad(float xPos, float yPos, float iRadiusX, float iRadiusY, float fStartAngle, float fSweepAngle, float fRotationAngle, float fScale);
        void DrawQuadPoints(PointF szlPoint1, PointF szlPoint2, PointF szlPoint3, PointF szlPoint4);
        void DrawQuadPointsStyled(PointF szlPoint1, PointF szlPoint2, PointF szlPoint3, PointF szlPoint4, RenderContext2 figCurFigure);
        void DrawQuadStyled(float xPoint1, float yPoint1, float xPoint2, float yPoint2, float xPoint3, float yPoint3, float xPoint4, float yPoint4, RenderContext2 figCurFigure);
        void DrawQuadStyledClipped(float xPoint1, float yPoint1, float xPoint2, float yPoint2, float xPoint3, float yPoint3, float xPoint4, float yPoint4, RenderContext2 figCurFigure, RectangleF rclClipRectangle);
        /// <summary>
        /// Hexagon-like shapes take three coordinate pairs; the fill members take six floats in the
        /// same positions.
        /// </summary>
        void DrawHexagonLike(float xStart, float yStart, float xEnd, float yEnd, float xMid, float yMid);
        void DrawHexagonLikeStyled(float xStart, float yStart, float xEnd, float yEnd, float xMid, float yMid, RenderContext2 figCurFigure);
        /// <summary>
        /// Unstyled round-rect members take two extent floats, while the styled ones name their
        /// floats fSweepAngle and then fStartAngle; positional order must follow each signature.
        /// </summary>
        void DrawRoundRect(RectangleF rclRect, float iExtentX, float iExtentY);
        void DrawRoundRectStyled(RectangleF rclArcRect, float fSweepAngle, float fStartAngle, RenderContext2 figCurFigure);
        void FillHexagonLikeStyled(float xTopLeft, float yTopLeft, float xExtents, float yExtents, float xMid, float yMid, RenderContext2 figCurFigure);
        void FillHexagonLike(float xTopLeft, float yTopLeft, float xExtents, float yExtents, float xMid, float yMid);
        void FillRoundRect(RectangleF rclRect, float iExtentX, float iExtentY);
        void FillRoundRectStyled(RectangleF rclArcRect, float fSweepAngle, float fStartAngle, RenderContext2 figCurFigure);
        /// <summary>
        /// State queries return the current RenderContext2 and IBuffer values, optionally keyed by
        /// a palette size and a BlendMode.
        /// </summary>
        RenderContext2 GetTransform();
        IBuffer GetSettings();
        IBuffer GetStateAt(int iPaletteSize);
        IBuffer GetStateAtWithOptions(int iPaletteSize, BlendMode clrTransparent);
        /// <summary>
        /// Takes only an Image, with no position, extent or context.
        /// </summary>
        ImageSource DrawImageAsIs(Image image);
        /// <summary>
        /// String filling returns a RankedItem instead of the string or size that other text
        /// members return.
        /// </summary>
        RankedItem FillStringStyled(float xTopLeft, float yTopLeft, string data, Font2 font, RenderContext2 figCurFigure);
        RankedItem FillString(float xTopLeft, float yTopLeft, string data, Font2 font);
        /// <summary>
        /// Character-width queries return an int and come with and without text and context
        /// arguments.
        /// </summary>
        int GetCharWidthStyled(float fWidth, string data, Font2 font, RenderContext2 figCurFigure);
        int GetCharWidth(float fWidth, string data, Font2 font);
        int GetCharWidthScaled(float fWidth, Font2 font, RenderContext2 figCurFigure);
        int GetCharWidthScaledBase(float fWidth, Font2 font);
        /// <summary>
        /// Scale factor from a height, optionally under a RenderContext2.
        /// </summary>
        float GetScaleFactor(float fHeight);
        float GetScaleFactorStyled(float fHeight, RenderContext2 figCurFigure);
        int GetStringLength(string data);
        /// <summary>
        /// Save, Restore and Reset take no arguments, so any saved state is held by the
        /// implementation itself.
        /// </summary>
        void Save();
        void Restore();
        void Reset();

        bool IsDisposedState();
        /// <summary>
        /// Font-based measuring, optionally under a context and, in the scaled form, within
        /// fMaxWidth.
        /// </summary>
        SizeF MeasureStringAs(string data, Font2 font);
        SizeF MeasureStringStyled(string data, Font2 font, RenderContext2 figCurFigure);
        SizeF MeasureStringScaled(string data, Font2 font, float fMaxWidth, RenderContext2 figCurFigure);
        /// <summary>
        /// Returns a float computed from an angle and two MeasureUnit arguments named as angle and
        /// output systems.
        /// </summary>
        float BlendBrushes(float fAngle, MeasureUnit uoAngleSystem, MeasureUnit uoOutputSystem);
        /// <summary>
        /// Paint and fill options take an InvalidatedHandler; render options take a
        /// RenderedHandler.
        /// </summary>
        void SetPaintOptions(InvalidatedHandler typWorldTransform);
        void SetFillOptions(InvalidatedHandler typWorldTransform);
        void SetRenderOptions(RenderedHandler typCompositingMode);
        void SetFillRenderOptions(RenderedHandler typCompositingMode);
    }
}
