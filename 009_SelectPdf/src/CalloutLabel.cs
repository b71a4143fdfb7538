/*
 * Draws a size label for its rectangle. ComputeDisplayedValue converts half the rectangle width
 * from points into the unit that rqx returns for the text format, and Draw writes the result as a
 * number, a slash and unitName. When not locked, Draw builds an appearance page with a bordered
 * box, a horizontal line and the text, then records style and label entries in the properties.
 * When locked, it paints an ellipse, the line and the text straight into the parent document's or
 * layout's current record.
 */
using System;
using System.Drawing;

	internal sealed class CalloutLabel : ContentElement
	{
		private AnnotationBorder labelStyle = new AnnotationBorder();
		private TextFormat2 textFormat;
		private MeasuredText labelFont;
		private LabelPosition labelPosition;
		/// <summary>
		/// Set as a side effect of rqx inside ComputeDisplayedValue; Draw reads it only after that
		/// call.
		/// </summary>
		private string unitName ;

		public CalloutLabel(RectangleF rectangle)
	: base(rectangle)
  {
  }

		public AnnotationBorder GetLabelStyle() => labelStyle;

		public void SetLabelStyle(AnnotationBorder value)
		{
			labelStyle = value;
		}

		public TextFormat2 GetTextFormat() => textFormat;

		public void SetTextFormat(TextFormat2 value)
		{
			textFormat = value;
		}

		public LabelPosition GetLabelPosition() => labelPosition;

		public void SetLabelPosition(LabelPosition value)
		{
			labelPosition = value;
		}

		/// <summary>
		/// Creates 8-point regular Helvetica metrics on first use, and SetLabelFont rejects null,
		/// so this never returns null.
		/// </summary>
		public MeasuredText GetLabelFont()
		{
			if (labelFont == null)
				labelFont = new StandardFontMetrics(Standard14Font.Helvetica, (float)8, FontStyle2.Regular);
			return labelFont;
		}

		public void SetLabelFont(MeasuredText value)
		{
			if (value == null)
				throw new ArgumentNullException("value");
			labelFont = value;
		}

		protected override void __n7baff8b3f8efde746a3d1825()
		{
			base.__n7baff8b3f8efde746a3d1825();
			GetProperties().SetEntry("Cache_Y_Lines", new PdfName(StringResolver.Decode(-75575328)));
		}

		/// <summary>
		/// For a 144-point wide rectangle, 72 points are converted, and the converted value is
		/// doubled when the position is Width.
		/// </summary>
		private float ComputeDisplayedValue()
		{
			DpiConverter converter = new DpiConverter();
			var halfWidth = __ncce2382315a208291b92788f().Width / 2;
			var format = GetTextFormat();
			var value = converter.Convert(halfWidth, MeasureUnit2.Point, rqx(format, out unitName));
			float radius = value;
			if (GetLabelPosition() == LabelPosition.Width)
			{
				radius *= 2;
			}
			return radius;
		}

		protected override void Draw()
		{
			if (GetProperties().GetEntries().ContainsKey(new PdfName("Plot_4")))
			{
				return;
			}
			float width = ComputeDisplayedValue();
			// Formatted in the current culture with group separators and up to two decimals, so
			// 1234.567 becomes "1,234.57".
			var text = width.ToString("#,##0.##") + "/" + unitName;
			SizeF sizeF = GetLabelFont().MeasureText(text);
			ShapeContainer container = null;
			if (ParentDocument() != null)
				container = ParentDocument().GetDocument();
			var pen = new Pen2(FillColor(), GetLabelStyle().GetWidth());
			CloneableNode stroke = null;
			// A stroke style is created only when aivr() of the stroke colour is non-zero;
			// otherwise null is passed on as the stroke.
			if (StrokeColor().aivr() != 0)
				stroke = new ColorStyle(StrokeColor());
			CloneableNode fill = new ColorStyle(FillColor()); 
			RectangleF rect = __ncce2382315a208291b92788f();
			RectangleF rect2 = new RectangleF(__ncce2382315a208291b92788f().X, __ncce2382315a208291b92788f().Bottom, __ncce2382315a208291b92788f().Width, __ncce2382315a208291b92788f().Height);
			if (ParentDocument() != null)
			{
				// With a parent document, the origin is the rectangle's location mapped through
				// the container, which replaces the Bottom-based Y set above.
				rect2.Location = container.TransformPoint(ParentDocument(), rect.Location);
			}
			if (!IsLocked())
			{
				GetProperties().SetWrapped("Plot_4", Children());
				if (GetProperties().GetValue("Plot_4") != null)
				{
					rect2.Y -= rect2.Height;
					Children().alrb(new PdfPage3(rect2));
					PdfPage3 rparea = Children().alrb();
					RenderState2 state = new RenderState2();
					rparea.autoStart = false;
					PageCanvas canvas = Children().alrb().GetOrCreateWriter();
					// Insetting by half the border width on each side keeps the whole stroke
					// inside the area.
					float aq = GetLabelStyle().GetWidth() / 2f;
					state.SetLayout(pen);
					state.SetCurrent(stroke);
					state.SetPrevious(new ColorStyle(FillColor()));
					// Canvas coordinates use negated Y, so the box's edge sits at -Y - Height.
					RectangleF rect3 = new RectangleF(rect2.X, -rect2.Y - rect2.Height, rect2.Width, rect2.Height);
					state.SetBounds(new RectangleF(rect2.X, -rect2.Y, rect2.Width, -rect2.Height));
					rect3 = new RectangleF(rect3.X, rect3.Y, rect3.Width, rect3.Height);
					canvas.PushState();
					if (Opacity() < 1f)
					{
						canvas.WriteFontSize(Opacity());
					}
					BorderPainter.DrawPatternRect(canvas, state, rect3.X + aq, rect3.Y + aq, rect3.Width - GetLabelStyle().GetWidth(), rect3.Height - GetLabelStyle().GetWidth());
					if (GetLabelPosition() == LabelPosition.Width)
					{
						canvas.PushState();
						canvas.MoveTo(rect2.X, -rect2.Y);
						// Centres the text on the full-width line: for an area 100 wide and text
						// 30 wide, x = 50 - 15 = 35.
						float x = rect2.Width / 2 - sizeF.Width / 2;
						canvas.DrawLine(state.GetLayout(), new PointF(0f, -rect2.Height / 2), new PointF(rect2.Width, -rect2.Height / 2));
						canvas.MoveTo(x, -(rect2.Height / 2) - GetLabelFont().MeasureHeight());
						canvas.aonl(width.ToString("#,##0.##") + "/" + unitName, GetLabelFont(), state.GetPrevious(), 0f, 0f);
						canvas.PopState();
					}
					else
					{
						canvas.PushState();
						canvas.MoveTo(rect2.X, -rect2.Y);
						// The line runs from the centre to the right edge, and the text is centred
						// on that half: area 100 and text 30 give x = 50 + 25 - 15 = 60.
						float x7 = rect2.Width / 2 + (rect2.Width / 4) - sizeF.Width / 2;
						canvas.DrawLine(state.GetLayout(), new PointF(rect2.Width / 2, -rect2.Height / 2), new PointF(rect2.Width, -rect2.Height / 2));
						canvas.MoveTo(x7, -(rect2.Height / 2) - GetLabelFont().MeasureHeight());
						canvas.aonl(width.ToString("#,##0.##") + "/" + unitName, GetLabelFont(), state.GetPrevious(), 0f, 0f);
						canvas.PopState();
					}
					canvas.PopState();
				}
				base.Draw();
				GetProperties().SetWrapped("Cache_Y_Labels", labelStyle);
				// StringFormat_X is added only once, so later draws keep the first unit's entry.
				if (!GetProperties().GetEntries().ContainsKey(new PdfName("StringFormat_X")))
				{
					PropertyBag3 value = rrj(unitName);
					GetProperties().GetEntries().Add(new PdfName("StringFormat_X"), new ValueReference(value));
				}
				GetProperties().SetEntry(new PdfName("Label_X_Y"), new TextValue(Text() + "\thh" + width.ToString("#,##0.##") + "/" + unitName));
				GetProperties().SetEntry("estic_Label", new TextValue(string.Format("Family=\thh{0}\thhStyle=\thh{1}\thhUnit=\thh{2}", GetLabelFont().GetText(), (object)GetLabelFont().GetBaseSize(), rqx(FillColor()))));
			}
			else
			{
				// Draws into the parent document's record, or else the parent layout's, and
				// restores the saved state afterwards.
				if (ParentDocument() != null)
				{
					RenderContext savedState = ParentDocument().GetCurrentRecord().PushState();
					ParentDocument().GetCurrentRecord().WriteFontSize(Opacity());
					ParentDocument().GetCurrentRecord().PaintEllipse(pen, stroke, __ncce2382315a208291b92788f());
					PointF pointF = new PointF(__ncce2382315a208291b92788f().X + __ncce2382315a208291b92788f().Width / 2, __ncce2382315a208291b92788f().Y + __ncce2382315a208291b92788f().Height / 2);
					// For Radius the line runs from the centre to the right edge, and the text
					// anchor moves a quarter-width right, onto the middle of that half.
					if (GetLabelPosition() == LabelPosition.Radius)
					{
						ParentDocument().GetCurrentRecord().DrawLine(pen, new PointF(pointF.X, pointF.Y), new PointF(__ncce2382315a208291b92788f().Right, pointF.Y));
						pointF = new PointF(pointF.X + __ncce2382315a208291b92788f().Width / 4, pointF.Y);
					}
					else
					{
						ParentDocument().GetCurrentRecord().DrawLine(pen, new PointF(__ncce2382315a208291b92788f().X, pointF.Y), new PointF(__ncce2382315a208291b92788f().Right, pointF.Y));
					}
					// The text is centred horizontally on the anchor, with its Y one text height
					// less than the line's.
					ParentDocument().GetCurrentRecord().aonl(width.ToString("#,##0.##") + "/" + unitName, GetLabelFont(), fill, new PointF(pointF.X - sizeF.Width / 2, pointF.Y - sizeF.Height));
					ParentDocument().GetCurrentRecord().RestoreState(savedState);
				}
				else if (ParentLayout() != null)
				{
					RenderContext savedState2 = ParentLayout().GetCurrentRecord().PushState();
					ParentLayout().GetCurrentRecord().WriteFontSize(Opacity());
					ParentLayout().GetCurrentRecord().PaintEllipse(pen, stroke, __ncce2382315a208291b92788f());
					PointF pointF2 = new PointF(__ncce2382315a208291b92788f().X + __ncce2382315a208291b92788f().Width / 2, __ncce2382315a208291b92788f().Y + __ncce2382315a208291b92788f().Height / 2);
					if (GetLabelPosition() == LabelPosition.Radius)
					{
						ParentLayout().GetCurrentRecord().DrawLine(pen, new PointF(pointF2.X, pointF2.Y), new PointF(__ncce2382315a208291b92788f().Right, pointF2.Y));
						pointF2 = new PointF(pointF2.X + __ncce2382315a208291b92788f().Width / 4, pointF2.Y);
					}
					else
					{
						ParentLayout().GetCurrentRecord().DrawLine(pen, new PointF(__ncce2382315a208291b92788f().X, pointF2.Y), new PointF(__ncce2382315a208291b92788f().Right, pointF2.Y));
					}
					ParentLayout().GetCurrentRecord().aonl(width.ToString("#,##0.##") + "/" + unitName, GetLabelFont(), fill, new PointF(pointF2.X - sizeF.Width / 2, pointF2.Y - sizeF.Height));
					ParentLayout().GetCurrentRecord().RestoreState(savedState2);
				}
				rqx(ParentDocument(), this);
			}
		}
	}
