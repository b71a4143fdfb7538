/*
 * Turns text into page content and draws point markers. LabelElement keeps its raw text alongside
 * an encoded copy, which is redone for standard-font metrics whenever the text or font changes.
 * Create wraps a page, bounds and transform into an ElementLayout, and Render hands it to
 * TextFlowLayout, whose measured result comes back as a TextRegion; Paint instead draws the
 * encoded copy straight onto a canvas. PointSymbol picks an image, a template or a glyph by its
 * kind, draws it into a new PdfPage3 of its size, and then places that page on the canvas as a
 * form.
 */
using System;
using System.Drawing;

internal class LabelElement : CanvasElement2 {
	private Pen2 fill;
	private CloneableNode format;
	private MeasuredText encoding;
	private Paragraph2 layout;
	internal bool flag;
	/// <summary>
	/// Both copies start empty, so a label from the parameterless constructor never returns null
	/// from Text or EncodedText; encodedText is the copy that gets drawn.
	/// </summary>
	private string text = string.Empty;
	private string encodedText = string.Empty;
	public LabelElement() {
	}
	public LabelElement(string text) {
		if (text == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75625665));
		}
		this.text = text;
		// With no font known yet, the text is encoded as for a standard font; the constructors
		// that take a font redo this once the font is set.
		encodedText = StandardFontMetrics.ToPdfEncoding(text);
	}
	public LabelElement(string text, MeasuredText encoding) : this(text) {
		if (encoding == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75626294));
		}
		this.encoding = encoding;
		// Only standard-font metrics need the conversion; any other font gets the text unchanged.
		if (this.encoding is StandardFontMetrics) {
			encodedText = StandardFontMetrics.ToPdfEncoding(this.text);
			return;
		}
		encodedText = this.text;
	}
	public LabelElement(string text, MeasuredText encoding, Pen2 fill) : this(text, encoding) {
		this.fill = fill;
	}
	public LabelElement(string text, MeasuredText encoding, CloneableNode format) : this(text, encoding) {
		this.format = format;
	}
	public LabelElement(string text, MeasuredText encoding, Pen2 fill, CloneableNode format, Paragraph2 layout) : this(text, encoding, fill) {
		this.format = format;
		this.layout = layout;
	}
	public string Text {
		get {
			return text;
		}
		set {
			if (value == null) {
				throw new ArgumentNullException(StringResolver.Decode(-75623356));
			}
			// A null font counts as standard here, as in the one-argument constructor, so the
			// encoded copy comes out the same whichever order text and font are set.
			if (encoding == null || encoding is StandardFontMetrics) {
				encodedText = StandardFontMetrics.ToPdfEncoding(value);
			} else {
				encodedText = value;
			}
			text = value;
		}
	}
	internal string EncodedText {
		get {
			return encodedText;
		}
	}
	public Pen2 Fill {
		get {
			return fill;
		}
		set {
			fill = value;
		}
	}
	public CloneableNode Format {
		get {
			return format;
		}
		set {
			format = value;
		}
	}
	public MeasuredText Encoding {
		get {
			return encoding;
		}
		set {
			if (value == null) {
				throw new ArgumentNullException(StringResolver.Decode(-75596960));
			}
			encoding = value;
			if (encoding is StandardFontMetrics) {
				if (text != null) {
					encodedText = StandardFontMetrics.ToPdfEncoding(text);
					return;
				}
			}
			// Non-standard fonts take the raw text as it is.
			encodedText = text;
		}
	}
	public Paragraph2 Layout {
		get {
			return layout;
		}
		set {
			layout = value;
		}
	}
	public TextRegion CreateAt(PdfPage4 page, PointF location, ImageDescriptor properties) {
		// An empty size fixes only the location, e.g. location (10, 20) gives bounds (10, 20, 0,
		// 0).
		RectangleF bounds = new RectangleF(location, SizeF.Empty);
		return Create(page, bounds, properties);
	}
	public TextRegion CreateSized(PdfPage4 page, PointF location, float width, ImageDescriptor properties) {
		// Only the width is given, e.g. location (10, 20) and width 200 give bounds (10, 20, 200,
		// 0).
		RectangleF bounds = new RectangleF(location.X, location.Y, width, 0f);
		return Create(page, bounds, properties);
	}
	public TextRegion Create(PdfPage4 page, RectangleF bounds, ImageDescriptor properties) {
		if (page == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75626303));
		}
		ElementLayout area = new ElementLayout();
		area.SetPaint(page);
		area.SetBounds(bounds);
		// A missing properties object is replaced by a default ImageDescriptor, so the layout
		// always has a transform.
		area.SetTransform(properties != null ? properties : new ImageDescriptor());
		// The as cast yields null rather than throwing if an override of Render returns something
		// other than a TextRegion.
		return Render(area) as TextRegion;
	}
	internal CloneableNode EffectiveFormat {
		get {
			if (format == null) {
				// Falls back to the shared black value so drawing always has a format.
				return ColorBrushCache.GetBlack();
			}
			return format;
		}
	}
	protected override void Paint(PageCanvas canvas) {
		if (canvas == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75626276));
		}
		if (Encoding == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75626261));
		}
		// The style goes to the canvas before the string, so it applies to this draw.
		if (GetStyle() != null) {
			canvas.SetFigureElement(GetStyle());
		}
		canvas.DrawString(EncodedText, Encoding, Fill, EffectiveFormat, PointF.Empty, Layout);
	}
	protected override PlacedItem Render(ElementLayout area) {
		if (area == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75626256));
		}
		// A label from the parameterless constructor has no font and fails here until Encoding is
		// set.
		if (Encoding == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75626261));
		}
		TextFlowLayout flow = new TextFlowLayout(this);
		// This direct cast throws InvalidCastException if the measured result is not a TextRegion.
		return (TextRegion)flow.Measure(area);
	}
}
/// <summary>
/// Each content setter also switches kind, so the last content assigned decides what Render draws;
/// setting Kind directly changes the branch but keeps the stored content.
/// </summary>
internal sealed class PointSymbol : Formatting2 {
	private string symbolText;
	private ElementKind kind;
	private ImageSource2 image;
	private PdfPage3 template;
	private SizeF size;
	private MeasuredText encoding;
	public PointSymbol(string symbolText, MeasuredText font) {
		SetFont(font);
		SymbolText = symbolText;
		kind = ElementKind.CustomString;
	}
	public PointSymbol(ElementKind kind) {
		this.kind = kind;
	}
	public PointSymbol(ImageSource2 image) {
		Image = image;
		kind = ElementKind.CustomImage;
	}
	public PointSymbol(PdfPage3 template) {
		Template = template;
		kind = ElementKind.CustomTemplate;
	}
	public PdfPage3 Template {
		get {
			return template;
		}
		set {
			if (value == null) {
				throw new ArgumentNullException(StringResolver.Decode(-75566515));
			}
			template = value;
			kind = ElementKind.CustomTemplate;
		}
	}
	public ImageSource2 Image {
		get {
			return image;
		}
		set {
			if (value == null) {
				throw new ArgumentNullException(StringResolver.Decode(-75633663));
			}
			image = value;
			kind = ElementKind.CustomImage;
		}
	}
	public string SymbolText {
		get {
			return symbolText;
		}
		set {
			if (value == null) {
				throw new ArgumentNullException(StringResolver.Decode(-75665529));
			}
			symbolText = value;
			kind = ElementKind.CustomString;
		}
	}
	public ElementKind Kind {
		get {
			return kind;
		}
		set {
			kind = value;
		}
	}
	internal SizeF Size {
		get {
			return size;
		}
		set {
			size = value;
		}
	}
	internal MeasuredText Encoding {
		get {
			return encoding;
		}
		set {
			encoding = value;
		}
	}
	internal void Render(PageCanvas canvas, PointF location, CloneableNode format, Pen2 fill) {
		PdfPage3 page = new PdfPage3(size);
		// Copies the canvas's current element to the temporary writer before drawing.
		page.GetOrCreateWriter().SetCurrentElement(canvas.GetCurrentElement());
		switch (kind) {
		case ElementKind.CustomImage:
			// The image is inset by 1 on each side: for a 10×10 size it covers (1, 1) to (9, 9),
			// an 8×8 area.
			page.GetOrCreateWriter().DrawImageCore(image, 1f, 1f, size.Width - 2f, size.Height - 2f);
			break;
		case ElementKind.CustomTemplate:
			// A new page is created here, so the current element copied above does not carry over
			// to the template drawing.
			page = new PdfPage3(size);
			page.GetOrCreateWriter().DrawFormCore(template, PointF.Empty, size);
			break;
		default:
			// Every other kind draws the name from SymbolName, shifted by fill.DashScale() on both
			// axes; e.g. 0.5 gives offset (0.5, 0.5), and without a fill it stays at the origin.
			PointF offset = PointF.Empty;
			if (fill != null) {
				offset.X += fill.DashScale();
				offset.Y += fill.DashScale();
			}
			page.GetOrCreateWriter().DrawString(SymbolName(), encoding, fill, format, offset);
			break;
		}
		canvas.DrawForm(page, location);
	}
	internal void RenderFeature(PdfPage4 page, PointF location, CloneableNode format, Pen2 fill) {
		// Draws onto the page's current record through the same path as Render.
		Render(page.GetCurrentRecord(), location, format, fill);
	}
	/// <summary>
	/// Kinds with no case here, including the custom image and template ones, give an empty string.
	/// </summary>
	internal string SymbolName() {
		string name = string.Empty;
		switch (kind) {
		default:
			break;
		case ElementKind.CustomString:
			name = symbolText ?? string.Empty;
			break;
		case ElementKind.Disk:
			name = StringResolver.Decode(-75685075);
			break;
		case ElementKind.Square:
			name = StringResolver.Decode(-75682949);
			break;
		case ElementKind.Asterisk:
			name = StringResolver.Decode(-75684651);
			break;
		case ElementKind.Circle:
			name = StringResolver.Decode(-75685688);
			break;
		}
		return name;
	}
}
