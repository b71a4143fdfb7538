/*
 * Presents a paged PDF document as one continuous vertical canvas. State calls, text measuring and
 * text metric calls all go to the graphics of the first page, which is created if the document has
 * no pages. Every call that draws at a position first passes a vertical coordinate to
 * GetGraphicsFor, which walks the page tree adding up page heights. That call returns the page the
 * coordinate falls on and the top of that page as an integer offset. The Offset helpers then
 * subtract that offset from each Y value before the call is forwarded, so callers never deal with
 * page boundaries themselves. Pages are appended only while the document reports changes;
 * otherwise a position past the last page throws.
 */
using System;
using System.Drawing;
using System.Threading;

/// <summary>
/// Implements both IGraphicsContext and ITextRenderer2 by forwarding to the graphics of one page
/// per call. The many overloads narrow down to a small set of routing methods such as DrawRectSpan,
/// MeasureTextInRect, DrawTextAtPoint, DrawSegment, DrawArcAt, DrawBezierAt, DrawImageAt, Render
/// and DrawCurve. Only those routing methods call GetGraphicsFor, so a change to page selection
/// belongs there and not in the thin overloads.
/// </summary>
internal sealed class CanvasProxy : IGraphicsContext, ITextRenderer2
{
	/// <summary>
	/// The document whose page tree is walked and extended on every positioned call. The
	/// constructor sets it once and rejects null, so the rest of the class never has to check it.
	/// </summary>
	private Document2 document;

	/// <summary>
	/// Kept only on this object: the getter and setter read and write it, and no drawing call in
	/// this class passes it to a page.
	/// </summary>
	private bool antiAlias;

	/// <summary>
	/// Like antiAlias, this flag is only stored and returned here and has no effect on how drawing
	/// calls are routed.
	/// </summary>
	private bool clipped;

	/// <summary>
	/// Multicast delegate built up and taken apart by SetPaintOptions and SetFillOptions. It is
	/// never assigned directly, so every change goes through a compare-and-swap loop.
	/// </summary>
	private InvalidatedHandler paintHandlers;

	/// <summary>
	/// Multicast delegate changed only by SetRenderOptions and SetFillRenderOptions, using the same
	/// lock-free combine and remove pattern as paintHandlers.
	/// </summary>
	private RenderedHandler renderHandlers;

	/// <summary>
	/// A null document is rejected at once with a plain Exception, because every later call
	/// dereferences the document without checking it.
	/// </summary>
	public CanvasProxy(Document2 document)
	{
		if (document == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.document = document;
	}

	/// <summary>
	/// GetGraphicsFor uses this to decide whether it may append pages. When it returns false, a
	/// position beyond the existing pages throws instead of growing the document.
	/// </summary>
	private bool HasChanges()
	{
		return GetDocument().GetHasChanges();
	}

	private Document2 GetDocument()
	{
		return document;
	}

	/// <summary>
	/// The brush unit is read from the first page's graphics, so it reflects the state of page one
	/// and not of whichever page was drawn on last.
	/// </summary>
	public MeasureUnit GetBrush()
	{
		return GetFirstGraphics().GetBrush();
	}

	/// <summary>
	/// Sets the unit on the first page only. Calling it triggers GetFirstGraphics, which creates a
	/// page if the document has none yet.
	/// </summary>
	public void SetBrush(MeasureUnit unit)
	{
		GetFirstGraphics().SetBrush(unit);
	}

	public bool GetAntiAlias()
	{
		return antiAlias;
	}

	public void SetAntiAlias(bool value)
	{
		antiAlias = value;
	}

	public bool IsClipped()
	{
		return clipped;
	}

	public void SetClipped(bool value)
	{
		clipped = value;
	}

	public FillStyle GetPen()
	{
		return FillStyle.Standard;
	}

	public void QualityMode(FillStyle style)
	{
	}

	public ImageFrameCollection GetClip()
	{
		return null;
	}

	public RectangleF GetClipBounds()
	{
		return RectangleF.Empty;
	}

	public void SetClipBounds(RectangleF bounds)
	{
	}

	public RectangleF GetVisibleBounds()
	{
		return RectangleF.Empty;
	}

	/// <summary>
	/// Asks the document for a fresh state object on each call instead of caching one. DrawLayout
	/// and DrawLayoutSized use it as their default context when the caller gives none.
	/// </summary>
	public RenderContext2 GetTransform()
	{
		return GetDocument().CreateGraphicsState();
	}

	/// <summary>
	/// Returns a new GraphicsState2 on every call; nothing here keeps a reference to it.
	/// </summary>
	public IBuffer GetSettings()
	{
		return new GraphicsState2();
	}

	/// <summary>
	/// Wraps the index in a new GraphicsState2 without checking its range; any validation is left
	/// to that constructor.
	/// </summary>
	public IBuffer GetStateAt(int index)
	{
		return new GraphicsState2(index);
	}

	/// <summary>
	/// Only converts the image through ImageSourceFactory; nothing is drawn and no page is chosen,
	/// so the page tree is not touched.
	/// </summary>
	public ImageSource DrawImageAsIs(Image image)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return ImageSourceFactory.FromImage(image);
	}

	/// <summary>
	/// Same as GetStateAt, but the blend mode is also passed to the new state object.
	/// </summary>
	public IBuffer GetStateAtWithOptions(int index, BlendMode mode)
	{
		return new GraphicsState2(index, mode);
	}

	/// <summary>
	/// Unlike the drawing calls, this goes to the first page with x and y unchanged: no page lookup
	/// and no offset are applied here.
	/// </summary>
	public RankedItem FillString(float x, float y, string text, Font2 font)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return GetFirstGraphics().FillString(x, y, text, font);
	}

	/// <summary>
	/// Text metric calls are answered by the first page, so they do not depend on where the text
	/// will later be placed.
	/// </summary>
	public int GetStringLength(string text)
	{
		return GetFirstGraphics().GetStringLength(text);
	}

	/// <summary>
	/// Save, Restore and Reset act on the first page's graphics only. A Save made here is not
	/// repeated on a later page that a following draw call is routed to.
	/// </summary>
	public void Save()
	{
		GetFirstGraphics().Save();
	}

	public void Restore()
	{
		GetFirstGraphics().Restore();
	}

	public void Reset()
	{
		GetFirstGraphics().Reset();
	}

	/// <summary>
	/// Reports the state of the first page's graphics, and may create that page as a side effect
	/// through GetFirstGraphics.
	/// </summary>
	public bool IsDisposedState()
	{
		return GetFirstGraphics().IsDisposedState();
	}

	/// <summary>
	/// Text, font and context are all required here, whereas MeasureStringStyled lets the context
	/// be null.
	/// </summary>
	public RankedItem FillStringStyled(float x, float y, string text, Font2 font, RenderContext2 context)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (context == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return GetFirstGraphics().FillStringStyled(x, y, text, font, context);
	}

	/// <summary>
	/// Scaling is worked out by the first page's graphics; the value is passed through unchanged.
	/// </summary>
	public float GetScaleFactor(float value)
	{
		return GetFirstGraphics().GetScaleFactor(value);
	}

	public float GetScaleFactorStyled(float value, RenderContext2 context)
	{
		if (context == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return GetFirstGraphics().GetScaleFactorStyled(value, context);
	}

	/// <summary>
	/// Forwards with a null context. MeasureStringStyled does not check the context, so this
	/// overload passes its own null checks.
	/// </summary>
	public SizeF MeasureStringAs(string text, Font2 font)
	{
		return this.MeasureStringStyled(text, font, null);
	}

	/// <summary>
	/// All three reference arguments must be non-null, each failing with the same resolved message,
	/// before the first page measures how much text fits the width.
	/// </summary>
	public int GetCharWidthStyled(float width, string text, Font2 font, RenderContext2 context)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (context == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return GetFirstGraphics().GetCharWidthStyled(width, text, font, context);
	}

	/// <summary>
	/// Same as the styled variant but without a context, so only text and font are checked.
	/// </summary>
	public int GetCharWidth(float width, string text, Font2 font)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return GetFirstGraphics().GetCharWidth(width, text, font);
	}

	/// <summary>
	/// Checks context before font, so when both are null the exception comes from the context
	/// check.
	/// </summary>
	public int GetCharWidthScaled(float width, Font2 font, RenderContext2 context)
	{
		if (context == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return GetFirstGraphics().GetCharWidthScaled(width, font, context);
	}

	public int GetCharWidthScaledBase(float width, Font2 font)
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return GetFirstGraphics().GetCharWidthScaledBase(width, font);
	}

	/// <summary>
	/// The context may be null here; only text and font are checked before the first page does the
	/// measuring.
	/// </summary>
	public SizeF MeasureStringStyled(string text, Font2 font, RenderContext2 context)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return GetFirstGraphics().MeasureStringStyled(text, font, context);
	}

	/// <summary>
	/// The width limit and context go unchanged to the first page; only text and font are checked.
	/// </summary>
	public SizeF MeasureStringScaled(string text, Font2 font, float width, RenderContext2 context)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return GetFirstGraphics().MeasureStringScaled(text, font, width, context);
	}

	/// <summary>
	/// Pure unit conversion through DrawingHelpers; it never touches the document or any page.
	/// </summary>
	public float BlendBrushes(float value, MeasureUnit fromUnit, MeasureUnit toUnit)
	{
		return DrawingHelpers.ConvertUnits(value, fromUnit, toUnit);
	}

	/// <summary>
	/// Both null and empty strings are rejected before measuring, so an empty path never reaches
	/// the page graphics.
	/// </summary>
	public SizeF MeasureStringSize(string path, TextAlignment2 alignment)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (path == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return GetFirstGraphics().MeasureStringSize(path, alignment);
	}

	public SizeF MeasureImageSize(Image image, TextAlignment2 alignment)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return GetFirstGraphics().MeasureImageSize(image, alignment);
	}

	/// <summary>
	/// The cast calls the ITextRenderer2 member on the page graphics; if those graphics did not
	/// implement that interface the cast would throw InvalidCastException.
	/// </summary>
	public SizeF MeasureImage(ImageSource image, TextAlignment2 alignment)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return ((ITextRenderer2)GetFirstGraphics()).MeasureImage(image, alignment);
	}

	/// <summary>
	/// Like MeasureImage, this goes through the ITextRenderer2 view of the first page's graphics
	/// after checking text and font.
	/// </summary>
	public SizeF MeasureString(string text, Font2 font)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return ((ITextRenderer2)GetFirstGraphics()).MeasureString(text, font);
	}

	/// <summary>
	/// Forwards with a null context down the chain DrawHexagonLikeStyled, DrawRoundRectStyled,
	/// DrawRectSpan, so all rounded rectangle drawing shares one routing point.
	/// </summary>
	public void DrawHexagonLike(float x, float y, float width, float height, float radiusX, float radiusY)
	{
		DrawHexagonLikeStyled(x, y, width, height, radiusX, radiusY, null);
	}

	/// <summary>
	/// Builds a RectangleF from the four numbers and draws it as a rounded rectangle with the given
	/// corner radii.
	/// </summary>
	public void DrawHexagonLikeStyled(float x, float y, float width, float height, float radiusX, float radiusY, RenderContext2 context)
	{
		DrawRoundRectStyled(new RectangleF(x, y, width, height), radiusX, radiusY, context);
	}

	public void DrawRoundRect(RectangleF rect, float radiusX, float radiusY)
	{
		DrawRoundRectStyled(rect, radiusX, radiusY, null);
	}

	/// <summary>
	/// An empty clip rectangle is passed for the unclipped variants.
	/// </summary>
	public void DrawRoundRectStyled(RectangleF rect, float radiusX, float radiusY, RenderContext2 context)
	{
		DrawRectSpan(rect, radiusX, radiusY, context, RectangleF.Empty);
	}

	/// <summary>
	/// Picks the page from the rectangle's bottom edge, so a shape is placed on the page where it
	/// ends. With 800-unit pages, a rectangle from y 700 to 900 has Bottom 900 and goes to page two
	/// with offset 800.
	/// </summary>
	public void DrawRectSpan(RectangleF rect, float radiusX, float radiusY, RenderContext2 context, RectangleF clip)
	{
		int offset = 0;
		// Using Bottom rather than Y ties the choice of page to the lowest point of the shape.
		IGraphicsContext graphics = GetGraphicsFor(rect.Bottom, out offset);
		RectangleF shifted = Offset(rect, offset);
		((ITextRenderer2)graphics).DrawRectSpan(shifted, radiusX, radiusY, context, clip);
	}

	public void FillHexagonLikeStyled(float x, float y, float width, float height, float radiusX, float radiusY, RenderContext2 context)
	{
		FillRoundRectStyled(new RectangleF(x, y, width, height), radiusX, radiusY, context);
	}

	public void FillHexagonLike(float x, float y, float width, float height, float radiusX, float radiusY)
	{
		FillHexagonLikeStyled(x, y, width, height, radiusX, radiusY, null);
	}

	public void FillRoundRect(RectangleF rect, float radiusX, float radiusY)
	{
		FillRoundRectStyled(rect, radiusX, radiusY, null);
	}

	public void FillRoundRectStyled(RectangleF rect, float radiusX, float radiusY, RenderContext2 context)
	{
		FillRectSpan(rect, radiusX, radiusY, context, RectangleF.Empty);
	}

	/// <summary>
	/// The fill counterpart of DrawRectSpan, with the same bottom-edge page choice before the
	/// shifted rectangle goes to the page's FillRectSpan.
	/// </summary>
	public void FillRectSpan(RectangleF rect, float radiusX, float radiusY, RenderContext2 context, RectangleF clip)
	{
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(rect.Bottom, out offset);
		RectangleF shifted = Offset(rect, offset);
		graphics.FillRectSpan(shifted, radiusX, radiusY, context, clip);
	}

	/// <summary>
	/// Builds the box rectangle and sends it to MeasureTextInRect, which both places the text and
	/// returns the string the page renderer gives back.
	/// </summary>
	public string DrawStringInBoxStyled(float x, float y, float width, float height, string text, Font2 font, RenderContext2 context)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RectangleF rect = new RectangleF(x, y, width, height);
		return MeasureTextInRect(rect, text, font, context, RectangleF.Empty);
	}

	/// <summary>
	/// Does no checks of its own; text and font are checked further down in DrawStringInRectStyled
	/// and MeasureTextInRect.
	/// </summary>
	public string DrawStringInBox(float x, float y, float width, float height, string text, Font2 font)
	{
		RectangleF rect = new RectangleF(x, y, width, height);
		return DrawStringInRectStyled(rect, text, font, null);
	}

	/// <summary>
	/// The caller's clip goes on unchanged and the context is null, so only the box position is
	/// moved onto the page.
	/// </summary>
	public string DrawStringInBoxClipped(float x, float y, float width, float height, string text, Font2 font, RectangleF clip)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RectangleF rect = new RectangleF(x, y, width, height);
		return MeasureTextInRect(rect, text, font, null, clip);
	}

	public string DrawStringInBoxClippedStyled(float x, float y, float width, float height, string text, Font2 font, RenderContext2 context, RectangleF clip)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RectangleF rect = new RectangleF(x, y, width, height);
		return MeasureTextInRect(rect, text, font, context, clip);
	}

	/// <summary>
	/// The point and size are combined into one rectangle, so the text box starts at point.
	/// </summary>
	public string DrawStringAtSize(PointF point, SizeF size, string text, Font2 font)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RectangleF rect = new RectangleF(point, size);
		return MeasureTextInRect(rect, text, font, null, RectangleF.Empty);
	}

	/// <summary>
	/// Width and height are given separately here and joined with the point into the rectangle
	/// passed to DrawStringInRect.
	/// </summary>
	public string LayoutTextAt(PointF point, float width, float height, string text, Font2 font)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RectangleF rect = new RectangleF(point.X, point.Y, width, height);
		return DrawStringInRect(rect, text, font);
	}

	public string DrawStringAtSizeStyled(PointF point, SizeF size, string text, Font2 font, RenderContext2 context)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RectangleF rect = new RectangleF(point, size);
		return MeasureTextInRect(rect, text, font, context, RectangleF.Empty);
	}

	public string DrawStringAtSizeClipped(PointF point, SizeF size, string text, Font2 font, RectangleF clip)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RectangleF rect = new RectangleF(point, size);
		return MeasureTextInRect(rect, text, font, null, clip);
	}

	public string DrawStringAtSizeClippedStyled(PointF point, SizeF size, string text, Font2 font, RectangleF clip, RenderContext2 context)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RectangleF rect = new RectangleF(point, size);
		return MeasureTextInRect(rect, text, font, context, clip);
	}

	/// <summary>
	/// Every rectangle-based text overload ends in MeasureTextInRect, where the page lookup
	/// happens.
	/// </summary>
	public string DrawStringInRect(RectangleF rect, string text, Font2 font)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return DrawStringInRectStyled(rect, text, font, null);
	}

	public string DrawStringInRectStyled(RectangleF rect, string text, Font2 font, RenderContext2 context)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return MeasureTextInRect(rect, text, font, context, RectangleF.Empty);
	}

	public string DrawStringInRectClipped(RectangleF rect, string text, Font2 font, RectangleF clip)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return MeasureTextInRect(rect, text, font, null, clip);
	}

	/// <summary>
	/// All boxed text placement ends here. Unlike the shape methods, the page is chosen from the
	/// rectangle's top edge through the RectangleF overload of GetGraphicsFor, so a box that starts
	/// near a page's end stays on that page.
	/// </summary>
	public string MeasureTextInRect(RectangleF rect, string text, Font2 font, RenderContext2 context, RectangleF clip)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		// This overload of GetGraphicsFor uses rect.Y, not rect.Bottom.
		IGraphicsContext graphics = GetGraphicsFor(rect, out offset);
		RectangleF shifted = Offset(rect, offset);
		return ((ITextRenderer2)graphics).MeasureTextInRect(shifted, text, font, context, clip);
	}

	/// <summary>
	/// Only y takes part in routing and shifting; x and the width limit go to the page as given.
	/// </summary>
	public string DrawStringAtXYClipped(float x, float y, float width, string text, Font2 font, RenderContext2 context, RectangleF clip)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(y, out offset);
		float shiftedY = Offset(y, offset);
		return graphics.DrawStringAtXYClipped(x, shiftedY, width, text, font, context, clip);
	}

	/// <summary>
	/// A point-based wrapper with an empty clip.
	/// </summary>
	public string DrawStringAtPointScaled(PointF point, float width, string text, Font2 font, RenderContext2 context)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return DrawStringAtXYClipped(point.X, point.Y, width, text, font, context, RectangleF.Empty);
	}

	/// <summary>
	/// Forwards with a null context and empty clip. The chain DrawStringAtStyledClipped,
	/// DrawTextAtPoint does the routing.
	/// </summary>
	public void DrawStringAtPoint(PointF point, string text, Font2 font)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		DrawStringAtStyledClipped(point.X, point.Y, text, font, null, RectangleF.Empty);
	}

	public void DrawStringAtPointStyled(PointF point, string text, Font2 font, RenderContext2 context)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		DrawStringAtStyledClipped(point.X, point.Y, text, font, context, RectangleF.Empty);
	}

	/// <summary>
	/// Single-line text at a point is routed by the point's Y alone, so the baseline or top given
	/// by the caller decides the page, not the height of the text.
	/// </summary>
	public void DrawTextAtPoint(PointF point, string text, Font2 font, RenderContext2 context, RectangleF clip)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		((ITextRenderer2)graphics).DrawTextAtPoint(shifted, text, font, context, clip);
	}

	/// <summary>
	/// Reaches DrawTextAtPoint through DrawStringAtStyled; null checks are repeated at each level,
	/// so the innermost one never fires for calls coming this way.
	/// </summary>
	public void DrawStringAt(float x, float y, string text, Font2 font)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		DrawStringAtStyled(x, y, text, font, null);
	}

	public void DrawStringAtStyled(float x, float y, string text, Font2 font, RenderContext2 context)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		PointF point = new PointF(x, y);
		DrawTextAtPoint(point, text, font, context, RectangleF.Empty);
	}

	public void DrawStringAtStyledClipped(float x, float y, string text, Font2 font, RenderContext2 context, RectangleF clip)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		PointF point = new PointF(x, y);
		DrawTextAtPoint(point, text, font, context, clip);
	}

	/// <summary>
	/// The page is picked from the largest Y among the points, and every point is shifted by that
	/// same page top, so the polygon stays in one piece on one page.
	/// </summary>
	public void DrawPolygon(PointF[] points)
	{
		if (points == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		// MaxY throws for an empty array, so a polygon with no points never reaches the page.
		IGraphicsContext graphics = GetGraphicsFor(MaxY(points), out offset);
		// Offset fills a new array, so the caller's points are left unchanged.
		PointF[] shifted = Offset(points, offset);
		graphics.DrawPolygon(shifted);
	}

	/// <summary>
	/// Same routing as DrawPolygon, forwarded through the ITextRenderer2 view of the page graphics
	/// with context and clip.
	/// </summary>
	public void DrawPolyline(PointF[] points, RenderContext2 context, RectangleF clip)
	{
		if (points == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(MaxY(points), out offset);
		PointF[] shifted = Offset(points, offset);
		((ITextRenderer2)graphics).DrawPolyline(shifted, context, clip);
	}

	/// <summary>
	/// Requires a context, unlike DrawPolygon; both array and context are checked before any page
	/// lookup.
	/// </summary>
	public void DrawPolygonStyled(PointF[] points, RenderContext2 context)
	{
		if (points == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (context == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(MaxY(points), out offset);
		PointF[] shifted = Offset(points, offset);
		graphics.DrawPolygonStyled(shifted, context);
	}

	/// <summary>
	/// The glyph overloads check segments for null and then funnel into DrawGlyphs with default
	/// context or clip.
	/// </summary>
	public void DrawGlyphsAtPoint(PointF point, PathSegment2[] segments)
	{
		if (segments == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		DrawGlyphs(point, segments, null, RectangleF.Empty);
	}

	public void DrawGlyphsAtPointStyled(PointF point, PathSegment2[] segments, RenderContext2 context)
	{
		if (segments == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		DrawGlyphs(point, segments, context, RectangleF.Empty);
	}

	public void DrawGlyphsAtPointClipped(PointF point, PathSegment2[] segments, RectangleF clip)
	{
		if (segments == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		DrawGlyphs(point, segments, null, clip);
	}

	/// <summary>
	/// Places a glyph path on the page that holds the lower of the anchor point and the lowest
	/// segment end point.
	/// </summary>
	public void DrawGlyphs(PointF point, PathSegment2[] segments, RenderContext2 context, RectangleF clip)
	{
		int offset = 0;
		// Taking the maximum means an anchor at y 100 with segments reaching y 900 is routed by
		// 900.
		float bottom = Math.Max(point.Y, MaxY(segments));
		IGraphicsContext graphics = GetGraphicsFor(bottom, out offset);
		// The segments are copied into a new, shifted array before being passed on.
		PathSegment2[] shifted = Offset(segments, offset);
		((ITextRenderer2)graphics).DrawGlyphs(Offset(point, offset), shifted, context, clip);
	}

	/// <summary>
	/// The x and y pair is turned into a PointF and drawn without context or clip.
	/// </summary>
	public void DrawGlyphRun(float x, float y, PathSegment2[] segments)
	{
		if (segments == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		DrawGlyphs(new PointF(x, y), segments, null, RectangleF.Empty);
	}

	public void DrawGlyphRunStyled(float x, float y, PathSegment2[] segments, RenderContext2 context)
	{
		if (segments == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		DrawGlyphs(new PointF(x, y), segments, context, RectangleF.Empty);
	}

	public void DrawGlyphRunClipped(float x, float y, PathSegment2[] segments, RectangleF clip)
	{
		if (segments == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		DrawGlyphs(new PointF(x, y), segments, null, clip);
	}

	public void DrawGlyphRunStyledClipped(float x, float y, PathSegment2[] segments, RenderContext2 context, RectangleF clip)
	{
		if (segments == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		DrawGlyphs(new PointF(x, y), segments, context, clip);
	}

	/// <summary>
	/// Straight lines and their styled forms all go to DrawSegment.
	/// </summary>
	public void DrawLine(PointF start, PointF end)
	{
		DrawSegment(start, end, null, RectangleF.Empty);
	}

	public void DrawLineStyled(PointF start, PointF end, RenderContext2 context)
	{
		DrawSegment(start, end, context, RectangleF.Empty);
	}

	/// <summary>
	/// The page is chosen from the lower of the two end points, and both ends are shifted by the
	/// same page top. A line from y 750 to y 850 on 800-unit pages lands on page two at y -50 to
	/// 50.
	/// </summary>
	public void DrawSegment(PointF start, PointF end, RenderContext2 context, RectangleF clip)
	{
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(MaxY(start, end), out offset);
		PointF shiftedStart = Offset(start, offset);
		PointF shiftedEnd = Offset(end, offset);
		((ITextRenderer2)graphics).DrawSegment(shiftedStart, shiftedEnd, context, clip);
	}

	/// <summary>
	/// Builds start (x1, y1) and end (x2, y2) and draws them through DrawSegment, so the four
	/// numbers are taken as two end points.
	/// </summary>
	public void DrawRectangleXYWH(float x1, float y1, float x2, float y2)
	{
		PointF start = new PointF(x1, y1);
		PointF end = new PointF(x2, y2);
		DrawSegment(start, end, null, RectangleF.Empty);
	}

	public void DrawRectangleXYWHStyled(float x1, float y1, float x2, float y2, RenderContext2 context)
	{
		PointF start = new PointF(x1, y1);
		PointF end = new PointF(x2, y2);
		DrawSegment(start, end, context, RectangleF.Empty);
	}

	public void DrawRectangleXYWHStyledClipped(float x1, float y1, float x2, float y2, RenderContext2 context, RectangleF clip)
	{
		PointF start = new PointF(x1, y1);
		PointF end = new PointF(x2, y2);
		DrawSegment(start, end, context, clip);
	}

	/// <summary>
	/// The page comes from the bottom edge, y plus height, and the page top is subtracted from y
	/// before the page fills the rectangle.
	/// </summary>
	public void FillRectangleXYWH(float x, float y, float width, float height)
	{
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(y + height, out offset);
		float shiftedY = Offset(y, offset);
		graphics.FillRectangleXYWH(x, shiftedY, width, height);
	}

	/// <summary>
	/// The styled form checks the context first, then uses the same bottom-edge routing and
	/// shifting as FillRectangleXYWH.
	/// </summary>
	public void FillRectangleXYWHStyled(float x, float y, float width, float height, RenderContext2 context)
	{
		if (context == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(y + height, out offset);
		float shiftedY = Offset(y, offset);
		graphics.FillRectangleXYWHStyled(x, shiftedY, width, height, context);
	}

	/// <summary>
	/// Hands the values to DrawRect as a RectangleF, so it follows DrawRect's bottom-edge routing
	/// and context check.
	/// </summary>
	public void FillRectangleXYWHStyledClipped(float x, float y, float width, float height, RenderContext2 context, RectangleF clip)
	{
		DrawRect(new RectangleF(x, y, width, height), context, clip);
	}

	/// <summary>
	/// Routed by rect.Bottom like DrawRectSpan, then filled on that page with the shifted
	/// rectangle.
	/// </summary>
	public void FillRectangle(RectangleF rect)
	{
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(rect.Bottom, out offset);
		RectangleF shifted = Offset(rect, offset);
		graphics.FillRectangle(shifted);
	}

	/// <summary>
	/// A null context is rejected before any page is looked up or added.
	/// </summary>
	public void DrawRectangleStyled(RectangleF rect, RenderContext2 context)
	{
		if (context == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(rect.Bottom, out offset);
		RectangleF shifted = Offset(rect, offset);
		graphics.DrawRectangleStyled(shifted, context);
	}

	/// <summary>
	/// Only the top-left point takes part in routing and shifting; the size goes to the page as
	/// given.
	/// </summary>
	public void DrawRectangleAt(PointF point, SizeF size)
	{
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		graphics.DrawRectangleAt(shifted, size);
	}

	/// <summary>
	/// Checks the context, picks the page from the bottom edge and draws through the page's
	/// DrawRect with the clip.
	/// </summary>
	public void DrawRect(RectangleF rect, RenderContext2 context, RectangleF clip)
	{
		if (context == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(rect.Bottom, out offset);
		RectangleF shifted = Offset(rect, offset);
		((ITextRenderer2)graphics).DrawRect(shifted, context, clip);
	}

	public void DrawRectangleAtStyled(PointF point, SizeF size, RenderContext2 context)
	{
		DrawRectangleAtStyledClipped(point, size, context, RectangleF.Empty);
	}

	/// <summary>
	/// Joins point and size into a rectangle and goes through DrawRect.
	/// </summary>
	public void DrawRectangleAtStyledClipped(PointF point, SizeF size, RenderContext2 context, RectangleF clip)
	{
		RectangleF rect = new RectangleF(point, size);
		DrawRect(rect, context, clip);
	}

	/// <summary>
	/// Goes to DrawCircle, then DrawArcAt, with no context and an empty clip.
	/// </summary>
	public void DrawCircleAtPoint(PointF center, float radius)
	{
		DrawCircle(center.X, center.Y, radius);
	}

	public void DrawCircleAtPointStyled(PointF center, float radius, RenderContext2 context)
	{
		DrawArcAt(center, radius, context, RectangleF.Empty);
	}

	/// <summary>
	/// Routes by the lowest point of the circle, center.Y + radius. With 800-unit pages, center y
	/// 790 and radius 20 give 810, so the circle goes to page two and its center becomes y -10
	/// there.
	/// </summary>
	public void DrawArcAt(PointF center, float radius, RenderContext2 context, RectangleF clip)
	{
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(center.Y + radius, out offset);
		PointF shifted = Offset(center, offset);
		((ITextRenderer2)graphics).DrawArcAt(shifted, radius, context, clip);
	}

	/// <summary>
	/// The coordinates become a PointF before reaching DrawArcAt.
	/// </summary>
	public void DrawCircle(float x, float y, float radius)
	{
		PointF center = new PointF(x, y);
		DrawArcAt(center, radius, null, RectangleF.Empty);
	}

	public void DrawCircleStyled(float x, float y, float radius, RenderContext2 context)
	{
		PointF center = new PointF(x, y);
		DrawArcAt(center, radius, context, RectangleF.Empty);
	}

	public void DrawCircleStyledClipped(float x, float y, float radius, RenderContext2 context, RectangleF clip)
	{
		PointF center = new PointF(x, y);
		DrawArcAt(center, radius, context, clip);
	}

	/// <summary>
	/// Arc overloads funnel into DrawBezierAt with default context and clip.
	/// </summary>
	public void DrawArcSweep(PointF center, float radius, float startAngle, float sweepAngle)
	{
		DrawBezierAt(center, radius, startAngle, sweepAngle, null, RectangleF.Empty);
	}

	public void DrawArcSweepStyled(PointF center, float radius, float startAngle, float sweepAngle, RenderContext2 context)
	{
		DrawBezierAt(center, radius, startAngle, sweepAngle, context, RectangleF.Empty);
	}

	/// <summary>
	/// Uses the same center.Y + radius routing as DrawArcAt, whatever the start and sweep angles,
	/// so the page is chosen as if the whole circle were drawn.
	/// </summary>
	public void DrawBezierAt(PointF center, float radius, float startAngle, float sweepAngle, RenderContext2 context, RectangleF clip)
	{
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(center.Y + radius, out offset);
		PointF shifted = Offset(center, offset);
		((ITextRenderer2)graphics).DrawBezierAt(shifted, radius, startAngle, sweepAngle, context, clip);
	}

	/// <summary>
	/// Builds the center point and hands the angles unchanged to DrawBezierAt.
	/// </summary>
	public void DrawEllipse(float x, float y, float radius, float startAngle, float sweepAngle)
	{
		PointF center = new PointF(x, y);
		DrawBezierAt(center, radius, startAngle, sweepAngle, null, RectangleF.Empty);
	}

	public void DrawEllipseStyled(float x, float y, float radius, float startAngle, float sweepAngle, RenderContext2 context)
	{
		PointF center = new PointF(x, y);
		DrawBezierAt(center, radius, startAngle, sweepAngle, context, RectangleF.Empty);
	}

	public void DrawEllipseStyledClipped(float x, float y, float radius, float startAngle, float sweepAngle, RenderContext2 context, RectangleF clip)
	{
		PointF center = new PointF(x, y);
		DrawBezierAt(center, radius, startAngle, sweepAngle, context, clip);
	}

	/// <summary>
	/// Path checks give different resolved messages for null and for empty. A SizeF.Empty size goes
	/// to the full overload.
	/// </summary>
	public ImageSource DrawImageNamed(PointF point, string path)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (path == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		return this.DrawImageNamedSizedStyledClipped(point, path, SizeF.Empty, null, RectangleF.Empty);
	}

	public ImageSource DrawImageNamedSized(PointF point, string path, SizeF size)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (path == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		return this.DrawImageNamedSizedStyledClipped(point, path, size, null, RectangleF.Empty);
	}

	public ImageSource DrawImageNamedSizedClipped(PointF point, string path, SizeF size, RectangleF clip)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (path == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		return this.DrawImageNamedSizedStyledClipped(point, path, size, null, clip);
	}

	public ImageSource DrawImageNamedSizedStyled(PointF point, string path, SizeF size, RenderContext2 context)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (path == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		return this.DrawImageNamedSizedStyledClipped(point, path, size, context, RectangleF.Empty);
	}

	/// <summary>
	/// All path-based image overloads end here. The page is chosen from the top-left point only, so
	/// the image height plays no part in choosing the page.
	/// </summary>
	public ImageSource DrawImageNamedSizedStyledClipped(PointF point, string path, SizeF size, RenderContext2 context, RectangleF clip)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (path == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		return graphics.DrawImageNamedSizedStyledClipped(shifted, path, size, context, clip);
	}

	public ImageSource DrawImageNamedStyled(PointF point, string path, RenderContext2 context)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (path == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		return this.DrawImageNamedSizedStyledClipped(point, path, SizeF.Empty, context, RectangleF.Empty);
	}

	public ImageSource DrawImageNamedStyledClipped(PointF point, string path, RenderContext2 context, RectangleF clip)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (path == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		return this.DrawImageNamedSizedStyledClipped(point, path, SizeF.Empty, context, clip);
	}

	/// <summary>
	/// The Image-based overloads fill in an empty size, null context or empty clip and end in the
	/// five-argument Render.
	/// </summary>
	public ImageSource PlaceImage(PointF point, Image image)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.Render(point, image, SizeF.Empty, null, RectangleF.Empty);
	}

	public ImageSource PlaceImage(PointF point, Image image, SizeF size)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.Render(point, image, size, null, RectangleF.Empty);
	}

	public ImageSource Render(PointF point, Image image, SizeF size, RectangleF clip)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.Render(point, image, size, null, clip);
	}

	public ImageSource Render(PointF point, Image image, SizeF size, RenderContext2 context)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.Render(point, image, size, context, RectangleF.Empty);
	}

	/// <summary>
	/// Routes by point.Y and forwards to the page's Render with the shifted point; size, context
	/// and clip go through unchanged.
	/// </summary>
	public ImageSource Render(PointF point, Image image, SizeF size, RenderContext2 context, RectangleF clip)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		return graphics.Render(shifted, image, size, context, clip);
	}

	public ImageSource PlaceImage(PointF point, Image image, RenderContext2 context)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.Render(point, image, SizeF.Empty, context, RectangleF.Empty);
	}

	/// <summary>
	/// The ImageSource overloads end in DrawImageAt with empty size, null context or empty clip as
	/// defaults.
	/// </summary>
	public ImageSource DrawBitmap(PointF point, ImageSource image)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawImageAt(point, image, SizeF.Empty, null, RectangleF.Empty);
	}

	public ImageSource DrawBitmapAtSized(PointF point, ImageSource image, SizeF size)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawImageAt(point, image, size, null, RectangleF.Empty);
	}

	public ImageSource DrawBitmapAtSizedClipped(PointF point, ImageSource image, SizeF size, RectangleF clip)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawImageAt(point, image, size, null, clip);
	}

	public ImageSource DrawBitmapAtSizedStyled(PointF point, ImageSource image, SizeF size, RenderContext2 context)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawImageAt(point, image, size, context, RectangleF.Empty);
	}

	/// <summary>
	/// Like Render but for an ImageSource, forwarded through the ITextRenderer2 view of the chosen
	/// page's graphics.
	/// </summary>
	public ImageSource DrawImageAt(PointF point, ImageSource image, SizeF size, RenderContext2 context, RectangleF clip)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		return ((ITextRenderer2)graphics).DrawImageAt(shifted, image, size, context, clip);
	}

	public ImageSource DrawBitmapAtStyled(PointF point, ImageSource image, RenderContext2 context)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawImageAt(point, image, SizeF.Empty, context, RectangleF.Empty);
	}

	public ImageSource Render(PointF point, Image image, RenderContext2 context, RectangleF clip)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.Render(point, image, SizeF.Empty, context, clip);
	}

	/// <summary>
	/// Clones the caller's Image before wrapping it, so the ImageSource that is drawn does not
	/// share the caller's Image object.
	/// </summary>
	public ImageSource DrawImageScaledClipped(PointF point, Image image, SizeF size, float scaleX, float scaleY, RenderContext2 context, RectangleF clip)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		Image copy = image.Clone() as Image;
		ImageSource source = ImageSourceFactory.FromImage(copy);
		return this.DrawBitmapScaledClipped(point, source, size, scaleX, scaleY, context, clip);
	}

	public ImageSource DrawBitmapAtStyledClipped(PointF point, ImageSource image, RenderContext2 context, RectangleF clip)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawImageAt(point, image, SizeF.Empty, context, clip);
	}

	public ImageSource DrawImageSequence(PointF point, Image[] images, float width, float height, float spacing, RenderContext2 context, RectangleF clip, out int drawnCount, out RectangleF bounds, out RectangleF[] frames)
	{
		throw new Exception(StringResolver.Decode(-75896313));
	}

	/// <summary>
	/// Draws through DrawImageAt, which picks the page from point.Y.
	/// </summary>
	public ImageSource DrawBitmapScaledClipped(PointF point, ImageSource image, SizeF size, float scaleX, float scaleY, RenderContext2 context, RectangleF clip)
	{
		PointF target = point;
		ImageSource source = image;
		return this.DrawImageAt(target, source, size, context, clip);
	}

	/// <summary>
	/// With no context given, a fresh one from GetTransform is used, so each call starts from the
	/// document's default graphics state.
	/// </summary>
	public void DrawLayout(PointF point, ContentBlock block)
	{
		if (block == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RenderContext2 context = GetTransform();
		DrawLayoutStyled(point, block, context);
	}

	public void DrawLayoutStyled(PointF point, ContentBlock block, RenderContext2 context)
	{
		if (block == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RectangleF clip = RectangleF.Empty;
		DrawLayoutStyledClipped(point, block, context, clip);
	}

	/// <summary>
	/// The block's own GetSize result is used as the drawing size, and the page is chosen from
	/// point.Y.
	/// </summary>
	public void DrawLayoutStyledClipped(PointF point, ContentBlock block, RenderContext2 context, RectangleF clip)
	{
		if (block == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		((ITextRenderer2)graphics).DrawLayoutAt(shifted, block.GetSize(), block, context, clip);
	}

	/// <summary>
	/// Same default-context step as DrawLayout, but with a size given by the caller.
	/// </summary>
	public void DrawLayoutSized(PointF point, SizeF size, ContentBlock block)
	{
		if (block == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RenderContext2 context = GetTransform();
		DrawLayoutSizedStyled(point, size, block, context);
	}

	public void DrawLayoutSizedStyled(PointF point, SizeF size, ContentBlock block, RenderContext2 context)
	{
		if (block == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		RectangleF clip = RectangleF.Empty;
		DrawLayoutAt(point, size, block, context, clip);
	}

	/// <summary>
	/// The block and size go unchanged to the page; only the point is shifted.
	/// </summary>
	public void DrawLayoutAt(PointF point, SizeF size, ContentBlock block, RenderContext2 context, RectangleF clip)
	{
		if (block == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		((ITextRenderer2)graphics).DrawLayoutAt(shifted, size, block, context, clip);
	}

	/// <summary>
	/// Both strings are checked for null and empty before drawing. The null check on the second
	/// string uses its own resolved message.
	/// </summary>
	public ImageSource DrawTextPair(PointF point, string first, string second)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75896271));
		}
		if (first == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		if (second == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		return this.DrawTextPairSizedStyled(point, SizeF.Empty, first, second, null);
	}

	public ImageSource DrawTextPairStyled(PointF point, string first, string second, RenderContext2 context)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75896271));
		}
		if (first == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		if (second == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		return this.DrawTextPairSizedStyled(point, SizeF.Empty, first, second, context);
	}

	/// <summary>
	/// Unlike the other text-pair overloads, a null second string here gets the same resolved
	/// message as a null first string.
	/// </summary>
	public ImageSource DrawTextPairSized(PointF point, SizeF size, string first, string second)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (first == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		if (second == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		return this.DrawTextPairSizedStyled(point, size, first, second, null);
	}

	/// <summary>
	/// The text-pair overloads end here: routing is by point.Y, and size, strings and context are
	/// passed to the page unchanged.
	/// </summary>
	public ImageSource DrawTextPairSizedStyled(PointF point, SizeF size, string first, string second, RenderContext2 context)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75903044));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75896271));
		}
		if (first == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		if (second == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75903150));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		return graphics.DrawTextPairSizedStyled(shifted, size, first, second, context);
	}

	/// <summary>
	/// The Image-pair overloads fill in defaults and end in DrawImagePairSizedClipped.
	/// </summary>
	public ImageSource DrawImagePairAt(PointF point, Image first, Image second)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawImagePairSizedStyled(point, SizeF.Empty, first, second, null);
	}

	public ImageSource DrawImagePairAtStyled(PointF point, Image first, Image second, RenderContext2 context)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawImagePairSizedStyled(point, SizeF.Empty, first, second, context);
	}

	public ImageSource DrawImagePairSized(PointF point, SizeF size, Image first, Image second)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawImagePairSizedStyled(point, size, first, second, null);
	}

	/// <summary>
	/// The ImageSource-pair overloads pass through DrawBitmapPairSizedStyled to DrawImagePair.
	/// </summary>
	public ImageSource DrawBitmapPair(PointF point, ImageSource first, ImageSource second)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawBitmapPairSizedStyled(point, SizeF.Empty, first, second, null);
	}

	public ImageSource DrawBitmapPairSized(PointF point, SizeF size, ImageSource first, ImageSource second)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawBitmapPairSizedStyled(point, size, first, second, null);
	}

	public ImageSource DrawImagePairSizedStyled(PointF point, SizeF size, Image first, Image second, RenderContext2 context)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawImagePairSizedClipped(point, size, first, second, context, RectangleF.Empty);
	}

	/// <summary>
	/// Routes by the top-left point and forwards both images with size, context and clip to the
	/// page.
	/// </summary>
	public ImageSource DrawImagePairSizedClipped(PointF point, SizeF size, Image first, Image second, RenderContext2 context, RectangleF clip)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		return graphics.DrawImagePairSizedClipped(shifted, size, first, second, context, clip);
	}

	public ImageSource DrawBitmapPairSizedStyled(PointF point, SizeF size, ImageSource first, ImageSource second, RenderContext2 context)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return this.DrawImagePair(point, size, first, second, context, RectangleF.Empty);
	}

	/// <summary>
	/// ImageSource pair counterpart of DrawImagePairSizedClipped, called through the ITextRenderer2
	/// view of the page graphics.
	/// </summary>
	public ImageSource DrawImagePair(PointF point, SizeF size, ImageSource first, ImageSource second, RenderContext2 context, RectangleF clip)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		return ((ITextRenderer2)graphics).DrawImagePair(shifted, size, first, second, context, clip);
	}

	/// <summary>
	/// The flag is passed on untouched; only the point is shifted after the page lookup.
	/// </summary>
	public ImageSource DrawImagePairSizedStyledClippedFlag(PointF point, SizeF size, Image first, Image second, RenderContext2 context, RectangleF clip, bool flag)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		return graphics.DrawImagePairSizedStyledClippedFlag(shifted, size, first, second, context, clip, flag);
	}

	/// <summary>
	/// Same routing as the Image-based flag variant, forwarded to the page's bitmap-pair method.
	/// </summary>
	public ImageSource DrawBitmapPairSizedStyledClippedFlag(PointF point, SizeF size, ImageSource first, ImageSource second, RenderContext2 context, RectangleF clip, bool flag)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(point.Y, out offset);
		PointF shifted = Offset(point, offset);
		return graphics.DrawBitmapPairSizedStyledClippedFlag(shifted, size, first, second, context, clip, flag);
	}

	/// <summary>
	/// The four-point overloads go to DrawCurve with default context and clip.
	/// </summary>
	public void DrawQuadPoints(PointF p1, PointF p2, PointF p3, PointF p4)
	{
		DrawCurve(p1, p2, p3, p4, null, RectangleF.Empty);
	}

	public void DrawQuadPointsStyled(PointF p1, PointF p2, PointF p3, PointF p4, RenderContext2 context)
	{
		DrawCurve(p1, p2, p3, p4, context, RectangleF.Empty);
	}

	/// <summary>
	/// The page is chosen from the largest Y of the four points, and all four are shifted by the
	/// same page top before the page draws them.
	/// </summary>
	public void DrawCurve(PointF p1, PointF p2, PointF p3, PointF p4, RenderContext2 context, RectangleF clip)
	{
		int offset = 0;
		IGraphicsContext graphics = GetGraphicsFor(MaxY(p1, p2, p3, p4), out offset);
		PointF shifted1 = Offset(p1, offset);
		PointF shifted2 = Offset(p2, offset);
		p3 = Offset(p3, offset);
		p4 = Offset(p4, offset);
		((ITextRenderer2)graphics).DrawCurve(shifted1, shifted2, p3, p4, context, clip);
	}

	/// <summary>
	/// Builds four PointF values from the eight numbers and passes them to DrawCurve.
	/// </summary>
	public void DrawQuad(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4)
	{
		PointF p1 = new PointF(x1, y1);
		PointF p2 = new PointF(x2, y2);
		PointF p3 = new PointF(x3, y3);
		PointF p4 = new PointF(x4, y4);
		DrawCurve(p1, p2, p3, p4, null, RectangleF.Empty);
	}

	public void DrawQuadStyled(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4, RenderContext2 context)
	{
		PointF p1 = new PointF(x1, y1);
		PointF p2 = new PointF(x2, y2);
		PointF p3 = new PointF(x3, y3);
		PointF p4 = new PointF(x4, y4);
		DrawCurve(p1, p2, p3, p4, context, RectangleF.Empty);
	}

	public void DrawQuadStyledClipped(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4, RenderContext2 context, RectangleF clip)
	{
		PointF p1 = new PointF(x1, y1);
		PointF p2 = new PointF(x2, y2);
		PointF p3 = new PointF(x3, y3);
		PointF p4 = new PointF(x4, y4);
		DrawCurve(p1, p2, p3, p4, context, clip);
	}

	/// <summary>
	/// Turns a canvas Y into a page Y by subtracting the page top; 1000 with offset 800 becomes
	/// 200.
	/// </summary>
	private float Offset(float value, int offset)
	{
		return value - (float)offset;
	}

	/// <summary>
	/// Only Y changes; X is the same on every page.
	/// </summary>
	private PointF Offset(PointF point, int offset)
	{
		return new PointF(point.X, point.Y - (float)offset);
	}

	/// <summary>
	/// Returns a new array of the same length, so a zero-length input gives a zero-length result
	/// and the caller's array is untouched.
	/// </summary>
	private PointF[] Offset(PointF[] points, int offset)
	{
		PointF[] result = new PointF[points.Length];
		int i = 0;
		int count = points.Length;
		while (i < count)
		{
			result[i] = Offset(points[i], offset);
			i++;
		}
		return result;
	}

	/// <summary>
	/// Fills a new array with each segment's three points shifted by the page top and its Kind
	/// copied across.
	/// </summary>
	private PathSegment2[] Offset(PathSegment2[] segments, int offset)
	{
		PathSegment2[] result = new PathSegment2[segments.Length];
		int i = 0;
		int count = segments.Length;
		while (i < count)
		{
			result[i].FirstPoint(Offset(segments[i].FirstPoint(), offset));
			result[i].SecondPoint(Offset(segments[i].SecondPoint(), offset));
			result[i].ThirdPoint(Offset(segments[i].ThirdPoint(), offset));
			result[i].Kind(segments[i].Kind());
			i++;
		}
		return result;
	}

	/// <summary>
	/// Keeps X, width and height. The new Y is rect.Y minus the offset, for example 1000 and 800
	/// give 200, and a top above the page top gives a negative Y.
	/// </summary>
	private RectangleF Offset(RectangleF rect, int offset)
	{
		float y = rect.Y - (float)offset;
		return new RectangleF(rect.X, y, rect.Width, rect.Height);
	}

	/// <summary>
	/// Metric and state calls need some graphics even before anything is drawn, so an empty
	/// document gets its first page here.
	/// </summary>
	private IGraphicsContext GetFirstGraphics()
	{
		if (GetDocument().GetPageTree().Count == 0)
		{
			GetDocument().AddPage();
		}
		return GetDocument().GetPageTree()[0].GetGraphics();
	}

	/// <summary>
	/// Routes a rectangle by its top edge; the shape methods that route by Bottom call the float
	/// overload directly.
	/// </summary>
	private IGraphicsContext GetGraphicsFor(RectangleF rect, out int offset)
	{
		return this.GetGraphicsFor(rect.Y, out offset);
	}

	/// <summary>
	/// Finds the page containing canvas coordinate y and sets offset to that page's top, adding
	/// pages at the end if y lies past them. Pages may differ in height, because the heights are
	/// added up one page at a time.
	/// </summary>
	private IGraphicsContext GetGraphicsFor(float y, out int offset)
	{
		float total = 0f;
		IGraphicsContext graphics = null;
		float pageTop = 0f;
		IItemCollection pages = GetDocument().GetPageTree();
		int index = 0;
		int count = pages.Count;
		// Walks the pages in order while total holds the bottom of the pages seen so far and
		// pageTop the top of the current one.
		while (index < count)
		{
			PdfPage2 page = pages[index];
			// On the first page this catches any y within its height, so y 500 on 800-unit pages
			// stops at page one with offset 0.
			if (y <= page.GetHeight())
			{
				graphics = page.GetGraphics();
				break;
			}
			// After adding this page's height, total is the canvas Y of its bottom edge. y 1000
			// with 800-unit pages gives 1600 on the second pass and stops there with pageTop 800.
			total += page.GetHeight();
			if (total > y)
			{
				graphics = page.GetGraphics();
				break;
			}
			// Moves the top on to the next page before looking at it.
			pageTop = total;
			index++;
		}
		// Reached only when y lies beyond every existing page.
		if (graphics == null)
		{
			// Without pending changes the document may not be extended, so the call fails with an
			// exception instead of adding pages.
			if (!HasChanges())
			{
				throw new Exception(StringResolver.Decode(-75895851));
			}
			// Adds pages until their summed height reaches y. Two 800-unit pages and y 2000 add
			// one page, so pageTop ends at 1600 and total at 2400.
			while (total < y)
			{
				pageTop = total;
				total += GetDocument().AddPage().GetHeight();
			}
			// After pages were added, the target is always the newest page.
			graphics = GetDocument().GetLastPage().GetGraphics();
		}
		// Rounds the page top up to a whole number, so a page height of 841.5 gives an offset of
		// 842 for the next page.
		offset = (int)Math.Ceiling(pageTop);
		return graphics;
	}

	/// <summary>
	/// A null array throws with the shared message and an empty one with a different resolved
	/// message, so routing never runs without a position.
	/// </summary>
	private float MaxY(PointF[] points)
	{
		if (points == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (points.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75891585));
		}
		float max = points[0].Y;
		int i = 1;
		int count = points.Length;
		while (i < count)
		{
			max = Math.Max(max, points[i].Y);
			i++;
		}
		return max;
	}

	/// <summary>
	/// Looks only at each segment's third point when finding the lowest Y; the first and second
	/// points are not considered.
	/// </summary>
	private float MaxY(PathSegment2[] segments)
	{
		if (segments == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (segments.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75891585));
		}
		float max = segments[0].ThirdPoint().Y;
		int i = 1;
		int count = segments.Length;
		while (i < count)
		{
			max = Math.Max(max, segments[i].ThirdPoint().Y);
			i++;
		}
		return max;
	}

	/// <summary>
	/// Lines are routed by whichever end point lies lower on the canvas.
	/// </summary>
	private float MaxY(PointF first, PointF second)
	{
		return (float)Math.Max(first.Y, second.Y);
	}

	/// <summary>
	/// Joins the two pair-wise maxima to give the lowest of four points for DrawCurve.
	/// </summary>
	private float MaxY(PointF p1, PointF p2, PointF p3, PointF p4)
	{
		return (float)Math.Max(this.MaxY(p1, p2), this.MaxY(p3, p4));
	}

	/// <summary>
	/// Adds a handler without a lock: it combines onto the current delegate and swaps only if no
	/// other thread changed the field in the meantime. If one did, CompareExchange returns the
	/// newer value and the loop tries again.
	/// </summary>
	public void SetPaintOptions(InvalidatedHandler handler)
	{
		InvalidatedHandler current = paintHandlers;
		InvalidatedHandler expected;
		do
		{
			expected = current;
			InvalidatedHandler value = (InvalidatedHandler)Delegate.Combine(expected, handler);
			current = Interlocked.CompareExchange(ref paintHandlers, value, expected);
		}
		while (current != expected);
	}

	/// <summary>
	/// The removing counterpart of SetPaintOptions on the same field. It uses the same retry loop,
	/// so concurrent adds and removes are not lost.
	/// </summary>
	public void SetFillOptions(InvalidatedHandler handler)
	{
		InvalidatedHandler current = paintHandlers;
		InvalidatedHandler expected;
		do
		{
			expected = current;
			InvalidatedHandler value = (InvalidatedHandler)Delegate.Remove(expected, handler);
			current = Interlocked.CompareExchange(ref paintHandlers, value, expected);
		}
		while (current != expected);
	}

	/// <summary>
	/// Same lock-free combine loop as SetPaintOptions, applied to renderHandlers.
	/// </summary>
	public void SetRenderOptions(RenderedHandler handler)
	{
		RenderedHandler current = renderHandlers;
		RenderedHandler expected;
		do
		{
			expected = current;
			RenderedHandler value = (RenderedHandler)Delegate.Combine(expected, handler);
			current = Interlocked.CompareExchange(ref renderHandlers, value, expected);
		}
		while (current != expected);
	}

	/// <summary>
	/// Removes a handler from renderHandlers with the same compare-and-swap retry loop.
	/// </summary>
	public void SetFillRenderOptions(RenderedHandler handler)
	{
		RenderedHandler current = renderHandlers;
		RenderedHandler expected;
		do
		{
			expected = current;
			RenderedHandler value = (RenderedHandler)Delegate.Remove(expected, handler);
			current = Interlocked.CompareExchange(ref renderHandlers, value, expected);
		}
		while (current != expected);
	}
}
