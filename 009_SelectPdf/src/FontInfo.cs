/*
 * Records a text font's name, size, style and kind when constructed, and lets a caller replace the
 * font stored in the owning page element's resources. The kind is Standard for standard metrics
 * and TrueType for a PdfFont2 that is not in Unicode mode. Everything else counts as
 * TrueTypeEmbedded, which Apply rejects. Apply rebuilds a PdfFont2 from its TrueType name or from
 * its system font. It then stores the new font under the resource name found by FindResourceName,
 * after removing the old entry under that name.
 */
using System;
using System.Collections.Generic;
using System.Text;

public sealed class FontInfo
{
	private string fontName;

	private float size;

	private FontStyle2 encoding;

	private eso fontType;

	private MeasuredText source;

	private PageElement element;

	private string cacheKey;

	public FontInfo(MeasuredText font, PageElement fonts)
	{
		Initialize(font, fonts);
	}

	internal MeasuredText Source()
	{
		var result = source;
		return result;
	}

	public string FontName()
	{
		var result = fontName;
		return result;
	}

	public float Size()
	{
		var result = size;
		return result;
	}

	public FontStyle2 Encoding()
	{
		var result = encoding;
		return result;
	}

	public eso FontType()
	{
		var result = fontType;
		return result;
	}

	internal string CacheKey()
	{
		if (this.cacheKey == null)
		{
			this.cacheKey = FindResourceName();
		}

		return FindResourceName();
	}

	public void Apply(MeasuredText font)
	{
		EnsureNotEmbedded();
		MeasuredText item = font;
		ImageResourceCache resources = element.__nb507e7ba8e4e38eddee13c9a();
		// Fonts that aren't PdfFont2 are stored as given.
		if (font is PdfFont2 truetype2)
		{
			System.Drawing.Font font2 = truetype2.GetSystemFont();
			string trueTypeName = truetype2.GetTrueTypeName();
			// The TrueType name is used only when no system font is available.
			if (font2 == null && trueTypeName != null)
			{
				item = new PdfFont2(trueTypeName, font.GetBaseSize(), true);
			}
			else
			{
				item = new PdfFont2(font2, true, true, false);
			}
		}
		// Without a resource cache, Apply changes nothing and raises no error.
		if (resources != null && item != null)
		{
			PdfName key = resources.arpt(CacheKey());
			// The old resource is removed before storing, so the key ends up holding only the new
			// font.
			resources.RemoveResource(key.GetName());
			resources.StoreContentResource(item, key);
		}
	}

	private void Initialize(MeasuredText font, PageElement fonts)
	{
		this.element = fonts;
		this.source = font;
		fontName = font.GetText();
		size = font.GetBaseSize();
		this.encoding = font.GetFont();
		if (font is StandardFontMetrics)
		{
			fontType = eso.Standard;
		}
		else if (font is PdfFont2 trueType && !trueType.IsUnicodeMode())
		{
			fontType = eso.TrueType;
		}
		else
		{
			fontType = eso.TrueTypeEmbedded;
		}
	}

	/// <summary>
	/// Returns the first resource-map entry whose property value, with its leading '/' removed,
	/// equals the font name or the source name. The returned name also has its leading '/' removed.
	/// With no match, the result is an empty string.
	/// </summary>
	private string FindResourceName()
	{
		KeyValuePair<PdfObject2, PdfName> kvp = default(KeyValuePair<PdfObject2, PdfName>);
		string result = string.Empty;
		foreach (KeyValuePair<PdfObject2, PdfName> item in element.__nb507e7ba8e4e38eddee13c9a().LoadResourceMap())
		{
			kvp = item;
			var trimStart = (kvp.Key as PropertyBag3).GetValue(StringResolver.Decode(-75528016)).ToString().TrimStart('/');
			if (!(trimStart == FontName()) && !(trimStart == Source().GetName()))
			{
				continue;
			}
			result = kvp.Value.ToString();
			break;
		}
		return result.TrimStart('/');
	}

	private void EnsureNotEmbedded()
	{
		if (FontType() == eso.TrueTypeEmbedded)
		{
			throw new FontException(StringResolver.Decode(-75598835));
		}
	}
}
