/*
 * Builds and paints the border appearance of a form widget. Draw decides whether to rebuild it.
 * For dirty widgets, CreateAppearance reads the border through GetBorder, adjusts the box in
 * AdjustBorderRect and strokes either a pattern rectangle or, for NoZoom with a positive RD, a
 * rounded outline through the edge midpoints. LoadBorder collapses the BS dash array but first
 * keeps the original in dashArray, and dashCaptured, which is cleared at the end of each Draw,
 * stops later GetBorder calls in the same pass from overwriting that copy.
 */
using System;
using System.Drawing;

#pragma warning disable 1591 // disable warning for missing XML code comments

internal sealed class WidgetBorder : Annotation3
{
	private DocumentWriter2 writer;

	/// <summary>
	/// This is the uncollapsed D pattern, and AdjustBorderRect builds the pen's dashes from it.
	/// </summary>
	private ObjectArray2 dashArray;

	private AnnotationBorder border = new AnnotationBorder();

	private bool dashCaptured;

	internal WidgetBorder(PropertyBag3 pdOb, DocumentWriter2 crossDoc, RectangleF rect, string annName)
		: base(pdOb, crossDoc)
	{
		if (annName == null)
		{
			throw new ArgumentNullException("name");
		}
		rqx(pdOb);
		writer = crossDoc;
		__n7baff8b3f8efde746a3d1825(annName);
	}

	public AnnotationBorder GetBorder()
	{
		// Each call reloads the border from the BS dictionary, which also collapses its dash
		// array, and then writes the result back under BS.
		border = LoadBorder();
		GetProperties().SetWrapped("BS", border);
		return border;
	}

	public void SetBorder(AnnotationBorder style)
	{
		border = style;
		GetProperties().SetWrapped("BS", border);
	}

	public SelectionSet GetNormalAppearance()
	{
		// The set is built once and cached in alnf. The off set below is cached the same way in
		// alng, with false for the flag.
		if (this.alnf == null)
		{
			alnf = new SelectionSet(GetOwner(), GetProperties(), true);
		}
		return this.alnf;
	}

	public SelectionSet GetOffAppearance()
	{
		if (alng == null)
		{
			alng = new SelectionSet(GetOwner(), GetProperties(), false);
		}
		return this.alng;
	}

	private AnnotationBorder LoadBorder()
	{
		if (GetProperties().ContainsKey2("BS"))
		{
			// BS is resolved through the writer before its W, S and D entries are read. Without
			// BS, the cached border is returned unchanged.
			var borderStyle = writer.WriteObject(GetProperties().GetValue("BS")) as PropertyBag3;
			if (borderStyle.ContainsKey2("W"))
			{
				border.SetWidth((borderStyle.GetValue("W") as NumericValue).IntValue());
			}
			if (borderStyle.ContainsKey2("S"))
			{
				var styleName = borderStyle.GetValue("S") as PdfName;
				border.SetStyle(ParseBorderStyle(styleName.GetName().ToString()));
			}
			if (borderStyle.ContainsKey2("D"))
			{
				var dashes = borderStyle.GetValue("D") as ObjectArray2;
				if (!dashCaptured && dashArray == null)
				{
					dashArray = dashes.CopyFor(GetResolver()) as ObjectArray2;
					dashCaptured = true;
				}
				// D is cut down to its first length repeated, so [3 2] becomes [3 3] and the dash
				// length becomes 3.
				var num = (dashes[0] as NumericValue).IntValue();
				dashes.Clear();
				dashes.Insert(0, new NumericValue(num));
				dashes.Insert(1, new NumericValue(num));
				border.SetDashLength(num);
			}
		}
		return border;
	}

	private BorderStyle2 ParseBorderStyle(string name)
	{
		// Unknown names such as "X" fall back to Solid.
		var result = BorderStyle2.Solid;
		switch (name)
		{
			case "S":
				result = BorderStyle2.Solid;
				break;
			case "D":
				result = BorderStyle2.Dashed;
				break;
			case "B":
				result = BorderStyle2.Beveled;
				break;
			case "I":
				result = BorderStyle2.Inset;
				break;
			case "U":
				result = BorderStyle2.Underline;
				break;
		}
		return result;
	}

	protected override void Draw()
	{
		// A widget is rebuilt when it is locked, when GetOwner().zfs().rwh() holds, or when it is
		// dirty. The first two cases paint it straight onto the owner page, and a widget that is
		// only dirty stores the new form in Children() and points AP at it.
		ClampToPage();
		if (IsLocked() || GetOwner().zfs().rwh() || IsDirty())
		{
			var drawableArea = CreateAppearance();
			if (IsLocked() || GetOwner().zfs().rwh())
			{
				ApplyAppearance((DocumentCanvas)GetOwner(), drawableArea);
			}
			else if (drawableArea != null)
			{
				Children().alrb(drawableArea);
				GetProperties().SetEntry("AP", new ValueReference(Children()));
			}
		}
		if (IsVisible())
		{
			DrawContent();
		}
		dashCaptured = false;
	}

	private void ApplyAppearance(DocumentCanvas pdPage, PdfPage3 drawableArea)
	{
		// There are four cases, set by whether AP exists and whether a fresh form was passed. A
		// fresh form is drawn whether or not AP exists.
		if (GetProperties().ContainsKey2("AP") && drawableArea == null)
		{
			// An Off entry that is a stream is wrapped and drawn. A missing or non-dictionary Off
			// entry leads to rre(true) and a rebuild. A non-dictionary AP, or an Off dictionary
			// that is not a stream, draws nothing.
			var appearance = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue("AP")) as PropertyBag3;
			if (appearance != null)
			{
				var offState = DocumentWriter2.UnwrapIndirect(appearance.GetValue("Off")) as PropertyBag3;
				if (offState != null)
				{
					var stream = offState as PdfStream2;
					if (stream != null)
					{
						drawableArea = new PdfPage3(stream);
						if (drawableArea != null)
						{
							var showNormalAP = rre(offState);
							DrawSelf(drawableArea, showNormalAP);
						}
					}
				}
				else
				{
					rre(true);
					drawableArea = CreateAppearance();
					if (drawableArea != null)
					{
						var showNormalAP = rre((PropertyBag3)drawableArea.aelt);
						DrawSelf(drawableArea, showNormalAP);
					}
				}
			}
			return;
		}
		if (!GetProperties().ContainsKey2("AP") && drawableArea == null)
		{
			rre(true);
			drawableArea = CreateAppearance();
			if (drawableArea != null)
			{
				var showNormalAP = rre((PropertyBag3)drawableArea.aelt);
				DrawSelf(drawableArea, showNormalAP);
			}
			return;
		}
		if (!GetProperties().ContainsKey2("AP") && drawableArea != null)
		{
			var showNormalAP = rre((PropertyBag3)drawableArea.aelt);
			DrawSelf(drawableArea, showNormalAP);
			return;
		}
		if (GetProperties().ContainsKey2("AP") && drawableArea != null)
		{
			var showNormalAP = rre((PropertyBag3)drawableArea.aelt);
			DrawSelf(drawableArea, showNormalAP);
		}
	}

	private PdfPage3 CreateAppearance()
	{
		if (IsDirty())
		{
			var PdtContentCreator = new RenderState2();
			// A stroke is centred on its path, so this offset is half the border width. With width
			// 2 the box moves in by 1 and shrinks by 2, which keeps the stroke inside.
			var Pdt = (float)GetBorder().GetWidth() / 2f;
			var pdGeneralPath = new Pen2(FillColor(), GetBorder().GetWidth());
			CloneableNode pdColor_ = null;
			var rect = new RectangleF(0f, 0f, __ncce2382315a208291b92788f().Width, __ncce2382315a208291b92788f().Height);
			var drawableArea = new PdfPage3(rect);
			rra((PropertyBag3)drawableArea.aelt);
			if (GetProperties().ContainsKey2("NoZoom"))
			{
				drawableArea.autoStart = false;
			}
			var cdrawableArea = drawableArea.GetOrCreateWriter();
			// A stroke colour whose aivr() is 0 leaves the current colour null, and the pen is set
			// as the layout only when the width is positive.
			if (StrokeColor().aivr() != 0)
			{
				pdColor_ = new ColorStyle(StrokeColor());
			}
			if (GetBorder().GetWidth() > 0f)
			{
				PdtContentCreator.SetLayout(pdGeneralPath);
			}
			var pdColor = new ColorStyle(FillColor());
			PdtContentCreator.SetPrevious(pdColor);
			PdtContentCreator.SetCurrent(pdColor_);
			PdtContentCreator.SetDepth(GetBorder().GetWidth());
			var rectangle = AdjustBorderRect(pdGeneralPath, rect, Pdt);
			// Below full opacity the drawing sits between PushState and PopState, so the
			// WriteFontSize(Opacity()) setting ends with it.
			if (Opacity() < 1f)
			{
				cdrawableArea.PushState();
				cdrawableArea.WriteFontSize(Opacity());
			}
			if (GetProperties().ContainsKey2("NoZoom"))
			{
				DrawNoZoomBorder(rectangle, Pdt, cdrawableArea, PdtContentCreator);
			}
			else
			{
				BorderPainter.DrawPatternRect(cdrawableArea, PdtContentCreator, rectangle.X + Pdt, rectangle.Y, rectangle.Width - (float)GetBorder().GetWidth(), rectangle.Height);
			}
			if (Opacity() < 1f)
			{
				cdrawableArea.PopState();
			}
			return drawableArea;
		}
		return null;
	}

	private void DrawNoZoomBorder(RectangleF drawboxRect, float borderOffset, PageCanvas app, RenderState2 cst)
	{
		var num = 0f;
		// Only the first RD entry is read here. A positive value selects the rounded outline, and
		// anything else draws a plain rectangle with Y and height negated.
		if (GetProperties().ContainsKey2("RD"))
		{
			var rectDifferences = GetProperties().GetEntries()[new PdfName("RD")] as ObjectArray2;
			if (rectDifferences != null)
			{
				num = (rectDifferences.GetChildren()[0] as NumericValue).FloatValue();
			}
		}
		if (num > 0f)
		{
			var rectangle = new RectangleF(drawboxRect.X + borderOffset, -drawboxRect.Y - drawboxRect.Height, drawboxRect.Width - (float)GetBorder().GetWidth(), drawboxRect.Height);
			var list = new System.Collections.Generic.List<PointF>();
			var list2 = new System.Collections.Generic.List<PointF>();
			var list3 = new System.Collections.Generic.List<PointF>();
			var list4 = new System.Collections.Generic.List<PointF>();
			// Entry i of list, list2 and list3 holds a start edge midpoint, a corner control point
			// and the next edge midpoint, so the four triples round the corners in turn, starting
			// with right middle, bottom-right corner, bottom middle.
			list2.Add(new PointF(rectangle.Right, rectangle.Bottom));
			list2.Add(new PointF(rectangle.Left, rectangle.Bottom));
			list2.Add(new PointF(rectangle.Left, rectangle.Top));
			list2.Add(new PointF(rectangle.Right, rectangle.Top));
			list.Add(new PointF(rectangle.Right, rectangle.Top + rectangle.Height / 2f));
			list.Add(new PointF(rectangle.Left + rectangle.Width / 2f, rectangle.Bottom));
			list.Add(new PointF(rectangle.Left, rectangle.Top + rectangle.Height / 2f));
			list.Add(new PointF(rectangle.Left + rectangle.Width / 2f, rectangle.Top));
			list3.Add(new PointF(rectangle.Left + rectangle.Width / 2f, rectangle.Bottom));
			list3.Add(new PointF(rectangle.Left, rectangle.Top + rectangle.Height / 2f));
			list3.Add(new PointF(rectangle.Left + rectangle.Width / 2f, rectangle.Top));
			list3.Add(new PointF(rectangle.Right, rectangle.Top + rectangle.Height / 2f));
			// Each corner adds five points, so list4 ends with 20 points, and each shared midpoint
			// appears twice.
			for (var i = 0; i < list2.Count; i++)
			{
				AddCurvePoints(list[i], list2[i], list3[i], list4);
			}
			BuildOutline(app, cst.GetCurrent(), cst.GetLayout(), num, 0.833f, list4.ToArray(), false);
			list.Clear();
			list2.Clear();
			list3.Clear();
			list4.Clear();
			return;
		}
		BorderPainter.DrawPatternRect(app, cst, drawboxRect.X + borderOffset, 0f - drawboxRect.Y, drawboxRect.Width - (float)GetBorder().GetWidth(), 0f - drawboxRect.Height);
	}

	private RectangleF AdjustBorderRect(Pen2 pdBorderArray, RectangleF drawboxRect, float borderOffset)
	{
		if (GetProperties().ContainsKey2("BS"))
		{
			var borderStyle = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue("BS")) as PropertyBag3;
			if (borderStyle != null && borderStyle.ContainsKey2("D"))
			{
				// The dashes come from dashArray, the uncollapsed copy. CreateAppearance calls
				// GetBorder before this method, and that call fills the copy.
				var dashes = dashArray;
				var array = new float[dashes.GetCount()];
				for (var i = 0; i < dashes.GetCount(); i++)
				{
					array[i] = (dashes.GetChildren()[i] as NumericValue).FloatValue();
				}
				pdBorderArray.DashStyle(DashKind.Dash);
				pdBorderArray.DashPattern(array);
			}
		}
		// RD insets the box: a size of 100 by 50 with border width 2 and RD [5 5 5 5] gives X 5, Y
		// 6, width 90, height 38.
		if (!alna && GetProperties().GetValue("RD") != null)
		{
			var rectDifferences = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue("RD")) as ObjectArray2;
			if (rectDifferences != null)
			{
				var left = rectDifferences.GetChildren()[0] as NumericValue;
				var top = rectDifferences.GetChildren()[1] as NumericValue;
				var right = rectDifferences.GetChildren()[2] as NumericValue;
				var bottom = rectDifferences.GetChildren()[3] as NumericValue;
				drawboxRect.X += left.FloatValue();
				drawboxRect.Y = drawboxRect.Y + borderOffset + top.FloatValue();
				drawboxRect.Width -= left.FloatValue() + right.FloatValue();
				drawboxRect.Height -= GetBorder().GetWidth();
				drawboxRect.Height -= top.FloatValue() + bottom.FloatValue();
			}
		}
		else
		{
			// Without RD, or when alna is set, only the half-width shift applies and the height
			// becomes the full height less the border width, so a height of 50 with width 2 gives
			// Y 1 and height 48.
			drawboxRect.Y += borderOffset;
			drawboxRect.Height = __ncce2382315a208291b92788f().Height - GetBorder().GetWidth();
		}
		return drawboxRect;
	}

	private void AddCurvePoints(PointF point1, PointF point2, PointF point3, System.Collections.Generic.List<PointF> bezierPoints)
	{
		// Flattens one quadratic curve into points: first the start, then the interior points from
		// SubdivideCurve, then the end.
		bezierPoints.Add(point1);
		SubdivideCurve(point1, point2, point3, 0, bezierPoints);
		bezierPoints.Add(point3);
	}

	private void SubdivideCurve(PointF point1, PointF point2, PointF point3, int depth, System.Collections.Generic.List<PointF> bezierPoints)
	{
		// Two levels of de Casteljau halving are done. The midpoint of the two control-leg
		// midpoints is the curve point at the middle, and the halves recurse from it, which yields
		// points at t of 0.25, 0.5 and 0.75.
		if (depth < 2)
		{
			var pointF = MidPoint(point1, point2);
			var midPoint = MidPoint(point2, point3);
			var midPoint2 = MidPoint(pointF, midPoint);
			depth++;
			SubdivideCurve(point1, pointF, midPoint2, depth, bezierPoints);
			bezierPoints.Add(midPoint2);
			SubdivideCurve(midPoint2, midPoint, point3, depth, bezierPoints);
		}
	}

	private PointF MidPoint(PointF point1, PointF point2)
	{
		return new PointF((point1.X + point2.X) / 2f, (point1.Y + point2.Y) / 2f);
	}
}
