/*
 * Turns drawing calls into page drawing commands. Numbers are formatted with an invariant culture
 * and joined with decoded separator and operator tokens, which are either written directly or
 * appended to the StringBuilder returned by Buffer(). Callers' coordinates are mapped to page
 * space by the TransformToPagePoint family of methods, which branch on whether GetPen() reports
 * FillStyle.Standard. Shape and image output follows a fixed order: set up the clip, write the
 * colours and path, end the clip, then Emit(). Text that overflows a frame is pushed on from
 * container to container while the context's render mode is set to Cropping for a while.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;

internal sealed partial class DocumentLayout : IGraphicsContext, ITextRenderer2
{
	/// <summary>
	/// Writes both numbers unchanged, each followed by a separator token, then an operator token
	/// and a closing token, so callers must pass values already in page space. WriteLineTo has the
	/// same shape and differs only in its operator token.
	/// </summary>
	private void WriteCoordinates(float a, float c)
	{
		WriteRaw(DrawingHelpers.FloatToInvariantString(a));
		WriteRaw(StringResolver.Decode(-75665965));
		WriteRaw(DrawingHelpers.FloatToInvariantString(c));
		WriteRaw(StringResolver.Decode(-75665965));
		WriteRaw(StringResolver.Decode(-75685075));
		WriteRaw(StringResolver.Decode(-75751888));
	}
	private void WriteEndPath2()
	{
		WriteRaw(StringResolver.Decode(-75895557));
	}
	/// <summary>
	/// Writes a token wrapped around abcs() only when abct() is true on the pen's abcp(); a null
	/// context writes nothing. The cast result is used directly, so callers pass a DefaultPen or
	/// null.
	/// </summary>
	private void WriteAncestorNames(RenderContext2 a)
	{
		DefaultPen c = null;
		if(a != null)
		{
			c = a as DefaultPen;
			DefaultPen.FontSpec e = c.abcp();
			if(e.abct())
			{
				WriteRaw(StringResolver.Decode(-75671065) + c.abcp().abcs() + StringResolver.Decode(-75895562));
			}
		}
	}
	/// <summary>
	/// Uses the same abct() test as WriteAncestorNames but writes through WriteStyled instead of
	/// WriteRaw.
	/// </summary>
	private void WriteVisibilityMarker(RenderContext2 a)
	{
		if(a != null)
		{
			if((a as DefaultPen).abcp().abct())
			{
				WriteStyled(StringResolver.Decode(-75895677));
			}
		}
	}
	private void WriteBreakOperator()
	{
		WriteStyled(StringResolver.Decode(-75895649));
	}
	//tekst
	private void DrawTextRun(string a, RenderContext2 c, bool e, bool i, bool p, bool s, float x, float y, float @as)
	{
		// A null string throws, while an empty one returns before any colour, transform or text is
		// written.
		if(a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if(a == string.Empty)
		{
			return;
		}
		// When p is set, ApplyTranslation runs with the fixed offsets 0 and -11 together with y
		// and @as, before any colour state is written.
		if(p)
		{
			ApplyTranslation(0f, -11f, y, @as);
		}
		if(c != null)
		{
			// The colour goes through WriteCellValue only when __n3dc6a7ef99a24b192b9c8623()
			// returns null.
			if(c.__n3dc6a7ef99a24b192b9c8623() == null)
			{
				WriteCellValue(c, c.__n5a2a76499e2fb544616a1fe2());
			}
			WriteBorderOperators(c);
			// With s set, the run uses PaintStyle.FillStroke, the same colour is written again in
			// its styled form, and x / 29 is written as a miter operand, so x = 58 gives 2.
			if(s)
			{
				WriteIntegerOperand(PaintStyle.FillStroke);
				WriteCellContent(c, c.__n5a2a76499e2fb544616a1fe2());
			}
		}
		if(s)
		{
			WriteMiterOperand(x / 29f);
		}
		TextString by = new TextString(a);
		by.xot(e);
		by.xor((i ? TextString.TextEncoding.UTF16 : TextString.TextEncoding.Utf8));
		by.xor(false);
		Format(by);
		// Three decoded tokens follow the formatted string to close the text command.
		WriteStyled(StringResolver.Decode(-75665965));
		WriteStyled(StringResolver.Decode(-75525342));
		WriteStyled(StringResolver.Decode(-75751888));
	}
	private void DrawElement(Font2 a)
	{
		if(a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// All argument checks take place in WriteElementContent; this method only adds the closing
		// token to the shared buffer.
		WriteElementContent(a, Buffer());
		AppendSegment(StringResolver.Decode(-75751888), Buffer());
	}
	internal void WriteElementContent(Font2 a, StringBuilder c)
	{
		if(a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if(c == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// The font must be a TextMetricsProxy whose GetSource() is a FontBase, or an exception is
		// thrown before anything is appended.
		TextMetricsProxy e = (a as TextMetricsProxy);
		if(e == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		FontBase i = e.GetSource() as FontBase;
		if(i == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// The font is marked as embedded and the proxy is passed to peb on the current frame's
		// margins before its name is written.
		i.SetEmbedded(true);
		currentFrame.GetMargins().peb(e);
		// Appends the font name, a separator, the value of __nc66bbf7dcb8ded3cb5462d62(), another
		// separator and an operator token.
		AppendSegment(i.GetFontName().ToString(), c);
		AppendSegment(StringResolver.Decode(-75665965), c);
		AppendSegment(DrawingHelpers.FloatToInvariantString(a.__nc66bbf7dcb8ded3cb5462d62()), c);
		AppendSegment(StringResolver.Decode(-75665965), c);
		AppendSegment(StringResolver.Decode(-75525749), c);
	}
	private void DrawAtPosition(float a, float c, RenderContext2 e)
	{
		WritePointPair(a, c);
	}
	private void WriteTransformIfNeeded(RenderContext2 a)
	{
		if(a != null)
		{
			// Writes the pen's abco() transform only when it is not the identity; WriteTransform
			// tests the identity again after any flip.
			Transform2D c = (a as DefaultPen).abco();
			if(c.Matrix().IsIdentity == false)
			{
				WriteMatrix(c);
			}
		}
	}
	protected internal void WriteMatrix(Transform2D a)
	{
		if(a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// In Standard mode the matrix is flipped before it is written.
		bool c = GetPen() == FillStyle.Standard;
		WriteTransform(a, c);
	}
	protected internal void WriteTransform(Transform2D a, bool c)
	{
		if(a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if(c)
		{
			a = FlipMatrixVertically(a);
		}
		if(a.Matrix().IsIdentity == false)
		{
			WriteNameOperator(a);
		}
	}
	private Transform2D FlipMatrixVertically(Transform2D a)
	{
		if(a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// In modes other than Standard, a is returned itself. In Standard mode the clone is
		// conjugated with a y-flip about ViewHeight() shifted by the margins, i.e. flip × M ×
		// flip⁻¹, so the same transform applies in flipped space and a stays unchanged.
		Transform2D c = a;
		if(GetPen() == FillStyle.Standard)
		{
			c = new Transform2D();
			float e = ViewHeight();
			Matrix i = new Matrix(1f, 0f, 0f, -1f, 0f, e);
			Matrix p = a.Matrix().Clone();
			i.Translate(-LeftMargin(), TopMargin());
			p.Multiply(i, MatrixOrder.Prepend);
			i.Invert();
			p.Multiply(i, MatrixOrder.Append);
			c.Matrix(p);
		}
		return c;
	}
	internal Transform2D CreateRotationMatrix(float a, float c, RenderContext2 e)
	{
		// Translates to InvertPoint(a, c) and rotates when __n83797ed7413dc30c02d10544() is
		// non-zero. It then adds a correction by the gap between the page point and that
		// translation. In Standard mode with LeftMargin 10, TopMargin 20, ViewHeight 800 and point
		// (50,100), InvertPoint gives (40,680), mapping it back gives (50,100), and the correction
		// is (10,-580).
		Transform2D i = new Transform2D();
		PointF p = InvertPoint(a, c);
		i.Translate(p.X, p.Y);
		if(e != null)
		{
			if(e.__n83797ed7413dc30c02d10544() != 0f)
			{
				i.Rotate(e.__n83797ed7413dc30c02d10544());
			}
		}
		p = TransformToPagePoint(i.Matrix().Elements[4], i.Matrix().Elements[5]);
		Transform2D s = new Transform2D();
		s.Translate(p.X - i.Matrix().Elements[4], p.Y - i.Matrix().Elements[5]);
		s.Combine(i);
		return s;
	}
	private void WritePoint(PointF a)
	{
		WriteLineTo(a.X, a.Y);
	}
	private void WriteLineTo(float a, float c)
	{
		WriteRaw(DrawingHelpers.FloatToInvariantString(a));
		WriteRaw(StringResolver.Decode(-75665965));
		WriteRaw(DrawingHelpers.FloatToInvariantString(c));
		WriteRaw(StringResolver.Decode(-75665965));
		WriteRaw(StringResolver.Decode(-75685688));
		WriteRaw(StringResolver.Decode(-75751888));
	}
	/// <summary>
	/// In Standard mode these three helpers compare and offset as written. In other modes the
	/// comparison is reversed, subtraction becomes addition, and AddLength returns a unchanged.
	/// </summary>
	private bool IsAtOrAbove(float a, float c)
	{
		if(GetPen() == FillStyle.Standard)
		{
			return a >= c;
		}
		else
		{
			return c >= a;
		}
	}
	private float SubtractLength(float a, float c)
	{
		if(GetPen() == FillStyle.Standard)
		{
			return a - c;
		}
		else
		{
			return a + c;
		}
	}
	private float AddLength(float a, float c)
	{
		if(GetPen() == FillStyle.Standard)
		{
			return a + c;
		}
		else
		{
			return a;
		}
	}
	protected internal PointF TransformToPagePoint(float a, float c)
	{
		if(GetPen() == FillStyle.Standard)
		{
			// In Standard mode y is measured down from the top: with ViewHeight 842, TopMargin 36
			// and y 100, the result is 706. Other modes add RightMargin to y instead.
			return new PointF(a + LeftMargin(), ViewHeight() - c - TopMargin());
		}
		else
		{
			return new PointF(a + LeftMargin(), c + RightMargin());
		}
	}
	protected internal Point ToDevicePoint(int a, int c)
	{
		// Point.Ceiling rounds both coordinates up, so 10.2 becomes 11.
		return Point.Ceiling(TransformToPagePoint(a, c));
	}
	private PointF TransformPoint(PointF a)
	{
		return TransformToPagePoint(a.X, a.Y);
	}
	private Point TransformDevicePoint(Point a)
	{
		return ToDevicePoint(a.X, a.Y);
	}
	private RectangleF TransformRectangle(RectangleF a)
	{
		if(GetPen() == FillStyle.Standard)
		{
			// The Height is also subtracted so that the result's Y is the lower edge after
			// flipping: Y 100 and Height 50 with ViewHeight 842 and TopMargin 36 give 656.
			return new RectangleF(a.X + LeftMargin(), ViewHeight() - a.Y - TopMargin() - a.Height, a.Width, a.Height);
		}
		else
		{
			return new RectangleF(a.X + LeftMargin(), a.Y + RightMargin(), a.Width, a.Height);
		}
	}
	private PointF InvertPoint(float a, float c)
	{
		// Exactly undoes TransformToPagePoint. The Standard y formula is its own inverse, and the
		// margins are subtracted rather than added.
		if(GetPen() == FillStyle.Standard)
		{
			return new PointF(a - LeftMargin(), ViewHeight() - c - TopMargin());
		}
		else
		{
			return new PointF(a - LeftMargin(), c - RightMargin());
		}
	}
	private float ComputeSkewOffset(float a, float c, bool e)
	{
		// e picks the sign of the offset: a 10 and c 3 give 13.99 or 6.01.
		if(e)
		{
			return a + c * 1.33f;
		}
		else
		{
			return a - c * 1.33f;
		}
	}
	private void WriteCellBounds(RenderContext2 a)
	{
		// The context's two colours go to PaintWithClip; a null context passes empty colours.
		if(a != null)
		{
			PaintWithClip(a.__n5a2a76499e2fb544616a1fe2(), a.__n3e4c46d6043020ad638192c5(), a);
		}
		else
		{
			PaintWithClip(ColorValue.GetEmpty(), ColorValue.GetEmpty(), a);
		}
	}
	private void WriteCellBoundsPath(RenderContext2 a)
	{
		// Like WriteCellBounds, but through PaintWithoutClip.
		if(a != null)
		{
			PaintWithoutClip(a.__n5a2a76499e2fb544616a1fe2(), a.__n3e4c46d6043020ad638192c5(), a);
		}
		else
		{
			PaintWithoutClip(ColorValue.GetEmpty(), ColorValue.GetEmpty(), a);
		}
	}
	private void DrawCellBox(RenderContext2 a, bool c)
	{
		if(a != null)
		{
			PaintWithClip(a.__n5a2a76499e2fb544616a1fe2(), a.__n3e4c46d6043020ad638192c5(), a);
		}
		else
		{
			PaintWithClip(ColorValue.GetEmpty(), ColorValue.GetEmpty(), a);
		}
	}
	private void DrawCellBoxClipped(RenderContext2 a, bool c)
	{
		if(a != null)
		{
			// When c is set, the clip is also ended here, but only for a non-null context.
			PaintWithoutClip(a.__n5a2a76499e2fb544616a1fe2(), a.__n3e4c46d6043020ad638192c5(), a);
			if(c)
			{
				EndClipIfNeeded(a);
			}
		}
		else
		{
			PaintWithoutClip(ColorValue.GetEmpty(), ColorValue.GetEmpty(), a);
		}
	}
	private void DrawQuad(PointF a, PointF c, PointF e, PointF i, RenderContext2 p)
	{
		// The first point goes out as a line-to, and the other three follow as the six operands of
		// one command.
		DrawQuadrilateral(a.X, a.Y, c.X, c.Y, e.X, e.Y, i.X, i.Y, p);
	}
	private void DrawQuadrilateral(float a, float c, float e, float i, float p, float s, float x, float y, RenderContext2 @as)
	{
		WriteLineTo(a, c);
		if(@as != null)
		{
			WriteNameToken(@as.__n13a5acc698b25e41937d9dc3());
		}
		WriteSixOperands(e, i, p, s, x, y);
		Emit();
	}
	private void DrawBezier(float a, float c, float e, float i, float p, float s, RenderContext2 x)
	{
		if(x != null)
		{
			WriteNameToken(x.__n13a5acc698b25e41937d9dc3());
		}
		WriteSixOperands(a, c, e, i, p, s);
		Emit();
	}
	private ArrayList BuildArcBeziers(float a, float c, float e, float i, float p, float s)
	{
		ArrayList lb = new ArrayList();
		// After these swaps a <= e and c >= i, so @as is never negative and by is never positive.
		if(a > e)
		{
			float t = a;
			a = e;
			e = t;
		}
		if(i > c)
		{
			float t = c;
			c = i;
			i = t;
		}
		int n;
		float step;
		// Sweeps of up to 90 degrees make one segment; larger ones are split evenly, so s = 270
		// gives 3 steps of 90 and s = 100 gives 2 steps of 50.
		if(Math.Abs(s) <= 90f)
		{
			n = 1;
			step = s;
		}
		else
		{
			n = (int)Math.Ceiling(Math.Abs(s) / 90f);
			step = s / n;
		}
		float x = (a + e) / 2f;
		float y = (c + i) / 2f;
		float @as = (e - a) / 2f;
		float by = (i - c) / 2f;
		// ct is half the step in radians, and cx is 4/3·(1−cos ct)/sin ct, the control point
		// length for a unit arc, about 0.5523 for 90 degrees.
		float ct = (float)(step * 0.008726646f);
		float cx = (float)Math.Abs(1.3333333730697632d * (1d - Math.Cos(ct)) / Math.Sin(ct));
		for(int id = 0;id < n;id++)
		{
			float on = (float)((p + id * step) * 0.017453292f);
			float tx = (float)((p + (id + 1) * step) * 0.017453292f);
			float cy = (float)Math.Sin(on);
			float @do = (float)Math.Sin(tx);
			float du = (float)Math.Cos(on);
			float dv = (float)Math.Cos(tx);
			float[] @is;
			// Each entry holds eight floats: start point, two control points, end point. The sign
			// of step sets which way the control points lean.
			if(step > 0f)
			{
				@is = new float[]
				{
					x + @as * du,
					y - by * cy,
					x + @as * (du - cx * cy),
					y - by * (cy + cx * du),
					x + @as * (dv + cx * @do),
					y - by * (@do - cx * dv),
					x + @as * dv,
					y - by * @do
				};
			}
			else
			{
				@is = new float[]
				{
					x + @as * du,
					y - by * cy,
					x + @as * (du + cx * cy),
					y - by * (cy - cx * du),
					x + @as * (dv - cx * @do),
					y - by * (@do + cx * dv),
					x + @as * dv,
					y - by * @do
				};
			}
			lb.Add(@is);
		}
		return lb;
	}
	private RectangleF ClampRectangle(RectangleF a)
	{
		RectangleF c = RectangleF.Empty;
		// The clip bounds stand in for a only when a clip is set and a is empty.
		if((GetClipBounds() != c) && (a == c))
		{
			return GetClipBounds();
		}
		else
		{
			return a;
		}
	}
	private bool HasVisibleArea(RectangleF a)
	{
		RectangleF c = RectangleF.Empty;
		return (GetClipBounds() != c) || (a != c);
	}
	private bool ContainsOrHasElement(RectangleF a, RenderContext2 c)
	{
		RectangleF rectangleF = a;
		// Reports true when either rectangle is non-empty or a context is given.
		if(HasVisibleArea(rectangleF))
		{
			return true;
		}
		else if(c != null)
		{
			return true;
		}
		return false;
	}
	private float OffsetFromTop(float a)
	{
		// TopMargin is subtracted only when HasTarget() is true.
		if(HasTarget())
		{
			return a - TopMargin();
		}
		else
		{
			return a;
		}
	}
	private float MeasureTextWidth(string a, float c, Font2 e, RenderContext2 i)
	{
		if(a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Starts from the width c and adds spacing per character gap, then per space, then scales
		// by __n14646d192dd1d8889ca3fe3c()/100. For "a b c" with width 30 and converted values 1
		// and 2, an EmbeddedFont gives 30+2+4 = 36, since spaces are left out of the gaps, and
		// other fonts give 38.
		float p = c;
		if(i != null)
		{
			if(i.__n778296ee67d670af143554b7() != 0f)
			{
				int s = 0;
				if(i.__nae35f01998b58b8ea4c4eaac() != 0f)
				{
					s = CountCharOccurrences(a, ' ');
				}
				// For an EmbeddedFont a negative gap total is dropped; the other branch adds it
				// without that check.
				if((e as TextMetricsProxy).GetDrawingSource() is EmbeddedFont)
				{
					float x = (a.Length - 1 - s) * ConvertToPoints(i.__n778296ee67d670af143554b7());
					if(x > 0f)
					{
						p += x;
					}
				}
				else
				{
					p += (a.Length - 1) * ConvertToPoints(i.__n778296ee67d670af143554b7());
				}
			}
			if(i.__nae35f01998b58b8ea4c4eaac() != 0f)
			{
				int y = CountCharOccurrences(a, ' ');
				p += y * ConvertToPoints(i.__nae35f01998b58b8ea4c4eaac());
			}
			if(i.__n14646d192dd1d8889ca3fe3c() != DefaultPen.abcj())
			{
				p *= i.__n14646d192dd1d8889ca3fe3c() / 100f;
			}
		}
		return (float)Math.Round(p, 3);
	}
	/// <summary>
	/// zlicza ile jest znakow w tekcie
	/// </summary>
	/// <param name="c">znak jaki trzeba zlicyc</param>
	/// <returns>zlicza ile jest znakow w tekstcie</returns>
	private int CountCharOccurrences(string a, char c)
	{
		// Each match moves the search one past it, so neighbouring characters count separately; an
		// empty string gives 0.
		if(a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int e = 0;
		int i = 0;
		do
		{
			i = a.IndexOf(c, i);
			if(i == -1)
			{
				break;
			}
			e++;
			i++;
		} while(i != a.Length);
		return e;
	}
	private float ComputeRemainingHeight(ILayoutMetrics a)
	{
		// Both read currentFrame's offsets, not the argument: this one is ViewWidth() less the
		// width factor and left offset, the next ViewHeight() less __na17f264243b6f8becd0de420()
		// and the top offset.
		return ViewWidth() - (currentFrame.GetWidthFactor() + currentFrame.GetLeftOffset());
	}
	private float ComputeRemainingWidth(ILayoutMetrics a)
	{
		return ViewHeight() - (currentFrame.__na17f264243b6f8becd0de420() + currentFrame.GetTopOffset());
	}
	private IIdentified CreateFrameHandle(LayoutAdapter a, RectangleF c)
	{
		LayoutAdapter e = a;
		if(e == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Registers c as a canvas with aswd and copies the adapter's Spacing() onto the handle; a
		// null adapter throws first.
		IIdentified i = aswd.AddCanvas(c);
		i.__n5a546ea18de6956ed3ead0b8(a.Spacing());
		return i;
	}
	private PointF PositionLineInFrame(PointF a, RectangleF c, LayoutAdapter e)
	{
		// Finds the offset within the current line block: ViewHeight 800, RightMargin 0, c.Y 100
		// and line height 300 give 700, then 2 whole lines, then 100, less Position().Y.
		float s = ViewHeight() - RightMargin();
		PointF x = c.Location;
		float y = s - x.Y;
		SizeF @as = e.Dimensions();
		int by = (int)(y / @as.Height);
		float ct = ViewHeight() - RightMargin();
		x = c.Location;
		float cx = ct - x.Y;
		SizeF cy = e.Dimensions();
		float @do = cx - by * cy.Height;
		float du = @do;
		x = e.Position();
		float p = du - x.Y;
		a.Y = p;
		float dv = a.X;
		x = e.Position();
		a.X = dv - x.X + LeftMargin();
		return a;
	}
	internal void WritePathPoints(PointF[] a, PathPointType[] c, RenderContext2 e, RectangleF i, RectangleF p)
	{
		if(a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if(c == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Points and types must pair one to one, or an exception is thrown.
		if(a.Length != c.Length)
		{
			throw new Exception(StringResolver.Decode(-75906980));
		}
		// The clip is set up first and ended last, so clip state stays balanced around the path
		// and fill.
		ClipToRectangle(e, p);
		DrawBoxEdges(e, p);
		PaintImage(e, i);
		WriteCellBounds(e);
		AppendPath(a, c);
		WriteCellBoundsPath(e);
		EndClipIfNeeded(e);
		Emit();
	}
	internal void WriteCellContent(RenderContext2 a, ColorValue c)
	{
		WriteCellStyled(a, c, Buffer());
	}
	internal void WriteCellValue(RenderContext2 a, ColorValue c)
	{
		WriteCellPlain(a, c, Buffer());
	}
	internal void WriteCellStyled(RenderContext2 a, ColorValue c, StringBuilder e)
	{
		if(e == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// An empty colour or a null context writes nothing. Otherwise the context's colour mode is
		// first set to CMYK under Pdf_X_1a, or to the renderer's mode unless it is None; this
		// changes the context for later calls.
		if(a != null && c.IsEmpty() == false)
		{
			if(aswd.GetConformanceLevel() == PdfConformance2.Pdf_X_1a)
			{
				a.__n8d1df3847bd84dd5784ded8e(ColorMode2.CMYK);
			}
			else if(aswd.GetRenderer() != ColorMode2.None)
			{
				a.__n8d1df3847bd84dd5784ded8e(aswd.GetRenderer());
			}
			string i = c.ToColorString(a.__n012b2b4439b036b8f083744c(), true);
			AppendSegment(i, e);
			AppendSegment(StringResolver.Decode(-75751888), e);
		}
	}
	internal void WriteCellPlain(RenderContext2 a, ColorValue c, StringBuilder e)
	{
		if(e == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Same mode rule as WriteCellStyled, but the colour is appended in its plain form.
		if(a != null && c.IsEmpty() == false)
		{
			if(aswd.GetConformanceLevel() == PdfConformance2.Pdf_X_1a)
			{
				a.__n8d1df3847bd84dd5784ded8e(ColorMode2.CMYK);
			}
			else if(aswd.GetRenderer() != ColorMode2.None)
			{
				a.__n8d1df3847bd84dd5784ded8e(aswd.GetRenderer());
			}
			c.AppendTo(e, a.__n012b2b4439b036b8f083744c(), false);
			AppendSegment(StringResolver.Decode(-75751888), e);
		}
	}
	private void WriteImageAt(PointF a, SizeF c, ContentBlock e, RenderContext2 i, RectangleF p)
	{
		if(e == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		DrawingElement s = e as DrawingElement;
		currentFrame.GetMargins().peb(s);
		if(aswd != null)
		{
			// The block is written only when file embedding is on, asvy is 0, the element has
			// asdf() and asde(), and the current frame is a DocumentPage.
			if(aswd.GetEmbedsFiles() && asvy == 0 && s != null && s.asdf() != null && s.asde() != null)
			{
				DocumentPage x = currentFrame as DocumentPage;
				if(x != null)
				{
					aswd.WriteBlock(x, s);
				}
			}
		}
		if(aswd != null)
		{
			// Under Pdf_A_3a or Pdf_A_1b, elements with asde() are also tracked with aswd.
			if(aswd.GetConformanceLevel() == PdfConformance2.Pdf_A_3a || aswd.GetConformanceLevel() == PdfConformance2.Pdf_A_1b)
			{
				if(s != null && s.asde() != null)
				{
					aswd.TrackAnnotation(s);
				}
			}
		}
		RoundSize(e.__nd39bd7683cd565e477c20a93());
		a = RoundPoint(a);
		c = RoundSize(c);
		// After mapping, Y is lowered by the height so the image sits below the flipped top edge.
		a = TransformPoint(a);
		a.Y -= c.Height;
		i = i != null ? i : GetTransform();
		ClipToRectangle(i, p);
		Transform2D y = new Transform2D();
		y.Translate(a.X, a.Y);
		// The scale is the target size over the natural size: natural 200x100 drawn at 100x100
		// gives 0.5 and 1.
		float @as = c.Width / e.__nd39bd7683cd565e477c20a93().Width;
		float by = c.Height / e.__nd39bd7683cd565e477c20a93().Height;
		y.Scale(@as, by);
		WriteNameOperator(y);
		if(s != null)
		{
			WriteEntryInfo(s.asdh());
		}
		EndClipIfNeeded(i);
		Emit();
	}
	private float GetOpacityScale(RenderContext2 a)
	{
		// Returns abcj() unless the context's value differs from it, in which case the value is
		// divided by 100, so 80 gives 0.8.
		float c = DefaultPen.abcj();
		if(a != null)
		{
			if(a.__n14646d192dd1d8889ca3fe3c() != DefaultPen.abcj())
			{
				c = a.__n14646d192dd1d8889ca3fe3c() / 100f;
			}
		}
		return c;
	}
	protected bool FlowTextIntoRectangle(RectangleF a, string c, Font2 e, RenderContext2 i, RectangleF p)
	{
		if(e == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if(c == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// A null font or text throws, while a null context or empty text returns false without
		// drawing.
		if(i == null || c == string.Empty)
		{
			return false;
		}
		bool s = false;
		// The result is true whenever the rectangle goes past the limit outside cropping mode,
		// even if no flowing happens.
		if(IsCropping(i) == false)
		{
			bool x = IsRectBeyondLimit(a);
			if(IsFullBreak(i) || IsMultiLineBreak(i))
			{
				if(x)
				{
					ILayoutMetrics y = null;
					float @as = a.Height;
					// A full break starts at the root container with Y 0 and a whole frame height;
					// otherwise flowing starts in the current frame with GetScaleFactor(a.Y).
					if(IsFullBreak(i))
					{
						y = GetRootContainer();
						a.Y = 0f;
						a.Height = ComputeRemainingWidth(y);
					}
					else
					{
						y = currentFrame;
						a.Height = GetScaleFactor(a.Y);
					}
					RenderMode by = i.__na9dc674079b1552d7c9104c5();
					// Setting Cropping makes the nested calls skip this branch, which runs only
					// when IsCropping is false; the old mode is restored after the loop.
					i.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
					do
					{
						// @as tracks the height still owed. Each pass renders what fits, then
						// moves to the parent container with the leftover text, trimmed and
						// measured again, until no text and no height remain.
						@as -= a.Height;
						c = ((ITextRenderer2)y.GetRenderer()).MeasureTextInRect(a, c, e, i, p);
						if(c.Length != 0 || @as > 0f)
						{
							y = GetParentContainer(y);
							a.Y = 0f;
							c = c.TrimStart(StringResolver.Decode(-75665965).ToCharArray());
							SizeF ct = MeasureStringScaled(c, e, a.Width, i);
							@as = Math.Max(@as, ct.Height);
							a.Height = Math.Min(@as, ComputeRemainingWidth(y));
						}
					}
					while(c.Length != 0 || @as > 0f);
					s = true;
					i.__n8d1df3847bd84dd5784ded8e(by);
				}
			}
			else if(x)
			{
				s = true;
			}
		}
		return s;
	}
	protected bool DrawTextAtPoint2(PointF a, string c, Font2 e, RenderContext2 i, RectangleF p)
	{
		if(e == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if(i == null)
		{
			return false;
		}
		bool s = false;
		// Only full break mode moves text. The point is brought to the top with ZeroPointTop and
		// drawn once on the root container's renderer in cropping mode, with the old mode restored
		// after.
		if(!IsCropping(i))
		{
			bool x = IsSizeBeyondLimit(a, MeasureStringAs(c, e));
			if(IsFullBreak(i))
			{
				if(x)
				{
					ILayoutMetrics y = GetRootContainer();
					RenderMode @as = i.__na9dc674079b1552d7c9104c5();
					i.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
					a = ZeroPointTop(a);
					((ITextRenderer2)y.GetRenderer()).DrawTextAtPoint(a, c, e, i, p);
					s = true;
					i.__n8d1df3847bd84dd5784ded8e(@as);
				}
			}
			else if(x)
			{
				s = true;
			}
		}
		return s;
	}
}
