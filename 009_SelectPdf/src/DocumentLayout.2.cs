using System;
using System.Drawing;

internal sealed partial class DocumentLayout : IGraphicsContext, ITextRenderer2
{
  /// <summary>
  /// Rejects null text or font, then draws with no style. The result is whatever MeasureTextInRect
  /// returns.
  /// </summary>
  public string DrawStringInRectClipped(RectangleF bounds, string text, Font2 font, RectangleF clip)
  {
    string checkedText = text != null ? text : throw new Exception(StringResolver.Decode(-75894697));
    Font2 checkedFont = font != null ? font : throw new Exception(StringResolver.Decode(-75903086));
    return this.MeasureTextInRect(bounds, text, font, (RenderContext2) null, clip);
  }

  /// <summary>
  /// Draws text wrapped inside bounds after applying the style's border, padding, background and
  /// image. It returns the string WrapText gives back, or string.Empty on the early-out paths.
  /// </summary>
  public string MeasureTextInRect(RectangleF bounds, string text, Font2 font, RenderContext2 style, RectangleF clip)
  {
    // The style's record is reset before any check. A throw or early return then leaves Empty
    // bounds and page index -1, not values from an earlier draw.
    if (style != null)
    {
      style.SetRenderedBounds(RectangleF.Empty);
      style.SetRenderedPageIndex(-1);
    }
    if (text == null)
      throw new Exception(StringResolver.Decode(-75894697));
    if (font == null)
      throw new Exception(StringResolver.Decode(-75903086));
    // A paint event is raised only when aswi is set. If a handler marks the context ready, nothing
    // more is drawn and string.Empty is returned.
    if (this.aswi != null)
    {
      InvocationContext context = new InvocationContext(DrawingHelpers.ValidateObjectArray(new object[5]
      {
        (object) bounds,
        (object) text,
        (object) font,
        (object) style,
        (object) clip
      }), DrawOperation2.DrawMultiText);
      this.RaisePaint(context);
      if (context.Ready())
        return string.Empty;
    }
    DrawingHelpers.EnsureFontReady(font, true);
    // When FlowTextIntoRectangle returns true, the text was handled there and the method stops
    // before any clip is pushed.
    if (this.FlowTextIntoRectangle(bounds, text, font, style, clip))
      return string.Empty;
    Margins2 padding = this.GetPenBrush(style);
    Margins2 border = this.GetFillBrush(style);
    RectangleF emptyRect = RectangleF.Empty;
    // A clip is pushed whenever a style exists or either the current clip bounds or the passed
    // clip is non-empty. The matching EndClipIfNeeded is gated by ContainsOrHasElement instead.
    if (style != null || this.GetClipBounds() != emptyRect || clip != emptyRect)
      this.ClipToRectangle(style, clip);
    // When DrawDot reports true for the start point, the origin is replaced by what
    // TransformToPagePoint gives for x = -2 × LeftMargin, y = 0. With LeftMargin 36 that passes x
    // = -72.
    if (this.DrawDot(bounds.X, bounds.Y, true, style))
      bounds.Location = this.TransformToPagePoint((float) ((double) -2f * (double) this.LeftMargin()), 0.0f);
    this.GetLineSpacing(style);
    // The border is drawn on the bounds before any inset is applied.
    if (!border.IsZero())
      this.DrawBorder(bounds, style);
    RectangleF outerBounds = bounds;
    if (style != null)
    {
      // A full offset insets by the whole border width, otherwise by half of it. For a uniform
      // 2-unit border and bounds (10,10,100,50), that gives (12,12,96,46) or (11,11,98,48).
      if (style.HasFullBorderOffset())
      {
        bounds.X += border.Top();
        bounds.Y += border.Left();
        bounds.Width -= border.Top() + border.Right();
        bounds.Height -= border.Bottom() + border.Left();
      }
      else
      {
        bounds.X += border.Top() / 2f;
        bounds.Y += border.Left() / 2f;
        bounds.Width -= (float) (((double) border.Right() + (double) border.Top()) / 2.0);
        bounds.Height -= (float) (((double) border.Bottom() + (double) border.Left()) / 2.0);
      }
      // outerBounds keeps the border-inset box, so the background also covers the padding. The
      // padding inset follows: a uniform 3 on (11,11,98,48) leaves (14,14,90,40) for the text.
      outerBounds = bounds;
      bounds.X += padding.Top();
      bounds.Y += padding.Left();
      bounds.Width -= padding.Top() + padding.Right();
      bounds.Height -= padding.Bottom() + padding.Left();
    }
    this.RenderBox(clip, style);
    bounds = this.RoundRectangle(bounds);
    if (style != null && !style.GetBackground().IsEmpty())
    {
      // Line width is set to zero before PaintClippedRegion paints outerBounds. The setting stays
      // on the style object, so later draws with the same style see width 0.
      style.SetLineWidth(0.0f);
      this.PaintClippedRegion(outerBounds, style);
    }
    this.PaintImage(style, bounds);
    string remainder = this.WrapText(bounds.X, bounds.Y, bounds.Width, bounds.Height, text, font, style);
    if (style != null)
      style.SetRenderedBounds(new RectangleF(bounds.X, bounds.Y, bounds.Width, Math.Min(bounds.Height, this.GetScaleFactor(bounds.Y))));
    // The page index is filled in only when the host is a PdfPage2; otherwise it stays -1 from the
    // reset.
    if (style != null && this.Host() is PdfPage2 page)
      style.SetRenderedPageIndex(this.aswd.GetPageTree().IndexOf(page));
    if (this.ContainsOrHasElement(clip, style))
      this.EndClipIfNeeded(style);
    // Emit runs last, after the clip has been closed.
    this.Emit();
    return remainder;
  }

  /// <summary>
  /// Draws either text or, when useGlyphs is true, the glyph array into bounds. There is no paint
  /// event and no border or padding inset. Only the input selected by useGlyphs is null-checked.
  /// </summary>
  public string RenderPage(
    RectangleF bounds,
    string text,
    ushort[] glyphs,
    bool useGlyphs,
    Font2 font,
    RenderContext2 style,
    RectangleF clip)
  {
    if (style != null)
    {
      style.SetRenderedBounds(RectangleF.Empty);
      style.SetRenderedPageIndex(-1);
    }
    if (!useGlyphs && text == null)
      throw new Exception(StringResolver.Decode(-75894697));
    if (useGlyphs && glyphs == null)
      throw new Exception(StringResolver.Decode(-75894671));
    if (font == null)
      throw new Exception(StringResolver.Decode(-75903086));
    DrawingHelpers.EnsureFontReady(font, true);
    if (this.ContainsOrHasElement(clip, style))
      this.ClipToRectangle(style, clip);
    string remainder = string.Empty;
    // The finally block closes the clip and calls Emit even if wrapping throws, so the clip push
    // and pop stay paired.
    try
    {
      if (this.DrawDot(bounds.X, bounds.Y, true, style))
      {
        PointF point = this.TransformToPagePoint((float) ((double) -2f * (double) this.LeftMargin()), 0.0f);
        bounds.Location = point;
      }
      RectangleF outerBounds = bounds;
      this.RenderBox(clip, style);
      bounds = this.RoundRectangle(bounds);
      if (style != null && !style.GetBackground().IsEmpty())
      {
        style.SetLineWidth(0.0f);
        this.PaintClippedRegion(outerBounds, style);
      }
      this.PaintImage(style, bounds);
      // WrapGlyphs receives the text, the glyphs and the flag. Its return value becomes this
      // method's result.
      remainder = this.WrapGlyphs(bounds.X, bounds.Y, bounds.Width, bounds.Height, text, glyphs, useGlyphs, font, style);
      if (style != null)
        style.SetRenderedBounds(new RectangleF(bounds.X, bounds.Y, bounds.Width, Math.Min(bounds.Height, this.GetScaleFactor(bounds.Y))));
      if (style != null && this.Host() is PdfPage2 page)
        style.SetRenderedPageIndex(this.aswd.GetPageTree().IndexOf(page));
      return remainder;
    }
    finally
    {
      if (this.ContainsOrHasElement(clip, style))
        this.EndClipIfNeeded(style);
      this.Emit();
    }
  }

  /// <summary>
  /// Routes through DrawStringAtStyledClipped, which calls EnsureFontReady before DrawTextAtPoint.
  /// </summary>
  public void DrawStringAtPoint(PointF location, string text, Font2 font)
  {
    string checkedText = text != null ? text : throw new Exception(StringResolver.Decode(-75894697));
    Font2 checkedFont = font != null ? font : throw new Exception(StringResolver.Decode(-75903086));
    this.DrawStringAtStyledClipped(location.X, location.Y, text, font, (RenderContext2) null, RectangleF.Empty);
  }

  /// <summary>
  /// Goes straight to DrawTextAtPoint with an empty clip, so EnsureFontReady is not called on this
  /// path.
  /// </summary>
  public void DrawStringAtPointStyled(PointF location, string text, Font2 font, RenderContext2 style)
  {
    string checkedText = text != null ? text : throw new Exception(StringResolver.Decode(-75894697));
    Font2 checkedFont = font != null ? font : throw new Exception(StringResolver.Decode(-75903086));
    this.DrawTextAtPoint(location, text, font, style, RectangleF.Empty);
  }

  /// <summary>
  /// Draws one unwrapped string at location. The paint event is raised on every call, before text
  /// and font are checked. A handler or DrawTextAtPoint2 can therefore take over even when text or
  /// font is null.
  /// </summary>
  public void DrawTextAtPoint(PointF location, string text, Font2 font, RenderContext2 style, RectangleF clip)
  {
    if (style != null)
    {
      style.SetRenderedBounds(RectangleF.Empty);
      style.SetRenderedPageIndex(-1);
    }
    InvocationContext context = new InvocationContext(DrawingHelpers.ValidateObjectArray(new object[5]
    {
      (object) location,
      (object) text,
      (object) font,
      (object) style,
      (object) clip
    }), DrawOperation2.DrawText);
    this.RaisePaint(context);
    if (context.Ready() || this.DrawTextAtPoint2(location, text, font, style, clip))
      return;
    if (text == null)
      throw new Exception(StringResolver.Decode(-75894697));
    if (font == null)
      throw new Exception(StringResolver.Decode(-75903086));
    // WriteAncestorNames and WriteVisibilityMarker surround the clip and the text, in this order.
    this.WriteAncestorNames(style);
    if (this.ContainsOrHasElement(clip, style))
      this.ClipToRectangle(style, clip);
    // The measured size defines both the image area and the recorded bounds. The record therefore
    // matches the string's measured extent, not a wrapping box.
    SizeF size = this.MeasureStringStyled(text, font, style);
    this.PaintImage(style, new RectangleF(location, size));
    if (style != null)
    {
      style.SetRenderedBounds(new RectangleF(location.X, location.Y, size.Width, Math.Min(size.Height, this.GetScaleFactor(location.Y))));
      if (this.Host() is PdfPage2 page)
        style.SetRenderedPageIndex(this.aswd.GetPageTree().IndexOf(page));
    }
    this.DrawText(location.X, location.Y, text, font, style);
    if (this.ContainsOrHasElement(clip, style))
      this.EndClipIfNeeded(style);
    this.WriteVisibilityMarker(style);
    this.Emit();
  }

  /// <summary>
  /// Rejects null text or font, then draws with no style and an empty clip.
  /// </summary>
  public void DrawStringAt(float x, float y, string text, Font2 font)
  {
    if (text == null)
      throw new Exception(StringResolver.Decode(-75894697));
    if (font == null)
      throw new Exception(StringResolver.Decode(-75903086));
    this.DrawStringAtStyled(x, y, text, font, (RenderContext2) null);
  }

  public void DrawStringAtStyled(float x, float y, string text, Font2 font, RenderContext2 style)
  {
    if (text == null)
      throw new Exception(StringResolver.Decode(-75894697));
    if (font == null)
      throw new Exception(StringResolver.Decode(-75903086));
    PointF location = new PointF(x, y);
    this.DrawTextAtPoint(location, text, font, style, RectangleF.Empty);
  }

  /// <summary>
  /// Of the point-based text overloads, only this one calls EnsureFontReady before DrawTextAtPoint.
  /// </summary>
  public void DrawStringAtStyledClipped(
    float x,
    float y,
    string text,
    Font2 font,
    RenderContext2 style,
    RectangleF clip)
  {
    if (text == null)
      throw new Exception(StringResolver.Decode(-75894697));
    if (font == null)
      throw new Exception(StringResolver.Decode(-75903086));
    DrawingHelpers.EnsureFontReady(font, true);
    PointF location = new PointF(x, y);
    this.DrawTextAtPoint(location, text, font, style, clip);
  }

  /// <summary>
  /// Rejects a null array, then draws with no style through DrawPolygonStyled and DrawPolyline.
  /// </summary>
  public void DrawPolygon(PointF[] points)
  {
    if (points == null)
      throw new Exception(StringResolver.Decode(-75894750));
    this.DrawPolygonStyled(points, (RenderContext2) null);
  }

  public void DrawPolygonStyled(PointF[] points, RenderContext2 style)
  {
    this.DrawPolyline(points, style, RectangleF.Empty);
  }

  /// <summary>
  /// Draws a closed outline through the points. ClipToRectangle and DrawBoxEdges are called
  /// unconditionally here, whereas DrawSegment and DrawRect first test ContainsOrHasElement.
  /// </summary>
  public void DrawPolyline(PointF[] points, RenderContext2 style, RectangleF clip)
  {
    if (points == null)
      throw new Exception(StringResolver.Decode(-75894750));
    if (this.PaintPolygon(points, style, clip))
      return;
    this.ClipToRectangle(style, clip);
    this.DrawBoxEdges(style, clip);
    // The points' bounding box is the area handed to PaintImage.
    RectangleF boundingBox = this.GetBoundingBox(points);
    this.PaintImage(style, boundingBox);
    // At least one point is required. points[0] is read without a length check, so an empty array
    // throws IndexOutOfRangeException.
    PointF first = points[0];
    // Each point goes through ConvertToPoints on both axes and then TransformPoint. The
    // transformed first point is kept so the figure can be closed.
    first.X = this.ConvertToPoints(first.X);
    first.Y = this.ConvertToPoints(first.Y);
    PointF start = this.TransformPoint(first);
    this.WriteCellBounds(style);
    this.WritePoint(start);
    int index = 1;
    int length = points.Length;
    while (index < length)
    {
      PointF current = points[index];
      current.X = this.ConvertToPoints(current.X);
      current.Y = this.ConvertToPoints(current.Y);
      PointF transformed = this.TransformPoint(current);
      this.WritePointOperator(transformed);
      ++index;
    }
    // Returning to the first point closes the figure. A triangle produces one WritePoint and three
    // WritePointOperator calls.
    this.WritePointOperator(start);
    this.WriteCellBoundsPath(style);
    this.EndClipIfNeeded(style);
    this.Emit();
  }

  /// <summary>
  /// Rejects null segments and draws them from origin with no style and an empty clip.
  /// </summary>
  public void DrawGlyphsAtPoint(PointF origin, PathSegment2[] segments)
  {
    if (segments == null)
      throw new Exception(StringResolver.Decode(-75894332));
    this.DrawGlyphs(origin, segments, (RenderContext2) null, RectangleF.Empty);
  }

  public void DrawGlyphsAtPointStyled(PointF origin, PathSegment2[] segments, RenderContext2 style)
  {
    if (segments == null)
      throw new Exception(StringResolver.Decode(-75894332));
    this.DrawGlyphs(origin, segments, style, RectangleF.Empty);
  }

  public void DrawGlyphsAtPointClipped(PointF origin, PathSegment2[] segments, RectangleF clip)
  {
    if (segments == null)
      throw new Exception(StringResolver.Decode(-75894332));
    this.DrawGlyphs(origin, segments, (RenderContext2) null, clip);
  }

  /// <summary>
  /// Draws a path from origin through the segments. Origin is only rounded with RoundPoint before
  /// TransformPoint, while every segment point also goes through ConvertToPoints.
  /// </summary>
  public void DrawGlyphs(PointF origin, PathSegment2[] segments, RenderContext2 style, RectangleF clip)
  {
    if (segments == null)
      throw new Exception(StringResolver.Decode(-75894332));
    if (this.PaintCommands(origin, segments, style, clip))
      return;
    this.ClipToRectangle(style, clip);
    this.DrawBoxEdges(style, clip);
    origin = this.RoundPoint(origin);
    PointF start = this.TransformPoint(origin);
    this.WriteCellBounds(style);
    this.WritePoint(start);
    int index = 0;
    int length = segments.Length;
    while (index < length)
    {
      // A Line segment uses only ThirdPoint, as its end. A Bezier uses FirstPoint and SecondPoint
      // as control points and ThirdPoint as its end. Segments of any other kind write nothing.
      if (segments[index].Kind() == PathPointType2.Line)
      {
        PointF endPoint = segments[index].ThirdPoint();
        endPoint.X = this.ConvertToPoints(endPoint.X);
        endPoint.Y = this.ConvertToPoints(endPoint.Y);
        PointF point = this.TransformPoint(endPoint);
        this.WritePointOperator(point);
      }
      else if (segments[index].Kind() == PathPointType2.Bezier)
      {
        PointF control1 = segments[index].FirstPoint();
        control1.X = this.ConvertToPoints(control1.X);
        control1.Y = this.ConvertToPoints(control1.Y);
        PointF transformed1 = this.TransformPoint(control1);
        PointF control2 = segments[index].SecondPoint();
        control2.X = this.ConvertToPoints(control2.X);
        control2.Y = this.ConvertToPoints(control2.Y);
        PointF transformed2 = this.TransformPoint(control2);
        PointF endPoint = segments[index].ThirdPoint();
        endPoint.X = this.ConvertToPoints(endPoint.X);
        endPoint.Y = this.ConvertToPoints(endPoint.Y);
        PointF transformedEnd = this.TransformPoint(endPoint);
        this.AddCurveSegment(transformed1, transformed2, transformedEnd);
      }
      ++index;
    }
    // No line back to the start is written, so the path stays as open or closed as its segments
    // leave it.
    this.WriteCellBoundsPath(style);
    this.EndClipIfNeeded(style);
    this.Emit();
  }

  /// <summary>
  /// The x and y values become the origin point for DrawGlyphs.
  /// </summary>
  public void DrawGlyphRun(float x, float y, PathSegment2[] segments)
  {
    if (segments == null)
      throw new Exception(StringResolver.Decode(-75894332));
    this.DrawGlyphs(new PointF(x, y), segments, (RenderContext2) null, RectangleF.Empty);
  }

  public void DrawGlyphRunStyled(float x, float y, PathSegment2[] segments, RenderContext2 style)
  {
    if (segments == null)
      throw new Exception(StringResolver.Decode(-75894332));
    this.DrawGlyphs(new PointF(x, y), segments, style, RectangleF.Empty);
  }

  public void DrawGlyphRunClipped(float x, float y, PathSegment2[] segments, RectangleF clip)
  {
    if (segments == null)
      throw new Exception(StringResolver.Decode(-75894332));
    this.DrawGlyphs(new PointF(x, y), segments, (RenderContext2) null, clip);
  }

  public void DrawGlyphRunStyledClipped(float x, float y, PathSegment2[] segments, RenderContext2 style, RectangleF clip)
  {
    if (segments == null)
      throw new Exception(StringResolver.Decode(-75894332));
    this.DrawGlyphs(new PointF(x, y), segments, style, clip);
  }

  /// <summary>
  /// Draws a straight line with no style and an empty clip.
  /// </summary>
  public void DrawLine(PointF start, PointF end)
  {
    this.DrawSegment(start, end, (RenderContext2) null, RectangleF.Empty);
  }

  public void DrawLineStyled(PointF start, PointF end, RenderContext2 style)
  {
    this.DrawSegment(start, end, style, RectangleF.Empty);
  }

  /// <summary>
  /// Draws one straight segment. The clip and box edges are applied only when ContainsOrHasElement
  /// is true, and the same test gates EndClipIfNeeded so the push and pop stay paired.
  /// </summary>
  public void DrawSegment(PointF start, PointF end, RenderContext2 style, RectangleF clip)
  {
    if (this.PaintLine(start, end, style, clip))
      return;
    if (this.ContainsOrHasElement(clip, style))
    {
      this.ClipToRectangle(style, clip);
      this.DrawBoxEdges(style, clip);
    }
    // Endpoints are rounded first and then transformed, the same order DrawRect uses.
    start = this.RoundPoint(start);
    end = this.RoundPoint(end);
    start = this.TransformPoint(start);
    end = this.TransformPoint(end);
    this.WriteCellBounds(style);
    this.WritePoint(start);
    this.WritePointOperator(end);
    this.WriteCellBoundsPath(style);
    if (this.ContainsOrHasElement(clip, style))
      this.EndClipIfNeeded(style);
    this.Emit();
  }

  /// <summary>
  /// The four values become the two endpoints (x1,y1) and (x2,y2) passed to DrawSegment, so a
  /// single line is drawn between them.
  /// </summary>
  public void DrawRectangleXYWH(float x1, float y1, float x2, float y2)
  {
    this.DrawSegment(new PointF(x1, y1), new PointF(x2, y2), (RenderContext2) null, RectangleF.Empty);
  }

  public void DrawRectangleXYWHStyled(float x1, float y1, float x2, float y2, RenderContext2 style)
  {
    this.DrawSegment(new PointF(x1, y1), new PointF(x2, y2), style, RectangleF.Empty);
  }

  public void DrawRectangleXYWHStyledClipped(
    float x1,
    float y1,
    float x2,
    float y2,
    RenderContext2 style,
    RectangleF clip)
  {
    this.DrawSegment(new PointF(x1, y1), new PointF(x2, y2), style, clip);
  }

  /// <summary>
  /// Goes through DrawRect. Whether only PaintClippedRegion runs therefore depends on the style's
  /// line width.
  /// </summary>
  public void FillRectangleXYWH(float x, float y, float width, float height)
  {
    this.FillRectangleXYWHStyledClipped(x, y, width, height, (RenderContext2) null, RectangleF.Empty);
  }

  public void FillRectangleXYWHStyled(float x, float y, float width, float height, RenderContext2 style)
  {
    this.FillRectangleXYWHStyledClipped(x, y, width, height, style, RectangleF.Empty);
  }

  public void FillRectangleXYWHStyledClipped(
    float x,
    float y,
    float width,
    float height,
    RenderContext2 style,
    RectangleF clip)
  {
    this.DrawRect(new RectangleF(x, y, width, height), style, clip);
  }

  public void FillRectangle(RectangleF rect)
  {
    this.DrawRect(rect, (RenderContext2) null, RectangleF.Empty);
  }

  public void DrawRectangleStyled(RectangleF rect, RenderContext2 style)
  {
    this.DrawRect(rect, style, RectangleF.Empty);
  }

  /// <summary>
  /// Draws a rectangle and records where it landed. A zero width returns at once, and because this
  /// method never resets the record, the style keeps whatever an earlier draw stored. A negative
  /// width is not rejected.
  /// </summary>
  public void DrawRect(RectangleF rect, RenderContext2 style, RectangleF clip)
  {
    if ((double) rect.Width == 0.0 || this.PaintBounds(rect, style, clip))
      return;
    if (style != null)
    {
      style.SetRenderedBounds(new RectangleF(rect.X, rect.Y, rect.Width, Math.Min(rect.Height, this.GetScaleFactor(rect.Y))));
      if (this.Host() is PdfPage2 page)
        style.SetRenderedPageIndex(this.aswd.GetPageTree().IndexOf(page));
    }
    // With a style whose line width is 0, only PaintClippedRegion runs. This branch issues no
    // clip, image, path operators or Emit.
    if (style != null && (double) style.GetLineWidth() == 0.0)
    {
      this.PaintClippedRegion(rect, style);
    }
    else
    {
      // The clip test is computed once and reused, so the push and the pop always agree.
      bool clipped = this.ContainsOrHasElement(clip, style);
      if (clipped)
      {
        this.ClipToRectangle(style, clip);
        this.DrawBoxEdges(style, clip);
      }
      this.PaintImage(style, rect);
      rect = this.RoundRectangle(rect);
      rect = this.TransformRectangle(rect);
      this.WriteCellBounds(style);
      this.WriteRectangleOperator(rect);
      this.WriteCellBoundsPath(style);
      if (clipped)
        this.EndClipIfNeeded(style);
      this.Emit();
    }
  }

  /// <summary>
  /// Builds the rectangle from location and size and draws it with no style and an empty clip.
  /// </summary>
  public void DrawRectangleAt(PointF location, SizeF size)
  {
    this.DrawRectangleStyled(new RectangleF(location, size), (RenderContext2) null);
  }

  public void DrawRectangleAtStyled(PointF location, SizeF size, RenderContext2 style)
  {
    this.DrawRectangleAtStyledClipped(location, size, style, RectangleF.Empty);
  }

  public void DrawRectangleAtStyledClipped(PointF location, SizeF size, RenderContext2 style, RectangleF clip)
  {
    this.DrawRect(new RectangleF(location, size), style, clip);
  }

  public void DrawArcSweep(PointF center, float radius, float extraX, float extraY)
  {
    this.DrawBezierAt(center, radius, extraX, extraY, (RenderContext2) null, RectangleF.Empty);
  }

  public void DrawArcSweepStyled(PointF center, float radius, float extraX, float extraY, RenderContext2 style)
  {
    this.DrawBezierAt(center, radius, extraX, extraY, style, RectangleF.Empty);
  }

  /// <summary>
  /// Draws a full 0–360° span with DrawRectSpan inside a box whose half-width is radius + extraX
  /// and half-height is radius + extraY.
  /// </summary>
  public void DrawBezierAt(
    PointF center,
    float radius,
    float extraX,
    float extraY,
    RenderContext2 style,
    RectangleF clip)
  {
    // When PaintCornerRect returns true, the shape has been handled elsewhere and nothing is drawn
    // here.
    if (this.PaintCornerRect(center, radius, extraX, extraY, style, clip))
      return;
    // With center (50,40), radius 10, extraX 5 and extraY 0, the box is (35,30,30,20).
    RectangleF bounds = RectangleF.Empty;
    bounds.X = center.X - radius - extraX;
    bounds.Y = center.Y - radius - extraY;
    bounds.Width = (float) (2.0 * ((double) radius + (double) extraX));
    bounds.Height = (float) (2.0 * ((double) radius + (double) extraY));
    this.DrawRectSpan(bounds, 0.0f, 360f, style, clip);
  }

  public void DrawEllipse(float x, float y, float radius, float extraX, float extraY)
  {
    PointF center = new PointF(x, y);
    this.DrawBezierAt(center, radius, extraX, extraY, (RenderContext2) null, RectangleF.Empty);
  }

  public void DrawEllipseStyled(
    float x,
    float y,
    float radius,
    float extraX,
    float extraY,
    RenderContext2 style)
  {
    PointF center = new PointF(x, y);
    this.DrawBezierAt(center, radius, extraX, extraY, style, RectangleF.Empty);
  }

  public void DrawEllipseStyledClipped(
    float x,
    float y,
    float radius,
    float extraX,
    float extraY,
    RenderContext2 style,
    RectangleF clip)
  {
    PointF center = new PointF(x, y);
    this.DrawBezierAt(center, radius, extraX, extraY, style, clip);
  }

  /// <summary>
  /// All circle overloads end in DrawArcAt.
  /// </summary>
  public void DrawCircleAtPoint(PointF center, float radius)
  {
    this.DrawCircle(center.X, center.Y, radius);
  }

  public void DrawCircleAtPointStyled(PointF center, float radius, RenderContext2 style)
  {
    this.DrawArcAt(center, radius, style, RectangleF.Empty);
  }

  /// <summary>
  /// Passing zero extras makes the box a square of side 2 × radius. Radius 10 at (0,0) gives
  /// (-10,-10,20,20).
  /// </summary>
  public void DrawArcAt(PointF center, float radius, RenderContext2 style, RectangleF clip)
  {
    this.DrawEllipseStyledClipped(center.X, center.Y, radius, 0.0f, 0.0f, style, clip);
  }

  public void DrawCircle(float x, float y, float radius)
  {
    PointF center = new PointF(x, y);
    this.DrawArcAt(center, radius, (RenderContext2) null, RectangleF.Empty);
  }

  public void DrawCircleStyled(float x, float y, float radius, RenderContext2 style)
  {
    PointF center = new PointF(x, y);
    this.DrawArcAt(center, radius, style, RectangleF.Empty);
  }

  public void DrawCircleStyledClipped(float x, float y, float radius, RenderContext2 style, RectangleF clip)
  {
    PointF center = new PointF(x, y);
    this.DrawArcAt(center, radius, style, clip);
  }

  /// <summary>
  /// Each named-image overload rejects a null or empty path before delegating. SizeF.Empty is
  /// passed when no size is given.
  /// </summary>
  public ImageSource DrawImageNamed(PointF location, string path)
  {
    string checkedPath = path != null ? path : throw new Exception(StringResolver.Decode(-75894287));
    if (path == string.Empty)
      throw new Exception(StringResolver.Decode(-75894371));
    return this.DrawImageNamedSizedStyledClipped(location, path, SizeF.Empty, (RenderContext2) null, RectangleF.Empty);
  }

  public ImageSource DrawImageNamedSized(PointF location, string path, SizeF size)
  {
    string checkedPath = path != null ? path : throw new Exception(StringResolver.Decode(-75894287));
    if (path == string.Empty)
      throw new Exception(StringResolver.Decode(-75894371));
    return this.DrawImageNamedSizedStyledClipped(location, path, size, (RenderContext2) null, RectangleF.Empty);
  }

  public ImageSource DrawImageNamedSizedClipped(PointF location, string path, SizeF size, RectangleF clip)
  {
    string checkedPath = path != null ? path : throw new Exception(StringResolver.Decode(-75894287));
    if (path == string.Empty)
      throw new Exception(StringResolver.Decode(-75894371));
    return this.DrawImageNamedSizedStyledClipped(location, path, size, (RenderContext2) null, clip);
  }

  public ImageSource DrawImageNamedSizedStyled(PointF location, string path, SizeF size, RenderContext2 style)
  {
    string checkedPath = path != null ? path : throw new Exception(StringResolver.Decode(-75894287));
    if (path == string.Empty)
      throw new Exception(StringResolver.Decode(-75894371));
    return this.DrawImageNamedSizedStyledClipped(location, path, size, style, RectangleF.Empty);
  }

  /// <summary>
  /// Loads the image through ImageSourceFactory.FromPath and draws it with DrawImageAt, returning
  /// the ImageSource that DrawImageAt returns.
  /// </summary>
  public ImageSource DrawImageNamedSizedStyledClipped(PointF location, string path, SizeF size, RenderContext2 style, RectangleF clip)
  {
    if (path == null)
      throw new Exception(StringResolver.Decode(-75894287));
    if (path == string.Empty)
      throw new Exception(StringResolver.Decode(-75894371));
    ImageSource source = ImageSourceFactory.FromPath(path);
    return this.DrawImageAt(location, source, size, style, clip);
  }

  public ImageSource DrawImageNamedStyled(PointF location, string path, RenderContext2 style)
  {
    string checkedPath = path != null ? path : throw new Exception(StringResolver.Decode(-75894287));
    if (path == string.Empty)
      throw new Exception(StringResolver.Decode(-75894371));
    return this.DrawImageNamedSizedStyledClipped(location, path, SizeF.Empty, style, RectangleF.Empty);
  }

  public ImageSource DrawImageNamedStyledClipped(PointF location, string path, RenderContext2 style, RectangleF clip)
  {
    string checkedPath = path != null ? path : throw new Exception(StringResolver.Decode(-75894287));
    if (path == string.Empty)
      throw new Exception(StringResolver.Decode(-75894371));
    return this.DrawImageNamedSizedStyledClipped(location, path, SizeF.Empty, style, clip);
  }

  /// <summary>
  /// Rejects a null image, then hands it to Render with an empty size, no style and an empty clip.
  /// </summary>
  public ImageSource PlaceImage(PointF location, Image image)
  {
    Image checkedImage = image != null ? image : throw new Exception(StringResolver.Decode(-75894604));
    PointF position = location;
    return this.Render(position, image, SizeF.Empty, (RenderContext2) null, RectangleF.Empty);
  }
}
