/*
 * Describes a text label that can either be written out as a layout XML element or drawn onto a
 * PDF page. Both WriteXml and Draw read the same text, font, color, alignment and rotation
 * settings. WriteXml also fills in a missing width, height or GetText value, and it keeps those
 * changes on the label. Draw uses GetRotatedSize and GetRotationAngle to turn a quarter-turn
 * rotation into a moved origin, an angle and a layout rectangle. It then draws the text inside a
 * pushed canvas state.
 */
using System.Collections.Generic;
using System.Drawing;

/// <summary>
/// Used to render text to PdfDocument.
/// </summary>
internal sealed class TextElement7 : TextElement3 {
	#region Fields
	private Rotation _rotation;
	private MeasuredText _font;
	private DeviceColor _border;
	private float _width;
	private float _height;
	private HorizontalAlign3 _horizontalAlign;
	private VerticalAlign _verticalAlign;
	internal LayoutContainer children;
	/// <summary>
	/// Starts as an empty string rather than null, but the Text setter accepts any value, including
	/// null.
	/// </summary>
	private string _text = string.Empty;
	#endregion

	#region Constructors
	/// <summary>
	/// Defaults to 10-point Helvetica from the standard 14 fonts. Width and Height stay 0 until
	/// WriteXml replaces them with the measured text size.
	/// </summary>
	public TextElement7() {
		SetText(string.Empty);
		Font = new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular);
	}

	public TextElement7(string text) {
		Text = text;
		Font = new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular);
	}

	public TextElement7(string text, float width, float height) {
		Text = text;
		Font = new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular);
		Width = width;
		Height = height;
	}

	/// <summary>
	/// The font is stored as given, so a null font is kept and no Helvetica default is applied. The
	/// GetText value is reset to empty, which lets WriteXml generate one.
	/// </summary>
	public TextElement7(string text, MeasuredText font) {
		_font = font;
		Text = text;
		SetText(string.Empty);
	}

	public TextElement7(string text, MeasuredText font, float width, float height) {
		_font = font;
		Text = text;
		SetText(string.Empty);
		Width = width;
		Height = height;
	}
	#endregion

	#region Properties
	/// <summary>
	/// Gets or sets the horizontal alignment of the text.
	/// </summary>
	public HorizontalAlign3 Style {
		get { return _horizontalAlign; }
		set { _horizontalAlign = value; }
	}

	/// <summary>
	/// Gets or sets the vertical alignment of the text.
	/// </summary>
	public VerticalAlign Margin {
		get { return _verticalAlign; }
		set { _verticalAlign = value; }
	}

	/// <summary>
	/// Gets or sets the text of the label.
	/// </summary>
	public string Text {
		get { return _text; }
		set { _text = value; }
	}

	/// <summary>
	/// Gets or sets the rotation of the label.
	/// </summary>
	public Rotation Rotation {
		get { return _rotation; }
		set { _rotation = value; }
	}

	/// <summary>
	/// Gets or sets the font of the label.
	/// </summary>
	public MeasuredText Font {
		get { return _font; }
		set { _font = value; }
	}

	/// <summary>
	/// Gets or sets the text color. An empty color is ignored.
	/// </summary>
	public DeviceColor Border {
		get { return _border; }
		set {
			// An empty color is ignored, so once a color is set it cannot be cleared back to empty
			// through this setter.
			if (value != DeviceColor.GetEmpty()) {
				_border = value;
			}
		}
	}

	/// <summary>
	/// Gets or sets the width of the label.
	/// </summary>
	public float Width {
		get { return _width; }
		set { _width = value; }
	}

	/// <summary>
	/// Gets or sets the height of the label.
	/// </summary>
	public float Height {
		get { return _height; }
		set { _height = value; }
	}
	#endregion

	#region Methods
	/// <summary>
	/// Writes the label as an XML element.
	/// </summary>
	/// <param name="writer"></param>
	internal void WriteXml(XmlDocumentWriter writer) {
		// The text is measured first so that a size of zero or less can be replaced. For example,
		// a label with Width 0 whose text measures 42 x 12 gets Width 42, and it keeps that width
		// for later Draw calls.
		SizeF textSize = Font.MeasureText(_text);

		if (Height <= 0f) {
			Height = textSize.Height;
		}

		if (Width <= 0f) {
			Width = textSize.Width;
		}

		// An empty GetText value is replaced by a decoded prefix plus the writer's running
		// counter. With the counter at 3, the value becomes the prefix followed by "3", and the
		// counter moves to 4, so each unnamed label gets its own value.
		if (GetText() == string.Empty) {
			string prefix = StringResolver.Decode(-75634531);
			SetText(prefix + (writer.ElementCounter++).ToString());
		}

		// The start element and its attribute must be written before the orientation, spacing,
		// text, font, margin and alignment output nested inside it. The final WriteEndElement
		// closes the element.
		writer.CurrentWriter.WriteStartElement(StringResolver.Decode(-75951933));
		writer.CurrentWriter.WriteAttributeString(StringResolver.Decode(-75667581), GetText());
		writer.WriteOrientation(Rotation, GetOwner(), false);
		writer.WriteSpacing(Height, Width, 0f, 0f);

		Dictionary<string, string> attributes = new Dictionary<string, string>();
		writer.WriteElement(StringResolver.Decode(-75951384), attributes, null);
		writer.WriteCountedText(_text, 0);
		writer.WriteFont(Font, Border);
		writer.WriteMargins(GetFormat());
		writer.WriteAlignment(_verticalAlign, _horizontalAlign);
		writer.CurrentWriter.WriteEndElement();
	}

	/// <summary>
	/// Draws the label on the page inside the given bounds.
	/// </summary>
	/// <param name="page"></param>
	/// <param name="bounds"></param>
	internal void Draw(PdfPage4 page, RectangleF bounds) {
		PageCanvas g;
		Paragraph2 paragraph = new Paragraph2();
		paragraph.SetVerticalAlignment((VerticalAlignment)Margin);
		paragraph.SetAlignment(MapAlignment(Style));

		CloneableNode brush = ColorBrushCache.GetBlack();

		// The cached black brush is kept unless the color is non-empty and has at least one
		// channel above zero. Pure black therefore reuses the cached brush instead of building a
		// ColorStyle.
		if (Border != DeviceColor.GetEmpty()) {
			DeviceColor color = Border;

			if (color.GetRedNormalized() != 0f || color.GetGreenNormalized() != 0f || color.GetBlueNormalized() != 0f) {
				brush = new ColorStyle(Border);
			}
		}

		SizeF sizef2 = GetRotatedSize();

		// The area comes from the rotated size, not from the size of bounds, inset by the format
		// margins. For example, Width 100, Height 20, Rotation 90 and all margins 2 give a rotated
		// size of 20 x 100 and a layout size of 16 x 96, placed at the bounds location plus (2,
		// 2).
		RectangleF layoutArea = new RectangleF(new PointF(bounds.Location.X + GetFormat().Left, bounds.Location.Y + GetFormat().Top), new SizeF(sizef2.Width - (GetFormat().Right + GetFormat().Left), sizef2.Height - (GetFormat().Top + GetFormat().Bottom)));

		g = page.GetCurrentRecord();
		// The origin move and rotation below happen inside PushState and PopState, so they do not
		// carry over to later drawing on the same page.
		g.PushState();

		if (Font != null) {
			Font.MeasureText(Text);
		}

		g.MoveTo(layoutArea.X, layoutArea.Y);
		// The canvas is moved to the layout corner and given the negated angle. The text rectangle
		// below is therefore expressed relative to that rotated origin.
		g.SetLeading(-GetRotationAngle());

		RectangleF layoutArea2 = RectangleF.Empty;
		// Each case places the rectangle so that rotating it by the angle brings it back over the
		// layout area. The 90 and 270 cases swap width and height. Any other angle leaves the
		// rectangle empty.
		switch (GetRotationAngle()) {
		case 180:
			layoutArea2 = new RectangleF(-(layoutArea.Width), -(layoutArea.Height), layoutArea.Width, layoutArea.Height);
			break;

		case 90:
			layoutArea2 = new RectangleF(-(layoutArea.Height), 0, layoutArea.Height, layoutArea.Width);
			break;

		case 270:
			layoutArea2 = new RectangleF(0, -(layoutArea.Width), layoutArea.Height, layoutArea.Width);
			break;

		case 0:
			layoutArea2 = new RectangleF(0, 0, layoutArea.Width, layoutArea.Height);
			break;
		}

		g.DrawString(Text, Font, brush, layoutArea2, paragraph);
		g.PopState();
	}

	/// <summary>
	/// Gets the rotation angle in degrees.
	/// </summary>
	/// <returns></returns>
	private int GetRotationAngle() {
		// Rotation values other than the three quarter turns, including the default, give 0.
		int angle = 0;

		switch (Rotation) {
		case Rotation.RotateAngle180:
			angle = 180;
			break;

		case Rotation.RotateAngle270:
			angle = 270;
			break;

		case Rotation.RotateAngle90:
			angle = 90;
			break;
		}

		return angle;
	}

	/// <summary>
	/// Gets the size of the label with width and height swapped for quarter turns.
	/// </summary>
	/// <returns></returns>
	internal SizeF GetRotatedSize() {
		// For example, a 100 x 20 label turned 90 or 270 degrees takes up 20 x 100 on the page.
		if (Rotation == Rotation.RotateAngle270 || Rotation == Rotation.RotateAngle90) {
			return new SizeF(Height, Width);
		}

		return new SizeF(Width, Height);
	}

	/// <summary>
	/// Creates a shallow copy of the label.
	/// </summary>
	/// <returns></returns>
	public object Clone() {
		// The copy shares the font, the children container and other reference fields with the
		// original.
		return MemberwiseClone();
	}
	#endregion
}
