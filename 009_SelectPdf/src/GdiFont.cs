/*
 * Wraps a System.Drawing Font and turns it into PDF font data. The constructor sets the base font
 * name and size, then LoadFrom calls SetFromFont. SetFromFont selects a scaled copy of the font
 * into the device context of a 1x1 bitmap and reads the outline text metrics and per-character
 * widths. SetupWidths then builds the font descriptor once, optionally a composite font record,
 * and trims the width table. MeasureChar, Ascent, Descent and LineHeight scale these
 * thousandth-of-an-em metrics by the current size, so they depend on SetFromFont having run first.
 * WriteDescriptors adds the font file, first/last char and widths entries, each only when its name
 * is not already present.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;

internal sealed class GdiFont : FontBase
{
	#region Fields
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	Font font;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	string baseFontName;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	int[] widths;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	FontFamily2 outlineTextMetrics;

	/// <summary>
	/// Character range the widths table covers; MeasureChar indexes widths by character code minus
	/// the first char.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	int firstChar;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	int lastChar;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	PdfElement2 fontDescriptor;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	float lineHeight;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	float minX;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	static readonly Encoding StandardFontTextEncoding = Encoding.GetEncoding("Windows-1252");

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	static string[] cstr;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	static int[] typeGlyphsByCharCode;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	Graphics graphics = Graphics.FromImage(new Bitmap(1, 1));
	#endregion Fields

	#region Methods

	public GdiFont()
		: base()
	{
	}

	/// <summary>
	/// Throws on a null font; sets the name and size but leaves the metrics and widths empty until
	/// LoadFrom runs.
	/// </summary>
	public GdiFont(Font font)
		: this()
	{
		if (font == null)
			throw new Exception(StringResolver.Decode(-75901179));

		this.font = font;

		// give it a base font name
		baseFontName = ComputeBaseFontName(this.font);

		FontSize(this.font.SizeInPoints);
	}

	public Font GetFont()
	{
		return font;
	}

	public string GetFontSpec()
	{
		TypeConverter converter = TypeDescriptor.GetConverter(font);
		return converter.ConvertToInvariantString(font);
	}

	/// <summary>
	/// Uses the invariant culture, so a string from GetFontSpec parses the same under any locale;
	/// only the font is replaced, not the cached name, size or widths.
	/// </summary>
	public void ParseFont(string value)
	{
		TypeConverter converter = TypeDescriptor.GetConverter(typeof(Font));
		font = (Font)converter.ConvertFromInvariantString(value);
	}

	public override bool IsItalic()
	{
		return font.Italic;
	}

	public override bool IsBold()
	{
		return font.Bold;
	}

	public bool IsItalic2()
	{
		return font.Italic;
	}

	public bool IsBold2()
	{
		return font.Bold;
	}

	private TextMetric GetTextMetrics()
	{
		return outlineTextMetrics.otmTextMetrics;
	}

	private bool HasSpecialEncoding()
	{
		return GetTextMetrics().tmCharSet == 2;
	}

	private bool HasAllLatinCharSet()
	{
		return (GetTextMetrics().tmPitchAndFamily & 0x01) != 0x01;
	}

	private bool IsDecorative()
	{
		return (GetTextMetrics().tmPitchAndFamily & 0x40) == 0x40;
	}

	private bool IsModern()
	{
		return (GetTextMetrics().tmPitchAndFamily & 0x20) == 0x20;
	}

	private bool HasCustomSerif()
	{
		return GetPanoseNumber().bProportion == 9;
	}

	private Panose GetPanoseNumber()
	{
		return outlineTextMetrics.otmPanoseNumber;
	}

	private int GetFirstChar()
	{
		return GetTextMetrics().tmFirstChar;
	}

	private int GetLastChar()
	{
		return GetTextMetrics().tmLastChar;
	}

	protected int GetFirstCharIndex()
	{
		return firstChar;
	}

	protected void SetFirstChar(int value)
	{
		if (firstChar != value)
			firstChar = value;
	}

	protected int GetLastCharIndex()
	{
		return lastChar;
	}

	protected void SetLastChar(int value)
	{
		if (lastChar != value)
			lastChar = value;
	}

	protected PdfElement2 GetFontDescriptor()
	{
		return fontDescriptor;
	}

	protected void SetFontDescriptor(PdfElement2 value)
	{
		if (fontDescriptor != value)
			fontDescriptor = value;
	}

	/// <summary>
	/// Adds bit values into the descriptor flags; the 4 and 32 bits exclude each other because both
	/// test HasSpecialEncoding. Example: bit 0x01 clear, not modern, not special, not decorative,
	/// italic gives 1 + 2 + 32 + 64 = 99.
	/// </summary>
	int GetFontProperties()
	{
		int properties = 0;

		// PitchAndFamily
		if (HasAllLatinCharSet())
			properties += 1;
		if (!IsModern())
			properties += 2;
		if (HasSpecialEncoding())
			properties += 4;
		if (IsDecorative())
			properties += 8;
		if (!HasSpecialEncoding())
			properties += 32;

		// Italic
		if (font.Italic)
			properties += 64;

		return properties;
	}

	/// <summary>
	/// Horizontal extent comes from the outline font box and vertical extent from the Mac descent
	/// up to the Mac ascent plus line gap; left -50 and right 1000 give a width of 1050.
	/// </summary>
	System.Drawing.Rectangle GetFontBox()
	{
		int fMinX = outlineTextMetrics.otmrcFontBox.left;
		int fMaxX = outlineTextMetrics.otmrcFontBox.right;
		int fMinY = outlineTextMetrics.otmMacDescent;
		int fMaxY = outlineTextMetrics.otmMacAscent + (int)outlineTextMetrics.otmMacLineGap;

		return new System.Drawing.Rectangle(fMinX, fMinY, fMaxX - fMinX, fMaxY - fMinY);
	}

	protected internal override float Ascent()
	{
		// Metrics are read at 1000 device units per em (see SetFromFont), so 0.001 times the point
		// size gives points: an ascent of 900 at 12 pt gives 10.8.
		return outlineTextMetrics.otmMacAscent * 0.001f * FontSize();
	}

	protected internal override float Descent()
	{
		// otmMacDescent is signed, and the result keeps that sign.
		return outlineTextMetrics.otmMacDescent * 0.001f * FontSize();
	}

	protected internal override float Spacing()
	{
		return 0;
	}

	internal Encoding GetByteEncoding()
	{
		return StandardFontTextEncoding;
	}

	public override string GetFontSubtypeName()
	{
		return GetFont().FontFamily.Name;
	}

	/// <summary>
	/// Characters outside the table fall back to the descriptor's Width(), or 0 when there is no
	/// descriptor. Example: first char 32, 'A' (65) reads widths[33], and a width of 500 at 10 pt
	/// gives 5.
	/// </summary>
	public override float MeasureChar(char charCode)
	{
		int offset = charCode - GetFirstChar();

		float result = 0;

		if (0 <= offset && offset < GetCharWidths().Length)
			result = GetCharWidths()[offset];
		else if (GetFontDescriptor() != null)
			result = GetFontDescriptor().Width();

		return result * 0.001f * FontSize();
	}

	public override int[] GetCharWidths()
	{
		return widths;
	}

	public override string GetDefaultName()
	{
		return baseFontName;
	}

	public override Font2 CreateFromSource(Document2 document)
	{
		return CreateObject();
	}

	public override Font2 CreateObject()
	{
		EmbeddedFont embeddedFont = new EmbeddedFont(font);
		embeddedFont.FontSize(FontSize());
		return embeddedFont;
	}

	/// <summary>
	/// Compares base font names only, so fonts that differ only in size count as the same; a null
	/// other gives false.
	/// </summary>
	public override bool IsSameAs(FontBase other)
	{
		bool same = false;
		if (other != null)
			same = GetDefaultName() == other.GetDefaultName();
		return same;
	}

	public override float LineHeight()
	{
		return lineHeight * FontSize();
	}

	/// <summary>
	/// Base entries come first; each Add method skips a name that is already present, so repeated
	/// calls add no duplicates.
	/// </summary>
	protected override void WriteDescriptors()
	{
		base.WriteDescriptors();
		AddFontFileEntry();
		AddFirstCharEntry();
		AddLastCharEntry();
		AddWidthsEntry();
	}

	/// <summary>
	/// Builds a new Font from the wrapped font's name, the current FontSize and a style derived
	/// from its Style; with no wrapped font it defers to the base.
	/// </summary>
	public override Font ToGdiFont()
	{
		Font result = null;

		if (GetFont() != null)
		{
			FontStyle style = GetFont().Style;

			if (IsBold())
				style |= FontStyle.Bold;

			if (IsItalic())
				style |= FontStyle.Italic;

			result = new Font(GetFont().Name, FontSize(), style);
		}
		else
		{
			result = base.ToGdiFont();
		}

		return result;
	}

	/// <summary>
	/// SetFromFont runs after the base load, so the subtype, style and size it sets are the values
	/// that remain.
	/// </summary>
	protected internal override void LoadFrom(Document2 document)
	{
		base.LoadFrom(document);

		SetFromFont();
	}

	#region GDI

	[System.Security.SecuritySafeCritical]
	private void SetFromFont()
	{
		SetTrueTypeFormat();

		IsBold((GetFont().Style & FontStyle.Bold) > 0);
		IsItalic((GetFont().Style & FontStyle.Italic) > 0);

		FontSize(font.SizeInPoints);

		baseFontName = ComputeBaseFontName(font);

		// Sets the struct's size field to the same value that is passed as the buffer size below.
		outlineTextMetrics.otmSize = 212u;

		// This point size renders 1000 device pixels per em at this DPI, so the metrics come back
		// in thousandths of an em; at 96 dpi, k is 750.
		float k = 72000f / (float)graphics.DpiX;
		Font f = new Font(font.Name, k, font.Style, GraphicsUnit.Point);

		// The HDC is held until ReleaseHdc; before that, the previous object is selected back and
		// the HFONT is deleted.
		IntPtr viewHandle = graphics.GetHdc();
		IntPtr hdc = viewHandle;
		IntPtr ft = f.ToHfont();
		IntPtr sf = GdiNative.SelectObject(hdc, ft);

		// A nonzero return means success, and only then are the char range, line height and widths
		// taken.
		string error = null;
		bool keep = GdiNative.GetOutlineTextMetrics(hdc, 212, ref outlineTextMetrics) != 0;

		if (keep)
		{
			firstChar = GetTextMetrics().tmFirstChar;
			lastChar = GetTextMetrics().tmLastChar;
			// Example: ascent 891, descent -216 and gap 33 give (891 + 216 + 33) * 0.001 = 1.14.
			lineHeight = (outlineTextMetrics.otmMacAscent - outlineTextMetrics.otmMacDescent + (int)outlineTextMetrics.otmMacLineGap) * 0.001f;
			SetWidths(hdc);
			minX *= 0.001f;
		}
		else
		{
			// FormatMessage allocates the message text and writes its pointer into lpMsgBuf. That
			// pointer is read out, both blocks are freed, and the text is decoded as ASCII.
			IntPtr lpMsgBuf = Marshal.AllocHGlobal(IntPtr.Size);
			uint err = Kernel32.GetLastError();

			var dwFlags = Kernel32.FormatMessageFlags.AllocateBuffer | Kernel32.FormatMessageFlags.FromSystem;

			var pLength = Kernel32.FormatMessage(dwFlags,
				IntPtr.Zero,
				err,
				0,
				lpMsgBuf,
				4, IntPtr.Zero);

			IntPtr messageBuffer = Marshal.ReadIntPtr(lpMsgBuf);
			Marshal.FreeHGlobal(lpMsgBuf);
			lpMsgBuf = messageBuffer;
			var pBuffer = new byte[pLength];
			Marshal.Copy(lpMsgBuf, pBuffer, 0, (int)pLength);
			Marshal.FreeHGlobal(lpMsgBuf);
			error = Encoding.ASCII.GetString(pBuffer);
		}

		GdiNative.SelectObject(hdc, sf);
		GdiNative.DeleteObject(ft);
		graphics.ReleaseHdc(viewHandle);

		f.Dispose();

		if (error != null)
			throw new Exception(error);

		// Runs after the HDC has been released; a failure has already thrown above.
		SetupWidths();
	}

	/// <summary>
	/// Sizes widths to lastChar - firstChar + 1 entries, so 32..255 gives 224. On NT platforms,
	/// GetCharWidth fills the whole table in one call, and ABC widths are then queried one
	/// character at a time to track minX.
	/// </summary>
	[System.Security.SecuritySafeCritical]
	void SetWidths(IntPtr hdc)
	{
		// create widths array
		int chars = lastChar - firstChar + 1;
		widths = new int[chars];

		AbcWidths abcWidths = default(AbcWidths);

		int s = firstChar;

		if (System.Environment.OSVersion.Platform >= PlatformID.Win32NT)
		{
			GdiNative.GetCharWidth(hdc, GetFirstCharIndex(), GetLastCharIndex(), widths);

			for (int i = 0; i < chars; i++)
			{
				if (GdiNative.GetCharABCWidths(hdc, s, s, ref abcWidths))
				{
					minX = Math.Max(minX, Math.Abs(abcWidths.abcA));
				}
				s++;
			}
			return;
		}

		// Fallback path: each entry takes the text extent of fill, with the same minX tracking per
		// character.
		Size sz = Size.Empty;
		for (int i = 0, c = widths.Length; i < c; i++)
		{
			string fill = ((char)(GetFirstCharIndex() + i)).ToString();
			GdiNative.GetTextExtentPoint(hdc, fill, fill.Length, ref sz);
			widths[i] = sz.Width;
			if (GdiNative.GetCharABCWidths(hdc, s, s, ref abcWidths))
			{
				minX = Math.Max(minX, Math.Abs(abcWidths.abcA));
			}
			s++;
		}
	}

	/// <summary>
	/// Runs once, because an existing descriptor skips all the work.
	/// </summary>
	void SetupWidths()
	{
		if (GetFontDescriptor() == null)
		{
			PdfElement2 rec = CreateFontDescriptor();

			if (font.GdiCharSet == 128)
			{
				rec.WriteAttributes(new NamedAction());
				rec.Resource().Name(BuildPanoseStyle());
			}
			var f = GetFirstChar();
			var l = GetLastChar();
			// When HasAllLatinCharSet is true, the range collapses to the first char and
			// GetWidths(true) keeps only widths[0]; with f = 32, first and last are both 32.
			l = HasAllLatinCharSet() ? f : l;

			// Charset 128 gets a composite font record; any other font whose name differs from the
			// resolved string gets WinAnsi encoding.
			if (font.GdiCharSet == 128)
			{
				CreateType0Font(rec);
			}
			else if (font.Name != StringResolver.Decode(-75598736))
			{
				SetEncoding(CMapEncoding.WinAnsiEncoding);
			}

			// The descriptor is stored here, so a later SetupWidths call returns early.
			SetFontDescriptor(rec);
			SetFirstChar(f);
			SetLastChar(l);
			// get the widths
			widths = GetWidths(f == l);
		}
	}

	/// <summary>
	/// Letters and digits pass through as single chars, and any other byte goes through the
	/// resolved format string. Bytes above 127 are tested as their Unicode char values, so an
	/// accented letter stays unescaped.
	/// </summary>
	string ToHexString(string text)
	{
		if (text == null)
			throw new Exception(StringResolver.Decode(-75901179));

		StringBuilder builder = new StringBuilder();

		byte[] bytes = GetByteEncoding().GetBytes(text);

		for (int i = 0; i < bytes.Length; i++)
		{
			byte c = bytes[i];
			if (IsWordByte(c))
			{
				builder.Append((char)c);
			}
			else
			{
				builder.AppendFormat(StringResolver.Decode(-75599900), c);
			}
		}

		return builder.ToString();
	}

	int[] GetWidths(bool single)
	{
		if (!single)
			return widths;

		return new int[] { widths[0] };
	}

	/// <summary>
	/// All-Latin fonts copy typeGlyphsByCharCode. Tables over 194 entries become two sub-arrays:
	/// one starting with tmFirstChar - 29 followed by widths[2..95], the other holding
	/// widths[130..193], which the threshold keeps in range. Shorter tables list every width flat.
	/// </summary>
	PdfArray GetCidWidths()
	{
		PdfArray arrayObject = new PdfArray();

		if (HasAllLatinCharSet())
		{
			FixedValue[] glyphValues = FixedValue.CreateArray(typeGlyphsByCharCode);
			arrayObject.AddRange(glyphValues);
			return arrayObject;
		}

		if (widths.Length > 194)
		{
			PdfArray subArrayObject = new PdfArray();
			FixedValue value = FixedValue.Create(GetTextMetrics().tmFirstChar - 29);
			subArrayObject.AddItem(value);
			for (int j = 0; j < 94; j++)
			{
				value = FixedValue.Create(widths[j + 2]);
				subArrayObject.AddItem(value);
			}

			arrayObject.AddItem(subArrayObject);

			subArrayObject = new PdfArray();
			for (int i = 0; i < 64; i++)
			{
				value = FixedValue.Create(widths[i + 130]);
				subArrayObject.AddItem(value);
			}

			arrayObject.AddItem(subArrayObject);
		}
		else
		{
			for (int i = 0, l = widths.Length; i < l; i++)
			{
				FixedValue integer = FixedValue.Create(widths[i]);
				arrayObject.AddItem(integer);
			}
		}

		return arrayObject;
	}

	/// <summary>
	/// Builds a CID font record that points at the descriptor, with system info from resolved
	/// strings and rank 2, a number from the font box left plus right, and the CID widths. It
	/// becomes the only descendant of type0Font.
	/// </summary>
	void CreateType0Font(PdfElement2 descriptor)
	{
		if (descriptor == null)
			throw new Exception(StringResolver.Decode(-75901179));

		SerializableRecord cidFont = new SerializableRecord();
		cidFont.SetItem(CidFontSubtype.CIDFontType2);
		cidFont.SetText(baseFontName);
		cidFont.SetRecord(descriptor);

		NamedAttribute systemInfo = new NamedAttribute();
		systemInfo.Name(StringResolver.Decode(-75517990));
		systemInfo.Owner(StringResolver.Decode(-75518901));
		systemInfo.Rank(2);
		cidFont.SetTarget(systemInfo);

		cidFont.SetNumber(outlineTextMetrics.otmrcFontBox.left + outlineTextMetrics.otmrcFontBox.right);
		cidFont.SetValue(GetCidWidths());

		RightsMetadataNode type0Font = new RightsMetadataNode();
		type0Font.SetOwner(baseFontName);

		PdfArray descendants = new PdfArray();
		WrappedSource reference = new WrappedSource(cidFont);
		descendants.AddItem(reference);
		type0Font.SetDetails(descendants);

		// Index is 1 or 3 from the charset test, plus 1 for vertical fonts, giving 1 to 4.
		int index = (HasAllLatinCharSet() ? 1 : 3) + (font.GdiVerticalFont ? 1 : 0);
		type0Font.SetTerms(cstr[index]);
	}

	/// <summary>
	/// Family type, serif style and weight are each formatted with the same resolved format and
	/// followed by one of two markers chosen by HasCustomSerif, all between a resolved prefix and
	/// suffix.
	/// </summary>
	string BuildPanoseStyle()
	{
		StringBuilder builder = new StringBuilder(StringResolver.Decode(-75891265));
		builder.Append(GetPanoseNumber().bFamilyType.ToString(StringResolver.Decode(-75575516)));
		builder.Append(GetPanoseNumber().bSerifStyle.ToString(StringResolver.Decode(-75575516)));
		builder.Append(GetPanoseNumber().bWeight.ToString(StringResolver.Decode(-75575516)));
		builder.Append(HasCustomSerif() ? StringResolver.Decode(-75510831) : StringResolver.Decode(-75510802));
		builder.Append(StringResolver.Decode(-75891382));
		return builder.ToString();
	}

	/// <summary>
	/// Bold fonts get 144 for WriteY and WriteDepth and others get 72. Italic fonts get
	/// otmItalicAngle / 10 (-120 gives -12) and others get 0. WriteName receives the same
	/// ascent-descent-gap total used for lineHeight.
	/// </summary>
	PdfElement2 CreateFontDescriptor()
	{
		PdfElement2 fontDescriptor = new PdfElement2();

		fontDescriptor.WriteAttributes(baseFontName);
		fontDescriptor.WriteOrder(GetFontProperties());
		fontDescriptor.WriteAttributes(GetFontBox());
		fontDescriptor.WriteSpacing(GetTextMetrics().tmAveCharWidth);
		fontDescriptor.WriteY(font.Bold ? 144 : 72);
		fontDescriptor.WriteDepth(font.Bold ? 144 : 72);
		fontDescriptor.WriteOffset(font.Italic ? outlineTextMetrics.otmItalicAngle / 10 : 0);
		fontDescriptor.WriteStride((int)outlineTextMetrics.otmsCapEmHeight);
		fontDescriptor.WriteLines((int)outlineTextMetrics.otmsXHeight);
		fontDescriptor.WriteBounds(outlineTextMetrics.otmAscent);
		fontDescriptor.WriteIndex(outlineTextMetrics.otmDescent);
		fontDescriptor.WriteName(outlineTextMetrics.otmMacAscent - outlineTextMetrics.otmMacDescent + (int)outlineTextMetrics.otmMacLineGap);
		fontDescriptor.WriteKind(GetTextMetrics().tmMaxCharWidth);
		fontDescriptor.WriteAttributes(GetTextMetrics().tmAveCharWidth);

		return fontDescriptor;
	}

	/// <summary>
	/// Appends one suffix for bold-italic, bold or italic, and none for regular fonts; bold-italic
	/// is tested first so it never falls into the bold-only branch.
	/// </summary>
	string ComputeBaseFontName(Font font)
	{
		if (font == null)
			throw new Exception(StringResolver.Decode(-75901179));

		StringBuilder builder = new StringBuilder();
		builder.Append(ToHexString(font.Name));

		if (font.Bold && font.Italic)
			builder.Append(StringResolver.Decode(-75600323));
		else if (font.Bold)
			builder.Append(StringResolver.Decode(-75599933));
		else if (font.Italic)
			builder.Append(StringResolver.Decode(-75599905));

		return builder.ToString();
	}
	#endregion GDI

	protected void SetTrueTypeFormat()
	{
		SetFontSubtype(FontFileFormat.TrueType);
	}

	/// <summary>
	/// char.IsNumber also accepts non-ASCII digits and numeric symbols.
	/// </summary>
	protected bool IsWordChar(char c)
	{
		if (char.IsLetter(c))
			return true;

		return char.IsNumber(c);
	}

	protected bool IsWordByte(byte b)
	{
		char c = (char)b;
		return IsWordChar(c);
	}

	protected void AddFontFileEntry()
	{
		// Skipped when the entry already exists or the subtype is Type0; the descriptor is added
		// wrapped in a WrappedSource.
		if (!ContainsName(StringResolver.Decode(-75518369)) && GetFontSubtype() != FontFileFormat.Type0)
		{
			WrappedSource source = new WrappedSource(GetFontDescriptor());
			AddNamedItem(StringResolver.Decode(-75518369), source);
		}
	}

	protected void AddFirstCharEntry()
	{
		// A first char of 0 is treated as unset and writes no entry; AddLastCharEntry applies the
		// same rule.
		if (!ContainsName(StringResolver.Decode(-75518928)) && GetFirstCharIndex() != 0)
		{
			FixedValue value = new FixedValue((long)GetFirstCharIndex());
			AddNamedItem(StringResolver.Decode(-75518928), value);
		}
	}

	protected void AddLastCharEntry()
	{
		if (!ContainsName(StringResolver.Decode(-75518528)) && GetLastCharIndex() != 0)
		{
			FixedValue value = new FixedValue((long)GetLastCharIndex());
			AddNamedItem(StringResolver.Decode(-75518528), value);
		}
	}

	/// <summary>
	/// GetCharWidths must be non-null here, since its Length is read before any items are created.
	/// </summary>
	protected void AddWidthsEntry()
	{
		if (!ContainsName(StringResolver.Decode(-75518509)))
		{
			FixedValue[] values = new FixedValue[GetCharWidths().Length];
			for (int i = 0, l = GetCharWidths().Length; i < l; i++)
			{
				values[i] = new FixedValue((long)GetCharWidths()[i]);
			}
			PdfArray array = new PdfArray(new ImageFrameCollection(values));
			AddNamedItem(StringResolver.Decode(-75518509), array);
		}
	}
	#endregion Methods
}
