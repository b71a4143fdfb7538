/// <summary>
/// Keeps a border's style and width in a property dictionary that Provide returns as the PDF
/// object, so each setter writes its value into that dictionary at once. The constructor seeds the
/// dictionary with one fixed name entry and with "PBStyle" for the default style. "PBWhole" only
/// appears after Width(int) is called, even though the width field starts at 1. StyleName maps any
/// style it does not list to "Solid".
/// </summary>
internal sealed class BorderSettings : ISource {
	private BorderStyle2 style;

	private int width = 1;

	private PropertyBag3 dictionary = new PropertyBag3();

	public BorderSettings() {
		dictionary.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75574190)));
		dictionary.SetKeyText("PBStyle", StyleName(style));
	}

	public int Width() {
		return width;
	}

	public void Width(int whole) {
		width = whole;
		dictionary.SetInt("PBWhole", width);
	}

	public BorderStyle2 Style() {
		return style;
	}

	public void Style(BorderStyle2 value) {
		style = value;
		dictionary.SetKeyText("PBStyle", StyleName(style));
	}

	private string StyleName(BorderStyle2 style) {
		switch ( style ) {
		default:
			return "Solid";
		case BorderStyle2.Beveled:
			return "Beveled";
		case BorderStyle2.Dashed:
			return "Dashed";
		case BorderStyle2.Inset:
			return "Inset";
		case BorderStyle2.Underline:
			return "Underline";
		}
	}

	public PdfObject2 Provide() {
		return dictionary;
	}
}
