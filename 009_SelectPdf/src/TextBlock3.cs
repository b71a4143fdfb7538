/*
 * Holds the settings of a text band laid along one side of a rectangle, and turns them into
 * drawing calls and XML. ReadXml fills the settings from a Div element and stores the node and the
 * raw alignment strings. ApplyToXml later writes changed settings back into a node, using those
 * strings to decide whether alignment must be rewritten. WriteXml emits a fresh Div through an
 * XmlDocumentWriter. The Draw methods cut a strip of the given bounds on the chosen side, as deep
 * as the thickness field, and pass it to aonl. The DrawRotated methods also turn the canvas by a
 * multiple of 90 degrees first, and the Spacing colour chooses the brush in every case.
 */
using System;
using System.Drawing;
using System.Xml;

internal sealed partial class TextBlock3
{
	/// <summary>
	/// Starts with 10-point regular Helvetica so drawing and measuring have a font. The other
	/// fields keep their declared defaults, including Middle vertical alignment and zero thickness,
	/// and zero thickness keeps the Draw methods from drawing until a thickness is set.
	/// </summary>
	public TextBlock3()
	{
		this.Font(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
	}

	/// <summary>
	/// Leaves the font null. MeasureText later falls back to 12-point Helvetica and the PageCanvas
	/// DrawRotated to 10-point Helvetica, while Draw passes the null font on as it is.
	/// </summary>
	internal TextBlock3(bool empty)
	{
	}

	public string Text()
	{
		return this.text;
	}

	/// <summary>
	/// A null value is ignored rather than stored, so once text is set it can be replaced but never
	/// cleared back to null through this setter; an empty string is accepted.
	/// </summary>
	public void Text(string value)
	{
		bool hasValue = value != null;
		if (hasValue)
		{
			this.text = value;
		}
	}

	public MeasuredText Font()
	{
		return this.font;
	}

	/// <summary>
	/// Null is ignored as in Text, so the current font stays; ReadFont and the fallbacks in
	/// DrawRotated and MeasureText all swap fonts through this setter.
	/// </summary>
	public void Font(MeasuredText value)
	{
		bool hasValue = value != null;
		if (hasValue)
		{
			this.font = value;
		}
	}

	public HorizontalAlign3 HorizontalAlignment()
	{
		return this.horizontalAlignment;
	}

	public void HorizontalAlignment(HorizontalAlign3 value)
	{
		this.horizontalAlignment = value;
	}

	public VerticalAlign VerticalAlignment()
	{
		return this.verticalAlignment;
	}

	public void VerticalAlignment(VerticalAlign value)
	{
		this.verticalAlignment = value;
	}

	public Alignment3 BorderSide()
	{
		return this.borderSide;
	}

	public void BorderSide(Alignment3 value)
	{
		this.borderSide = value;
	}

	/// <summary>
	/// Spacing holds a colour: the Draw methods turn it into the text brush and ApplyToXml writes
	/// it as the Color Source of the Span.
	/// </summary>
	public DeviceColor Spacing()
	{
		return this.spacing;
	}

	public void Spacing(DeviceColor value)
	{
		this.spacing = value;
	}

	/// <summary>
	/// Thickness is the band's depth across the side it sits on: its height for Top and Bottom, its
	/// width for Left and Right.
	/// </summary>
	public float Thickness()
	{
		return this.thickness;
	}

	public void Thickness(float value)
	{
		this.thickness = value;
	}

	/// <summary>
	/// Attributes are written first because XmlWriter accepts them only before child content; the
	/// helper calls then add text, alignment and font children before the element is closed.
	/// </summary>
	internal void WriteXml(XmlDocumentWriter writer)
	{
		writer.CurrentWriter().WriteStartElement("Div");
		// The side is written as its lowercased enum name, so Bottom becomes "bottom", the form
		// ReadXml matches.
		writer.CurrentWriter().WriteAttributeString("Header", this.BorderSide().ToString().ToLower());
		// A zero or negative thickness omits Height, so a later ReadXml of this element leaves
		// thickness unchanged.
		bool hasThickness = this.thickness > 0f;
		if (hasThickness)
		{
			writer.CurrentWriter().WriteAttributeString("Height", this.thickness.ToString() + "px");
		}
		writer.WriteCountedText(this.Text(), 0);
		writer.WriteAlignment(this.VerticalAlignment(), this.HorizontalAlignment());
		writer.WriteFont(this.Font(), this.Spacing());
		writer.CurrentWriter().WriteEndElement();
	}

	/// <summary>
	/// Draws on the current record of the document canvas, otherwise matching the PageCanvas
	/// overload. Nothing is drawn when thickness is not positive or text is null, but an empty
	/// string still goes to aonl.
	/// </summary>
	internal void Draw(DocumentCanvas canvas, RectangleF bounds)
	{
		Paragraph2 paragraph = new Paragraph2();
		// The cast maps VerticalAlign onto VerticalAlignment by numeric value, not by name.
		paragraph.icv((VerticalAlignment)this.VerticalAlignment());
		// The brush is the cached black unless Spacing is set and has a non-zero channel, so an
		// explicit colour of (0,0,0) also draws with the cached brush.
		CloneableNode brush = ColorBrushCache.GetBlack();
		bool hasSpacing = this.Spacing() != DeviceColor.GetEmpty();
		if (hasSpacing)
		{
			bool hasColor = this.Spacing().GetRedNormalized() != 0f || this.Spacing().GetGreenNormalized() != 0f || this.Spacing().GetBlueNormalized() != 0f;
			if (hasColor)
			{
				brush = new ColorStyle(this.Spacing());
			}
		}
		paragraph.icv(this.ToTextAlignment(this.HorizontalAlignment()));
		bool canDraw = this.thickness > 0f && this.Text() != null;
		if (canDraw)
		{
			// Each side cuts a strip from bounds. Example with bounds (10,20,200,100) and
			// thickness 15: Top gives (10,20,200,15), Bottom (10,105,200,15), Left (10,20,15,100)
			// and the final branch (195,20,15,100).
			bool isTop = this.BorderSide() == Alignment3.Top;
			if (isTop)
			{
				canvas.GetCurrentRecord().aonl(this.Text(), this.Font(), brush, new RectangleF(bounds.Location, new SizeF(bounds.Width, this.thickness)), paragraph);
			}
			else
			{
				bool isBottom = this.BorderSide() == Alignment3.Bottom;
				if (isBottom)
				{
					canvas.GetCurrentRecord().aonl(this.Text(), this.Font(), brush, new RectangleF(new PointF(bounds.Location.X, bounds.Y + (bounds.Height - this.thickness)), new SizeF(bounds.Width, this.thickness)), paragraph);
				}
				else
				{
					bool isLeft = this.BorderSide() == Alignment3.Left;
					if (isLeft)
					{
						canvas.GetCurrentRecord().aonl(this.Text(), this.Font(), brush, new RectangleF(bounds.Location, new SizeF(this.thickness, bounds.Height)), paragraph);
					}
					else
					{
						// Any side other than Top, Bottom or Left lands here and is drawn as the
						// right-hand strip.
						canvas.GetCurrentRecord().aonl(this.Text(), this.Font(), brush, new RectangleF(new PointF(bounds.Location.X + (bounds.Width - this.thickness), bounds.Location.Y), new SizeF(this.thickness, bounds.Height)), paragraph);
					}
				}
			}
		}
	}

	/// <summary>
	/// Uses the same strip selection and brush rule as the DocumentCanvas overload, drawing
	/// straight onto the given page canvas.
	/// </summary>
	internal void Draw(PageCanvas canvas, RectangleF bounds)
	{
		Paragraph2 paragraph = new Paragraph2();
		paragraph.icv((VerticalAlignment)this.VerticalAlignment());
		CloneableNode brush = ColorBrushCache.GetBlack();
		bool hasSpacing = this.Spacing() != DeviceColor.GetEmpty();
		if (hasSpacing)
		{
			bool hasColor = this.Spacing().GetRedNormalized() != 0f || this.Spacing().GetGreenNormalized() != 0f || this.Spacing().GetBlueNormalized() != 0f;
			if (hasColor)
			{
				brush = new ColorStyle(this.Spacing());
			}
		}
		paragraph.icv(this.ToTextAlignment(this.HorizontalAlignment()));
		bool canDraw = this.thickness > 0f && this.Text() != null;
		if (canDraw)
		{
			bool isTop = this.BorderSide() == Alignment3.Top;
			if (isTop)
			{
				canvas.aonl(this.Text(), this.Font(), brush, new RectangleF(bounds.Location, new SizeF(bounds.Width, this.thickness)), paragraph);
			}
			else
			{
				bool isBottom = this.BorderSide() == Alignment3.Bottom;
				if (isBottom)
				{
					canvas.aonl(this.Text(), this.Font(), brush, new RectangleF(new PointF(bounds.Location.X, bounds.Y + (bounds.Height - this.thickness)), new SizeF(bounds.Width, this.thickness)), paragraph);
				}
				else
				{
					bool isLeft = this.BorderSide() == Alignment3.Left;
					if (isLeft)
					{
						canvas.aonl(this.Text(), this.Font(), brush, new RectangleF(bounds.Location, new SizeF(this.thickness, bounds.Height)), paragraph);
					}
					else
					{
						canvas.aonl(this.Text(), this.Font(), brush, new RectangleF(new PointF(bounds.Location.X + (bounds.Width - this.thickness), bounds.Location.Y), new SizeF(this.thickness, bounds.Height)), paragraph);
					}
				}
			}
		}
	}

	/// <summary>
	/// Only 0, 90, 180 and 270 have cases; any other angle leaves both rectangles empty, yet still
	/// moves to (0,0) and passes the angle to SetLeading. Unlike Draw, this method can change the
	/// object: it may replace the font, re-encode the stored text and enlarge thickness.
	/// </summary>
	internal void DrawRotated(PageCanvas canvas, RectangleF bounds, int angle)
	{
		// Here alignment goes into the Paragraph2 constructor, where Draw sets it through icv.
		Paragraph2 paragraph = new Paragraph2(this.ToTextAlignment(this.HorizontalAlignment()), (VerticalAlignment)this.VerticalAlignment());
		// A missing font, or one whose MeasureHeight is below 1, is replaced for good with
		// 10-point Helvetica so the text has a measurable height.
		bool noFont = this.Font() == null;
		if (noFont)
		{
			this.Font(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
		}
		else
		{
			bool tooSmall = this.Font().MeasureHeight() < 1f;
			if (tooSmall)
			{
				this.Font(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
			}
		}
		CloneableNode brush = ColorBrushCache.GetBlack();
		bool hasSpacing = this.Spacing() != DeviceColor.GetEmpty();
		if (hasSpacing)
		{
			bool hasColor = this.Spacing().GetRedNormalized() != 0f || this.Spacing().GetGreenNormalized() != 0f || this.Spacing().GetBlueNormalized() != 0f;
			if (hasColor)
			{
				brush = new ColorStyle(this.Spacing());
			}
		}
		RectangleF area = RectangleF.Empty;
		// Null or empty text draws nothing and leaves thickness untouched.
		bool hasText = this.Text() != null;
		if (hasText)
		{
			bool notEmpty = this.Text() != string.Empty;
			if (notEmpty)
			{
				// When acky holds for the text and the font is a PdfFont2, the encoded result
				// replaces the stored text, so later reads of Text return the encoded form.
				bool needsEncoding = TextValue.acky(this.Text());
				if (needsEncoding)
				{
					bool isPdfFont = this.Font() is PdfFont2;
					if (isPdfFont)
					{
						this.Text(PageCanvas.EncodeText(this.Font(), this.Text()));
					}
				}
				SizeF textSize = SizeF.Empty;
				float savedThickness = 0f;
				bool restoreThickness = false;
				bool hasFont = this.Font() != null;
				if (hasFont)
				{
					textSize = this.Font().MeasureText(this.Text());
				}
				// Top and Bottom strips are made at least one font height deep. Example: thickness
				// 8 with a font height of 12 draws a 12-high strip and restores 8 afterwards. A
				// thickness of 0 is raised to 12 and stays there, since restoreThickness is set
				// only when the previous value was positive.
				bool isHorizontal = this.BorderSide() == Alignment3.Top || this.BorderSide() == Alignment3.Bottom;
				if (isHorizontal)
				{
					bool tooThin = this.thickness < this.Font().MeasureHeight();
					if (tooThin)
					{
						savedThickness = this.thickness;
						bool hadThickness = savedThickness > 0f;
						if (hadThickness)
						{
							restoreThickness = true;
						}
						this.thickness = this.Font().MeasureHeight();
					}
				}
				// Area is the strip in page coordinates, with its size laid out for the turned
				// text, so Top and Bottom at 90 and 270 use bounds.Height as the width. Example
				// for Top at 90 with bounds (10,20,200,100) and thickness 15: area is
				// (10,105,100,15).
				switch (this.BorderSide())
				{
					case Alignment3.Top:
						switch (angle)
						{
							case 0:
								area = new RectangleF(bounds.Location, new SizeF(bounds.Width, this.thickness));
								break;
							case 90:
								area = new RectangleF(bounds.X, bounds.Y + (bounds.Height - this.thickness), bounds.Height, this.thickness);
								break;
							case 180:
								// At 180 the x position is shifted by the measured text width
								// rather than by thickness. Example: bounds (10,20,200,100),
								// thickness 15 and text width 60 give (150,105,200,15).
								area = new RectangleF(bounds.X + (bounds.Width - textSize.Width), bounds.Y + (bounds.Height - this.thickness), bounds.Width, this.thickness);
								break;
							case 270:
								area = new RectangleF(bounds.X + (bounds.Width - this.thickness), bounds.Y, bounds.Height, this.thickness);
								break;
						}
						break;
					case Alignment3.Bottom:
						switch (angle)
						{
							case 0:
							{
								PointF location = bounds.Location;
								area = new RectangleF(new PointF(location.X, bounds.Y + (bounds.Height - this.thickness)), new SizeF(bounds.Width, this.thickness));
								break;
							}
							case 90:
								area = new RectangleF(bounds.X + (bounds.Width - this.thickness), bounds.Y + (bounds.Height - this.thickness), bounds.Height, this.thickness);
								break;
							case 180:
								area = new RectangleF(bounds.X + (bounds.Width - textSize.Width), bounds.Y, bounds.Width, this.thickness);
								break;
							case 270:
								area = new RectangleF(bounds.X, bounds.Y, bounds.Height, this.thickness);
								break;
						}
						break;
					case Alignment3.Left:
						switch (angle)
						{
							case 0:
								area = new RectangleF(bounds.Location, new SizeF(this.thickness, bounds.Height));
								break;
							case 90:
								area = new RectangleF(bounds.X, bounds.Y + (bounds.Height - this.thickness), this.thickness, bounds.Width);
								break;
							case 180:
								area = new RectangleF(bounds.X + (bounds.Width - this.thickness), bounds.Y, this.thickness, bounds.Height);
								break;
							case 270:
								area = new RectangleF(bounds.X, bounds.Y, this.thickness, bounds.Width);
								break;
						}
						break;
					case Alignment3.Right:
						switch (angle)
						{
							case 0:
							{
								PointF location = bounds.Location;
								area = new RectangleF(new PointF(location.X + (bounds.Width - this.thickness), location.Y), new SizeF(this.thickness, bounds.Height));
								break;
							}
							case 90:
								area = new RectangleF(bounds.X, bounds.Y, this.thickness, bounds.Width);
								break;
							case 180:
								area = new RectangleF(bounds.X, bounds.Y, this.thickness, bounds.Height);
								break;
							case 270:
								area = new RectangleF(bounds.X, bounds.Y + (bounds.Height - this.thickness), this.thickness, bounds.Width);
								break;
						}
						break;
				}
				// The origin moves to the strip's corner, so the textBounds below are relative to
				// it; MoveTo and SetLeading sit between PushState and PopState.
				canvas.PushState();
				canvas.MoveTo(area.X, area.Y);
				bool rotated = angle != 0;
				if (rotated)
				{
					// SetLeading receives the negated angle, for example -90 for a quarter turn.
					canvas.SetLeading(-angle);
				}
				RectangleF textBounds = RectangleF.Empty;
				// Offsets are taken from the moved origin for each angle. Example at 180 with text
				// width 60 and a 200x15 area: the text box is (-60,-15,200,15).
				switch (angle)
				{
					case 0:
						textBounds = new RectangleF(0f, 0f, area.Width, area.Height);
						break;
					case 90:
						textBounds = new RectangleF(-this.thickness, 0f, area.Width, area.Height);
						break;
					case 180:
						textBounds = new RectangleF(-textSize.Width, -area.Height, area.Width, area.Height);
						break;
					case 270:
						textBounds = new RectangleF(0f, -area.Height, area.Width, area.Height);
						break;
				}
				canvas.aonl(this.Text(), this.Font(), brush, textBounds, paragraph);
				canvas.PopState();
				// Only a thickness that was positive before the temporary increase is put back.
				if (restoreThickness)
				{
					this.thickness = savedThickness;
				}
			}
		}
	}

	/// <summary>
	/// Computes the same areas as the PageCanvas variant and draws on the current record. It does
	/// not replace the font, re-encode the text or deepen thin Top and Bottom strips, and it draws
	/// nothing unless thickness is positive.
	/// </summary>
	internal void DrawRotated(DocumentCanvas canvas, RectangleF bounds, int angle)
	{
		Paragraph2 paragraph = new Paragraph2(this.ToTextAlignment(this.HorizontalAlignment()), (VerticalAlignment)this.VerticalAlignment());
		CloneableNode brush = ColorBrushCache.GetBlack();
		bool hasSpacing = this.Spacing() != DeviceColor.GetEmpty();
		if (hasSpacing)
		{
			bool hasColor = this.Spacing().GetRedNormalized() != 0f || this.Spacing().GetGreenNormalized() != 0f || this.Spacing().GetBlueNormalized() != 0f;
			if (hasColor)
			{
				brush = new ColorStyle(this.Spacing());
			}
		}
		RectangleF area = RectangleF.Empty;
		bool hasThickness = this.thickness > 0f;
		if (hasThickness)
		{
			bool hasText = this.Text() != null && this.Text() != string.Empty;
			if (hasText)
			{
				SizeF textSize = SizeF.Empty;
				// With a null font textSize stays empty, so the 180-degree cases shift by zero
				// width.
				bool hasFont = this.Font() != null;
				if (hasFont)
				{
					textSize = this.Font().MeasureText(this.Text());
				}
				switch (this.BorderSide())
				{
					case Alignment3.Top:
						switch (angle)
						{
							case 0:
								area = new RectangleF(bounds.Location, new SizeF(bounds.Width, this.thickness));
								break;
							case 90:
								area = new RectangleF(bounds.X, bounds.Y + (bounds.Height - this.thickness), bounds.Height, this.thickness);
								break;
							case 180:
								area = new RectangleF(bounds.X + (bounds.Width - textSize.Width), bounds.Y + (bounds.Height - this.thickness), bounds.Width, this.thickness);
								break;
							case 270:
								area = new RectangleF(bounds.X + (bounds.Width - this.thickness), bounds.Y, bounds.Height, this.thickness);
								break;
						}
						break;
					case Alignment3.Bottom:
						switch (angle)
						{
							case 0:
							{
								PointF location = bounds.Location;
								area = new RectangleF(new PointF(location.X, bounds.Y + (bounds.Height - this.thickness)), new SizeF(bounds.Width, this.thickness));
								break;
							}
							case 90:
								area = new RectangleF(bounds.X + (bounds.Width - this.thickness), bounds.Y + (bounds.Height - this.thickness), bounds.Height, this.thickness);
								break;
							case 180:
								area = new RectangleF(bounds.X + (bounds.Width - textSize.Width), bounds.Y, bounds.Width, this.thickness);
								break;
							case 270:
								area = new RectangleF(bounds.X, bounds.Y, bounds.Height, this.thickness);
								break;
						}
						break;
					case Alignment3.Left:
						switch (angle)
						{
							case 0:
								area = new RectangleF(bounds.Location, new SizeF(this.thickness, bounds.Height));
								break;
							case 90:
								area = new RectangleF(bounds.X, bounds.Y + (bounds.Height - this.thickness), this.thickness, bounds.Width);
								break;
							case 180:
								area = new RectangleF(bounds.X + (bounds.Width - this.thickness), bounds.Y, this.thickness, bounds.Height);
								break;
							case 270:
								area = new RectangleF(bounds.X, bounds.Y, this.thickness, bounds.Width);
								break;
						}
						break;
					case Alignment3.Right:
						switch (angle)
						{
							case 0:
							{
								PointF location = bounds.Location;
								area = new RectangleF(new PointF(location.X + (bounds.Width - this.thickness), location.Y), new SizeF(this.thickness, bounds.Height));
								break;
							}
							case 90:
								area = new RectangleF(bounds.X, bounds.Y, this.thickness, bounds.Width);
								break;
							case 180:
								area = new RectangleF(bounds.X, bounds.Y, this.thickness, bounds.Height);
								break;
							case 270:
								area = new RectangleF(bounds.X, bounds.Y + (bounds.Height - this.thickness), this.thickness, bounds.Width);
								break;
						}
						break;
				}
				// Every call below goes to the one record fetched here, so PushState and PopState
				// pair up on the same PageCanvas.
				PageCanvas pageCanvas = canvas.GetCurrentRecord();
				pageCanvas.PushState();
				pageCanvas.MoveTo(area.X, area.Y);
				bool rotated = angle != 0;
				if (rotated)
				{
					pageCanvas.SetLeading(-angle);
				}
				RectangleF textBounds = RectangleF.Empty;
				switch (angle)
				{
					case 0:
						textBounds = new RectangleF(0f, 0f, area.Width, area.Height);
						break;
					case 90:
						textBounds = new RectangleF(-this.thickness, 0f, area.Width, area.Height);
						break;
					case 180:
						// At 180 the box starts the measured text width left of the origin.
						// Example: text width 60 and a 200x15 area give (-60,-15,200,15).
						textBounds = new RectangleF(-textSize.Width, -area.Height, area.Width, area.Height);
						break;
					case 270:
						textBounds = new RectangleF(0f, -area.Height, area.Width, area.Height);
						break;
				}
				pageCanvas.aonl(this.Text(), this.Font(), brush, textBounds, paragraph);
				pageCanvas.PopState();
			}
		}
	}

	/// <summary>
	/// Both justify modes become Justify, and any value not listed falls back to the initial
	/// Center.
	/// </summary>
	private TextAlignment ToTextAlignment(HorizontalAlign3 alignment)
	{
		TextAlignment result = TextAlignment.Center;
		switch (alignment)
		{
			case HorizontalAlign3.Left:
				result = TextAlignment.Left;
				break;
			case HorizontalAlign3.Center:
				result = TextAlignment.Center;
				break;
			case HorizontalAlign3.Right:
				result = TextAlignment.Right;
				break;
			case HorizontalAlign3.Justify:
			case HorizontalAlign3.JustifyAll:
				result = TextAlignment.Justify;
				break;
		}
		return result;
	}

	internal SizeF MeasureText()
	{
		return this.MeasureText(this.Text());
	}

	/// <summary>
	/// Fills in 12-point Helvetica when the font is null and keeps it afterwards. The result is
	/// SizeF.Empty when the stored text is null.
	/// </summary>
	internal SizeF MeasureText(string value)
	{
		bool noFont = this.Font() == null;
		if (noFont)
		{
			this.Font(new StandardFontMetrics(Standard14Font.Helvetica, 12f, FontStyle2.Regular));
		}
		bool hasText = this.Text() != null;
		SizeF result;
		if (hasText)
		{
			result = this.Font().MeasureText(value);
		}
		else
		{
			result = SizeF.Empty;
		}
		return result;
	}

	/// <summary>
	/// MemberwiseClone makes a shallow copy: the clone shares the font object, Node and textElement
	/// with the original, while value fields such as thickness and the alignments are copied.
	/// </summary>
	public object Clone()
	{
		return this.MemberwiseClone();
	}

	/// <summary>
	/// Vertical alignment is reset to Top first, so an element without Vertical-Align reads as Top
	/// rather than the field default Middle. Other settings missing from the element keep their
	/// current values, and a node with another name gets only those first two assignments.
	/// </summary>
	internal void ReadXml(XmlNode node)
	{
		this.VerticalAlignment(VerticalAlign.Top);
		this.Node = node;
		bool isDiv = node.Name == "Div";
		if (isDiv)
		{
			bool hasHeader = node.Attributes["Header"] != null;
			if (hasHeader)
			{
				string header = node.Attributes["Header"].Value;
				// Matching is exact and case-sensitive, so "Left" or an unknown value leaves the
				// side unchanged.
				bool isLeft = header == "left";
				if (isLeft)
				{
					this.BorderSide(Alignment3.Left);
				}
				else
				{
					bool isRight = header == "right";
					if (isRight)
					{
						this.BorderSide(Alignment3.Right);
					}
					else
					{
						bool isTop = header == "top";
						if (isTop)
						{
							this.BorderSide(Alignment3.Top);
						}
						else
						{
							bool isBottom = header == "bottom";
							if (isBottom)
							{
								this.BorderSide(Alignment3.Bottom);
							}
						}
					}
				}
			}
			bool hasHeight = node.Attributes["Height"] != null;
			if (hasHeight)
			{
				// The Height text, such as "15px", is handed to ashr to obtain the thickness.
				this.Thickness(this.ashr(node.Attributes["Height"].Value));
			}
			bool hasSpan = node["Span"] != null;
			if (hasSpan)
			{
				this.ReadFont(node["Span"]);
			}
			bool hasParagraph = node["Paragraph"] != null;
			if (hasParagraph)
			{
				bool hasAlign = node["Paragraph"].Attributes["Align"] != null;
				if (hasAlign)
				{
					// The raw Align string is kept so ApplyToXml can tell whether the alignment
					// changed after reading.
					this.alignText = node["Paragraph"].Attributes["Align"].Value;
					string align = this.alignText;
					bool isLeft = align == "left";
					if (isLeft)
					{
						this.HorizontalAlignment(HorizontalAlign3.Left);
					}
					else
					{
						bool isRight = align == "right";
						if (isRight)
						{
							this.HorizontalAlignment(HorizontalAlign3.Right);
						}
						else
						{
							bool isCenter = align == "center";
							if (isCenter)
							{
								this.HorizontalAlignment(HorizontalAlign3.Center);
							}
							else
							{
								bool isJustify = align == "justify";
								if (isJustify)
								{
									this.HorizontalAlignment(HorizontalAlign3.Justify);
								}
								else
								{
									bool isJustifyAll = align == "justify-all";
									if (isJustifyAll)
									{
										this.HorizontalAlignment(HorizontalAlign3.JustifyAll);
									}
								}
							}
						}
					}
				}
				bool hasVerticalAlign = node["Paragraph"].Attributes["Vertical-Align"] != null;
				if (hasVerticalAlign)
				{
					// Kept raw for the same check in ApplyToXml; an unknown value is stored but
					// leaves the alignment at Top.
					this.verticalAlignText = node["Paragraph"].Attributes["Vertical-Align"].Value;
					string verticalAlign = this.verticalAlignText;
					bool isBottom = verticalAlign == "bottom";
					if (isBottom)
					{
						this.VerticalAlignment(VerticalAlign.Bottom);
					}
					else
					{
						bool isMiddle = verticalAlign == "middle";
						if (isMiddle)
						{
							this.VerticalAlignment(VerticalAlign.Middle);
						}
						else
						{
							bool isTop = verticalAlign == "top";
							if (isTop)
							{
								this.VerticalAlignment(VerticalAlign.Top);
							}
						}
					}
				}
			}
			bool hasTextNode = node["Text"] != null;
			if (hasTextNode)
			{
				// A Literal child wins over aspNetText when both exist; a Text element with
				// neither leaves the text unchanged.
				bool hasLiteral = node["Text"]["Literal"] != null;
				if (hasLiteral)
				{
					this.Text(node["Text"]["Literal"].InnerText);
				}
				else
				{
					bool hasAspNetText = node["Text"]["aspNetText"] != null;
					if (hasAspNetText)
					{
						this.Text(node["Text"]["aspNetText"].InnerText);
					}
				}
			}
		}
	}

	/// <summary>
	/// Updates attributes and children in place and creates any that are missing; nodes for
	/// settings that are unset are left as they were. Alignment is rewritten only when it differs
	/// from the string ReadXml stored, so a block that never read Align or Vertical-Align does not
	/// add them.
	/// </summary>
	internal void ApplyToXml(XmlNode node)
	{
		// A Left side is never written, so an existing Header keeps its old value while the side
		// is Left.
		bool hasBorderSide = this.BorderSide() != Alignment3.Left;
		if (hasBorderSide)
		{
			bool hasHeader = node.Attributes["Header"] != null;
			if (hasHeader)
			{
				node.Attributes["Header"].Value = this.BorderSide().ToString().ToLower();
			}
			else
			{
				this.AddAttribute(node, "Header", this.BorderSide().ToString().ToLower());
			}
		}
		bool hasThickness = this.Thickness() > 0f;
		if (hasThickness)
		{
			bool hasHeight = node.Attributes["Height"] != null;
			if (hasHeight)
			{
				node.Attributes["Height"].Value = this.Thickness().ToString() + "px";
			}
			else
			{
				this.AddAttribute(node, "Height", this.Thickness().ToString() + "px");
			}
		}
		// Font and colour are written only when the node already has a Span child; none is created
		// here.
		bool hasSpan = this.Font() != null && node["Span"] != null;
		if (hasSpan)
		{
			XmlNode span = node["Span"];
			bool hasValue = span.Attributes["Value"] != null;
			if (hasValue)
			{
				span.Attributes["Value"].Value = this.Font().GetText();
			}
			else
			{
				this.AddAttribute(span, "Value", this.Font().GetText());
			}
			// The size is skipped when it is zero or negative, or exactly 0.1.
			bool hasSize = this.Font().GetBaseSize() > 0f && this.Font().GetBaseSize() != 0.1f;
			if (hasSize)
			{
				bool hasSizeAttribute = span.Attributes["Size"] != null;
				if (hasSizeAttribute)
				{
					span.Attributes["Size"].Value = this.Font().GetBaseSize().ToString() + "px";
				}
				else
				{
					this.AddAttribute(span, "Size", this.Font().GetBaseSize().ToString() + "px");
				}
			}
			// Only a single style gets an attribute; Regular or a combined value adds none, and
			// attributes from an earlier style are not removed. Bold and Italic are written as the
			// lowercased style name, Strikeout and Underline as "true", while ReadFont only checks
			// that the attribute exists.
			switch (this.Font().GetFont())
			{
				case FontStyle2.Bold:
				{
					bool hasBold = span.Attributes["Bold"] != null;
					if (hasBold)
					{
						span.Attributes["Bold"].Value = this.Font().GetFont().ToString().ToLower();
					}
					else
					{
						this.AddAttribute(span, "Bold", this.Font().GetFont().ToString().ToLower());
					}
					break;
				}
				case FontStyle2.Italic:
				{
					bool hasItalic = span.Attributes["Italic"] != null;
					if (hasItalic)
					{
						span.Attributes["Italic"].Value = this.Font().GetFont().ToString().ToLower();
					}
					else
					{
						this.AddAttribute(span, "Italic", this.Font().GetFont().ToString().ToLower());
					}
					break;
				}
				case FontStyle2.Strikeout:
				{
					bool hasStrikeout = span.Attributes["Strikeout"] != null;
					if (hasStrikeout)
					{
						span.Attributes["Strikeout"].Value = "true";
					}
					else
					{
						this.AddAttribute(span, "Strikeout", "true");
					}
					break;
				}
				case FontStyle2.Underline:
				{
					bool hasUnderline = span.Attributes["Underline"] != null;
					if (hasUnderline)
					{
						span.Attributes["Underline"].Value = "true";
					}
					else
					{
						this.AddAttribute(span, "Underline", "true");
					}
					break;
				}
			}
			// The colour is written as decimal bytes joined by commas, so (255,0,128) becomes
			// "255,0,128", the format ReadFont splits. An all-zero colour is not written.
			bool hasColor = this.Spacing().GetRedByte() != 0 || this.Spacing().GetGreenByte() != 0 || this.Spacing().GetBlueByte() != 0;
			if (hasColor)
			{
				string colorText = this.Spacing().GetRedByte().ToString() + "," + this.Spacing().GetGreenByte().ToString() + "," + this.Spacing().GetBlueByte().ToString();
				bool hasColorNode = span["Color"] != null;
				if (hasColorNode)
				{
					bool hasSource = span["Color"]["Source"] != null;
					if (hasSource)
					{
						bool hasSourceValue = span["Color"]["Source"].Attributes["Text"] != null;
						if (hasSourceValue)
						{
							span["Color"]["Source"].Attributes["Text"].Value = colorText;
						}
						else
						{
							this.AddAttribute(span["Color"]["Source"], "Text", colorText);
						}
					}
					else
					{
						XmlNode sourceNode = node.OwnerDocument.CreateNode(XmlNodeType.Element, "Source", string.Empty);
						this.AddAttribute(sourceNode, "Text", colorText);
						span["Color"].AppendChild(sourceNode);
					}
				}
				else
				{
					XmlNode colorNode = node.OwnerDocument.CreateNode(XmlNodeType.Element, "Color", string.Empty);
					XmlNode sourceNode = colorNode.OwnerDocument.CreateNode(XmlNodeType.Element, "Source", string.Empty);
					this.AddAttribute(sourceNode, "Text", colorText);
					colorNode.AppendChild(sourceNode);
					span.AppendChild(colorNode);
				}
			}
		}
		// alignText is non-null only after ReadXml found an Align attribute.
		bool hasAlignText = this.alignText != null;
		if (hasAlignText)
		{
			// The enum name is compared in lowercase. Example: "justify-all" read earlier gives
			// JustifyAll, whose lowercased name "justifyall" differs, so the attribute is
			// rewritten to "justify-all" on every call.
			bool alignChanged = this.alignText != this.HorizontalAlignment().ToString().ToLower();
			if (alignChanged)
			{
				string align = this.HorizontalAlignment().ToString().ToLower();
				bool isJustifyAll = this.HorizontalAlignment() == HorizontalAlign3.JustifyAll;
				if (isJustifyAll)
				{
					align = "justify-all";
				}
				bool hasParagraph = node["Paragraph"] != null;
				if (hasParagraph)
				{
					bool hasAlign = node["Paragraph"].Attributes["Align"] != null;
					if (hasAlign)
					{
						node["Paragraph"].Attributes["Align"].Value = align;
					}
					else
					{
						this.AddAttribute(node["Paragraph"], "Align", align);
					}
				}
				else
				{
					XmlNode paragraphNode = node.OwnerDocument.CreateNode(XmlNodeType.Element, "Paragraph", string.Empty);
					this.AddAttribute(paragraphNode, "Align", align);
					node.AppendChild(paragraphNode);
				}
			}
		}
		bool hasVerticalAlignText = this.verticalAlignText != null;
		if (hasVerticalAlignText)
		{
			VerticalAlign vertical = this.VerticalAlignment();
			bool verticalChanged = vertical.ToString().ToLower() != this.verticalAlignText;
			if (verticalChanged)
			{
				bool hasParagraph = node["Paragraph"] != null;
				if (hasParagraph)
				{
					bool hasVerticalAlign = node["Paragraph"].Attributes["Vertical-Align"] != null;
					if (hasVerticalAlign)
					{
						node["Paragraph"].Attributes["Vertical-Align"].Value = this.VerticalAlignment().ToString().ToLower();
					}
					else
					{
						this.AddAttribute(node["Paragraph"], "Vertical-Align", this.VerticalAlignment().ToString().ToLower());
					}
				}
				else
				{
					XmlNode paragraphNode = node.OwnerDocument.CreateNode(XmlNodeType.Element, "Paragraph", string.Empty);
					this.AddAttribute(paragraphNode, "Vertical-Align", this.VerticalAlignment().ToString().ToLower());
					node.AppendChild(paragraphNode);
				}
			}
		}
		// Empty or null text leaves the Text element alone. An existing Literal is always
		// overwritten and an aspNetText only when its text differs; if neither exists, a Literal
		// is appended.
		bool hasText = this.Text() != null && this.Text() != string.Empty;
		if (hasText)
		{
			bool hasTextNode = node["Text"] != null;
			if (hasTextNode)
			{
				bool hasLiteral = node["Text"]["Literal"] != null;
				if (hasLiteral)
				{
					node["Text"]["Literal"].InnerText = this.Text();
				}
				else
				{
					bool hasAspNetText = node["Text"]["aspNetText"] != null;
					if (hasAspNetText)
					{
						bool textChanged = node["Text"]["aspNetText"].InnerText != this.Text();
						if (textChanged)
						{
							node["Text"]["aspNetText"].InnerText = this.Text();
						}
					}
					else
					{
						XmlNode literalNode = node.OwnerDocument.CreateNode(XmlNodeType.Element, "Literal", string.Empty);
						literalNode.InnerText = this.Text();
						node["Text"].AppendChild(literalNode);
					}
				}
			}
			else
			{
				XmlNode textNode = node.OwnerDocument.CreateNode(XmlNodeType.Element, "Text", string.Empty);
				XmlNode literalNode = textNode.OwnerDocument.CreateNode(XmlNodeType.Element, "Literal", string.Empty);
				literalNode.InnerText = this.Text();
				textNode.AppendChild(literalNode);
				node.AppendChild(textNode);
			}
		}
	}

	/// <summary>
	/// The attribute is created by the node's owner document, since XmlNode accepts only attributes
	/// from its own document.
	/// </summary>
	private void AddAttribute(XmlNode node, string name, string value)
	{
		XmlAttribute xmlAttribute = node.OwnerDocument.CreateAttribute(name);
		xmlAttribute.Value = value;
		node.Attributes.Append(xmlAttribute);
	}

	/// <summary>
	/// Builds the font and colour from a Span element, with defaults of no name, 10 points and
	/// Regular. The style comes from the first attribute present in the order Bold, Italic,
	/// Strikeout, Underline, so only one style is kept.
	/// </summary>
	private void ReadFont(XmlNode node)
	{
		string fontName = string.Empty;
		float size = 10f;
		FontStyle2 style = FontStyle2.Regular;
		bool hasName = node.Attributes["Value"] != null;
		if (hasName)
		{
			fontName = node.Attributes["Value"].Value;
		}
		bool hasSize = node.Attributes["Size"] != null;
		if (hasSize)
		{
			// ashr turns the Size text, such as "12px", into the size value.
			size = this.ashr(node.Attributes["Size"].Value);
		}
		bool isBold = node.Attributes["Bold"] != null;
		if (isBold)
		{
			style = FontStyle2.Bold;
		}
		else
		{
			bool isItalic = node.Attributes["Italic"] != null;
			if (isItalic)
			{
				style = FontStyle2.Italic;
			}
			else
			{
				bool isStrikeout = node.Attributes["Strikeout"] != null;
				if (isStrikeout)
				{
					style = FontStyle2.Strikeout;
				}
				else
				{
					bool isUnderline = node.Attributes["Underline"] != null;
					if (isUnderline)
					{
						style = FontStyle2.Underline;
					}
				}
			}
		}
		bool hasColor = node["Color"] != null;
		if (hasColor)
		{
			XmlNode sourceNode = node["Color"]["Source"];
			bool hasSource = sourceNode != null;
			if (hasSource)
			{
				bool hasSourceValue = sourceNode.Attributes["Text"] != null;
				if (hasSourceValue)
				{
					// The Text value must hold three comma-separated numbers; byte.Parse throws on
					// an entry that is not a number or lies outside 0 to 255, and fewer than three
					// entries raise an IndexOutOfRangeException.
					string[] parts = sourceNode.Attributes["Text"].Value.Split(new char[]
					{
						','
					});
					this.Spacing(new DeviceColor(byte.Parse(parts[0]), byte.Parse(parts[1]), byte.Parse(parts[2])));
				}
			}
		}
		// Standard font names map to Standard14Font members, with "Times Roman Bold" using
		// TimesRoman plus the parsed style. Any other non-empty name becomes a PdfFont2 around a
		// System.Drawing.Font, whose style is cast from FontStyle2 by numeric value.
		bool isStandardFont = fontName == "Times-Roman" || fontName == "Times Roman Bold" || fontName == "Helvetica" || fontName == "Courier" || fontName == "Symbols" || fontName == "Zapf Dingbats";
		if (isStandardFont)
		{
			if (fontName == "Times-Roman" || fontName == "Times Roman Bold")
			{
				this.Font(new StandardFontMetrics(Standard14Font.TimesRoman, size, style));
			}
			else if (fontName == "Helvetica")
			{
				this.Font(new StandardFontMetrics(Standard14Font.Helvetica, size, style));
			}
			else if (fontName == "Courier")
			{
				this.Font(new StandardFontMetrics(Standard14Font.Courier, size, style));
			}
			else if (fontName == "Symbols")
			{
				this.Font(new StandardFontMetrics(Standard14Font.Symbol, size, style));
			}
			else if (fontName == "Zapf Dingbats")
			{
				this.Font(new StandardFontMetrics(Standard14Font.ZapfDingbats, size, style));
			}
		}
		else
		{
			// An empty name leaves the current font in place.
			bool hasFontName = fontName != string.Empty;
			if (hasFontName)
			{
				this.Font(new PdfFont2(new System.Drawing.Font(fontName, size, (System.Drawing.FontStyle)style)));
			}
		}
		// If the font's GetText differs from the requested name, the font is replaced with Times
		// Roman at the parsed size and style. When no Value attribute was present, the current
		// font is compared with the empty name.
		bool nameDiffers = this.Font().GetText() != fontName;
		if (nameDiffers)
		{
			this.Font(new StandardFontMetrics(Standard14Font.TimesRoman, size, style));
		}
	}

	/// <summary>
	/// Null until set; Draw and DrawRotated skip drawing while it is null.
	/// </summary>
	private string text = null;

	/// <summary>
	/// Internal so the rotated drawing can change it for the duration of a call; zero or less stops
	/// Draw from drawing.
	/// </summary>
	internal float thickness = 0f;

	private MeasuredText font;

	private HorizontalAlign3 horizontalAlignment;

	/// <summary>
	/// Middle applies only until ReadXml, which starts from Top.
	/// </summary>
	private VerticalAlign verticalAlignment = VerticalAlign.Middle;

	private Alignment3 borderSide;

	private DeviceColor spacing;

	/// <summary>
	/// Holds the element last passed to ReadXml.
	/// </summary>
	internal System.Xml.XmlNode Node = null;

	/// <summary>
	/// Raw Align string from ReadXml; null means the attribute was absent, and ApplyToXml then
	/// leaves horizontal alignment unwritten.
	/// </summary>
	private string alignText = null;

	/// <summary>
	/// Raw Vertical-Align string from ReadXml; null keeps ApplyToXml from writing vertical
	/// alignment.
	/// </summary>
	private string verticalAlignText = null;

	private System.Drawing.RectangleF bounds = System.Drawing.RectangleF.Empty;

	private PdfPage4 page;

	internal TextElement3 textElement;
}
