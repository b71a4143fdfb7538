/*
 * Turns a TrueType font, given as raw font data, a System.Drawing font or a font name or path,
 * into the objects that make up an embedded composite font. Loading parses the font once into a
 * font program and a metrics record; later measurement calls read widths from those. Text and
 * glyph calls record which characters and glyphs were used. At write time, WriteTo builds the
 * descriptor, the font file (the full font or a subset), the CID font record and the Unicode map
 * from that record, then adds them as entries before the base writer runs. Only one font source is
 * active at a time, and changing it reloads the font.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security;
using System.Text;
using System.Threading;

namespace Select.Pdf;

internal sealed class EmbeddedFont : FontBase
{
	/// <summary>
	/// Parsed metrics record for the loaded font; it is null until LoadFontData has run.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ViewSettings fontFileInfo;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PdfNameDecoder fontProgram;

	/// <summary>
	/// Set of characters seen by UseCharacters and UseGlyphs; only the keys matter, and null means
	/// nothing has been used yet.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Hashtable usedChars;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string defaultName;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string fontName;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool isVertical;

	/// <summary>
	/// Line height as a multiple of the font size, computed in ReadFont from metrics in thousandths
	/// of an em.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private float lineSpacing;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int leading;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int maxWidth;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PdfElement2 fontDescriptor;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private SerializableRecord cidFont;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private BufferedPayload toUnicodeStream;

	/// <summary>
	/// Glyph ids in ascending order, taken from the Unicode map keys; PrepareEmbedding reads the
	/// last one as the largest.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int[] glyphIds;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Font sourceFont;

	/// <summary>
	/// While true, LoadFontData returns at once, so the Font and FontSettings constructors defer
	/// parsing until LoadFrom or an explicit load.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool isInitializing;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly Encoding encoding;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private FontSettings fontData;

	/// <summary>
	/// Glyph ids passed to UseGlyphs that have no character; each id is stored once and later
	/// mapped to code 32.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ArrayList unmappedGlyphs = new ArrayList();

	static EmbeddedFont()
	{
		// Code page 1252 is given to every BinaryReader below; it only affects char and string
		// reads, not raw byte reads.
		encoding = Encoding.GetEncoding(1252);
	}

	public EmbeddedFont()
	{
	}

	public EmbeddedFont(string fontName)
		: this()
	{
		if (fontName == null)
		{
			throw new Exception(StringResolver.Decode(-75890856));
		}
		if (fontName == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75891367));
		}
		// Unlike the other constructors, this one leaves isInitializing false, so the font is
		// parsed right away.
		SetFontName(fontName);
	}

	public EmbeddedFont(Font font)
		: this()
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		isInitializing = true;
		SetSourceFont(font);
		// Font size is applied after the source is set, and parsing stays deferred because the
		// flag is still set.
		FontSize(font.SizeInPoints);
		isInitializing = false;
	}

	public EmbeddedFont(FontSettings typeface)
		: this()
	{
		if (typeface == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		isInitializing = true;
		SetFontData(typeface);
		FontSize(typeface.GetSize());
		isInitializing = false;
	}

	public bool IsVertical()
	{
		return isVertical;
	}

	public void SetVertical(bool value)
	{
		if (isVertical != value)
		{
			isVertical = value;
		}
	}

	public string GetFontName2()
	{
		return fontName;
	}

	/// <summary>
	/// The three setters keep exactly one source active: each one clears the other two and reloads
	/// the font.
	/// </summary>
	public void SetFontName(string value)
	{
		if (fontName != value)
		{
			fontName = value;
			sourceFont = null;
			fontData = null;
			LoadFontData();
		}
	}

	public Font GetSourceFont()
	{
		return sourceFont;
	}

	public void SetSourceFont(Font value)
	{
		if (sourceFont != value)
		{
			sourceFont = value;
			fontData = null;
			fontName = null;
			FontSize(sourceFont.SizeInPoints);
			LoadFontData();
		}
	}

	public FontSettings GetFontData()
	{
		return fontData;
	}

	public void SetFontData(FontSettings value)
	{
		if (fontData != value)
		{
			fontData = value;
			sourceFont = null;
			fontName = null;
			FontSize(fontData.GetSize());
			LoadFontData();
		}
	}

	public string SerializeFont()
	{
		if (sourceFont == null)
		{
			return null;
		}
		TypeConverter converter = TypeDescriptor.GetConverter(sourceFont);
		return converter.ConvertToInvariantString(sourceFont);
	}

	/// <summary>
	/// Unlike SetSourceFont, this one does not clear fontData or fontName and does not reload the
	/// font.
	/// </summary>
	public void DeserializeFont(string serialized)
	{
		TypeConverter converter = TypeDescriptor.GetConverter(typeof(Font));
		sourceFont = (Font)converter.ConvertFromInvariantString(serialized);
	}

	[SpecialName]
	protected internal override float Ascent()
	{
		// Padding is in thousandths of an em, so a value of 900 at 12 points gives 900 * 0.001 *
		// 12 = 10.8.
		return GetFontFileInfo().Padding() * 0.001f * FontSize();
	}

	[SpecialName]
	protected internal override float Descent()
	{
		return GetFontFileInfo().Offset() * 0.001f * FontSize();
	}

	[SpecialName]
	protected internal override float Spacing()
	{
		return 0f;
	}

	internal PdfNameDecoder GetFontProgram()
	{
		return fontProgram;
	}

	internal void SetFontProgram(PdfNameDecoder value)
	{
		if (fontProgram != value)
		{
			fontProgram = value;
		}
	}

	public ViewSettings GetFontFileInfo()
	{
		return fontFileInfo;
	}

	public void SetFontFileInfo(ViewSettings value)
	{
		if (fontFileInfo != value)
		{
			fontFileInfo = value;
		}
	}

	private Hashtable GetUsedChars()
	{
		return usedChars;
	}

	private void SetUsedChars(Hashtable value)
	{
		if (usedChars != value)
		{
			usedChars = value;
		}
	}

	private ArrayList GetUnmappedGlyphs()
	{
		return unmappedGlyphs;
	}

	protected int GetLeading()
	{
		return leading;
	}

	protected void SetLeading(int value)
	{
		if (leading != value)
		{
			leading = value;
		}
	}

	protected int GetMaxWidth()
	{
		return maxWidth;
	}

	protected void SetMaxWidth(int value)
	{
		if (maxWidth != value)
		{
			maxWidth = value;
		}
	}

	protected PdfElement2 GetFontDescriptor()
	{
		return fontDescriptor;
	}

	protected void SetFontDescriptor(PdfElement2 value)
	{
		if (fontDescriptor != value)
		{
			fontDescriptor = value;
		}
	}

	internal Encoding GetEncoding2()
	{
		return encoding;
	}

	internal BufferedPayload GetToUnicodeStream()
	{
		return toUnicodeStream;
	}

	internal void SetToUnicodeStream(BufferedPayload value)
	{
		if (toUnicodeStream != value)
		{
			toUnicodeStream = value;
		}
	}

	internal int[] GetGlyphIds()
	{
		return glyphIds;
	}

	internal void SetGlyphIds(int[] value)
	{
		glyphIds = value;
	}

	internal SerializableRecord GetCidFont()
	{
		return cidFont;
	}

	internal void SetCidFont(SerializableRecord value)
	{
		if (cidFont != value)
		{
			cidFont = value;
		}
	}

	/// <summary>
	/// Builds the descriptor flag bits from the metrics; for example, Enabled true, Visible true
	/// and Columns 3 give 1 | 4 | 0x40 | 0x40000.
	/// </summary>
	private int GetFontFlags()
	{
		int num = 0;
		if (GetFontFileInfo().Enabled())
		{
			num |= 1;
		}
		num = ((!GetFontFileInfo().Visible()) ? (num | 0x20) : (num | 4));
		if ((GetFontFileInfo().Columns() & 2) != 0)
		{
			num |= 0x40;
		}
		if ((GetFontFileInfo().Columns() & 1) == 0)
		{
			return num;
		}
		return num | 0x40000;
	}

	[SpecialName]
	public override string GetFontSubtypeName()
	{
		// Name precedence is the font data name, then the GDI font name, then the metrics label;
		// the label is also used if reading Name throws.
		if (GetFontData() != null)
		{
			return GetFontData().GetName();
		}
		if (GetSourceFont() != null)
		{
			try
			{
				return GetSourceFont().Name;
			}
			catch
			{
				return GetFontFileInfo().Label();
			}
		}
		return GetFontFileInfo().Label();
	}

	internal FontStyle GetFontStyle()
	{
		if (GetFontData() == null)
		{
			if (GetSourceFont() == null)
			{
				return (FontStyle)GetFontFileInfo().Columns();
			}
			return GetSourceFont().Style;
		}
		return GetFontData().GetStyle();
	}

	[SpecialName]
	public override float LineHeight()
	{
		// With a lineSpacing of 1.2 at 10 points this gives 12.
		return lineSpacing * FontSize();
	}

	public override Font2 CreateFromSource(Document2 writer)
	{
		return CreateObject();
	}

	public override Font2 CreateObject()
	{
		Font2 font = null;
		// The copy uses the same precedence as loading, fontData first, then fontName, then the
		// source font, and keeps the current size.
		font = ((fontData == null) ? ((fontName == null) ? new EmbeddedFont(GetSourceFont()) : new EmbeddedFont(GetFontName2())) : new EmbeddedFont(GetFontData()));
		font.FontSize(FontSize());
		return font;
	}

	public override float MeasureChar(char character)
	{
		// The font program returns widths in thousandths of an em, so 500 at 10 points gives 5.
		float characterWidth = GetFontProgram().qmb(character) * 0.001f;
		return characterWidth * FontSize();
	}

	public int MapCodeToGlyph(int index)
	{
		// Indexes past the end are clamped to the last entry, so with 256 entries an index of 300
		// reads entry 255; negative indexes are not clamped.
		if (index >= GetCharWidths().Length)
		{
			index = GetCharWidths().Length - 1;
		}
		return GetCharWidths()[index];
	}

	public override float MeasureString(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		float num = 0f;
		// Shaping is tried only for a GDI-backed font with non-ASCII text. A failed shape or null
		// indexes falls through to the base measurement.
		if (GetSourceFont() != null && DrawingHelpers.HasNonAsciiChars(text))
		{
			if (TextShaper.TryShape(text, this, false, out var localIndexes))
			{
				if (localIndexes != null)
				{
					int num2 = 0;
					int num3 = localIndexes.Length;
					while (true)
					{
						if (num2 >= num3)
						{
							break;
						}
						// Glyphs the program does not know add nothing; the sum of Depth values is
						// in thousandths and is scaled once after the loop.
						SortKey glyph = GetFontProgram().qmh(localIndexes[num2]);
						if (glyph != null)
						{
							num += glyph.Depth();
						}
						num2++;
					}
					num *= 0.001f * FontSize();
					return num;
				}
			}
		}
		num = base.MeasureString(text);
		return num;
	}

	public override float MeasureGlyphs(ushort[] glyphIds)
	{
		if (glyphIds == null)
		{
			throw new Exception(StringResolver.Decode(-75891356));
		}
		float num = 0f;
		int i = 0;
		int num2 = glyphIds.Length;
		while (true)
		{
			if (i >= num2)
			{
				break;
			}
			int num3 = glyphIds[i];
			// For example, widths of 500 and 600 at 10 points sum to 1100, and 1100 * 0.001 * 10
			// gives 11.
			num += GetFontProgram().qmc(num3);
			i++;
		}
		num *= 0.001f * FontSize();
		return num;
	}

	[SpecialName]
	public override string GetDefaultName()
	{
		return defaultName;
	}

	public override bool IsSameAs(FontBase otherFont)
	{
		EmbeddedFont other = otherFont as EmbeddedFont;
		bool result = false;
		if (other != null)
		{
			// Fonts count as the same when their subtype name and style match; size is not
			// compared.
			result = GetFontSubtypeName() == other.GetFontSubtypeName() && GetFontStyle() == other.GetFontStyle();
		}
		return result;
	}

	[SpecialName]
	public override int[] GetCharWidths()
	{
		return GetFontFileInfo().Selection();
	}

	protected override void WriteDescriptors()
	{
		// The base entries go first. The descriptor, max width and leading helpers skip keys that
		// are already present; the CID font and Unicode helpers do not check.
		base.WriteDescriptors();
		EnsureDescriptorEntry();
		EnsureMaxWidthEntry();
		EnsureLeadingEntry();
		EnsureCidFontEntry();
		EnsureToUnicodeEntry();
	}

	public override void WriteTo(CompressingWriter imageToInclude)
	{
		if (imageToInclude == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}
		// Embedding objects must exist before the base writer serializes the entries, so they are
		// prepared against the target document first.
		PrepareEmbedding(imageToInclude.GetCurrentSink());
		base.WriteTo(imageToInclude);
	}

	public override Font ToGdiFont()
	{
		FontStyle fontStyle = (FontStyle)GetFontFileInfo().Columns();
		if (IsBold())
		{
			fontStyle |= FontStyle.Bold;
		}
		if (IsItalic())
		{
			fontStyle |= FontStyle.Italic;
		}
		return new Font(GetFontFileInfo().Label(), FontSize(), fontStyle);
	}

	protected internal override void ReadFontName(Document2 writer)
	{
		if (GetFontName() == null)
		{
			// A name is generated only once. The unique, escaped name is kept in defaultName and
			// reused for the descriptor and the CID font record.
			defaultName = writer.GenerateUniqueName(GetFontFileInfo().Title());
			defaultName = EscapeFontName(defaultName);
			SetFontName(new ObjectUri(defaultName));
		}
	}

	protected internal override void LoadFrom(Document2 writer)
	{
		// This completes the deferred load from the Font and FontSettings constructors before the
		// base class reads any metrics.
		if (fontFileInfo == null)
		{
			LoadFontData();
		}
		base.LoadFrom(writer);
	}

	public void LoadFontData()
	{
		if (isInitializing)
		{
			return;
		}
		if (GetFontData() != null)
		{
			// Each source is read from a fresh reader at position zero. Precedence is font data,
			// then the installed GDI font, then the name treated as a path.
			using (BinaryReader binary = new BinaryReader(new MemoryStream(GetFontData().GetData())
			{
				Position = 0L
			}, GetEncoding2()))
			{
				ReadFont(binary);
			}
			return;
		}
		if (GetSourceFont() != null)
		{
			using (Stream stream = ReadFontBytes(GetSourceFont()))
			{
				using BinaryReader binary2 = new BinaryReader(stream, GetEncoding2());
				ReadFont(binary2);
				return;
			}
		}
		if (GetFontName2() != null && GetFontName2().Length > 0)
		{
			LoadFromPath(GetFontName2());
		}
	}

	private void ReadFont(BinaryReader reader)
	{
		if (reader == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		ResetFontType();
		// Vertical is set to true only until the metrics are parsed; the last line replaces it
		// with the inverse of Visible.
		SetVertical(value: true);
		if (GetSourceFont() != null)
		{
			IsBold((GetSourceFont().Style & FontStyle.Bold) > (FontStyle)0);
			IsItalic((GetSourceFont().Style & FontStyle.Italic) > (FontStyle)0);
		}
		// Rewinding matters when the stream was read before; non-seekable streams are parsed from
		// wherever they are.
		if (reader.BaseStream.CanSeek)
		{
			reader.BaseStream.Position = 0L;
		}
		SetFontProgram(new PdfNameDecoder(GetEncoding2(), this));
		SetFontFileInfo(GetFontProgram().qmb(reader));
		// For example, Padding 900, Offset -200 and Index 100 give (900 + 200 + 100) * 0.001 =
		// 1.2.
		lineSpacing = (GetFontFileInfo().Padding() - GetFontFileInfo().Offset() + GetFontFileInfo().Index()) * 0.001f;
		SetVertical(!GetFontFileInfo().Visible());
	}

	private void LoadFromPath(string fontPath)
	{
		if (fontPath == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (fontPath.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75891585));
		}
		ResetFontType();
		SetVertical(value: true);
		using (Stream stream = PdfNameDecoder.qmf(fontPath))
		{
			using BinaryReader binary = new BinaryReader(stream, GetEncoding2());
			ReadFont(binary);
		}
	}

	private void BuildCidFont(PdfElement2 descendant)
	{
		// The CID record is built only for the Type0 subtype, which PrepareEmbedding always sets;
		// the Unicode map is built in either case.
		if (GetFontSubtype() == FontFileFormat.Type0)
		{
			SerializableRecord dictionary = new SerializableRecord();
			dictionary.SetItem(CidFontSubtype.CIDFontType2);
			dictionary.SetText(defaultName);
			dictionary.SetRecord(descendant);
			dictionary.SetNumber(1000);
			NamedAttribute systemInfo = new NamedAttribute();
			systemInfo.Name(StringResolver.Decode(-75517990));
			systemInfo.Owner(StringResolver.Decode(-75517994));
			systemInfo.Rank(0);
			dictionary.SetTarget(systemInfo);
			// With no used characters the width array is empty; otherwise the program builds it
			// from the used characters and unmapped glyphs.
			PdfArray array = ((GetUsedChars() == null) ? new PdfArray() : GetFontProgram().qmb(GetUsedChars(), GetUnmappedGlyphs()));
			dictionary.SetValue(array);
			AddCidToGidMap(dictionary);
			SetCidFont(dictionary);
		}
		// An empty or missing set yields null, and BuildToUnicodeMap then returns without making a
		// stream.
		Hashtable widths = ((GetUsedChars() == null || GetUsedChars().Count == 0) ? null : GetFontProgram().qmf(GetUsedChars()));
		BuildToUnicodeMap(widths);
	}

	private void BuildToUnicodeMap(Hashtable widths)
	{
		if (widths == null || widths.Count == 0)
		{
			return;
		}
		BufferedPayload toUnicode = new BufferedPayload();
		toUnicode.SetTransformed(value: false);
		// A second map from the same call supplies the range bounds; unmapped glyphs are added to
		// both with code 32, and entries that fail the int cast are skipped.
		Hashtable hashtable = GetFontProgram().qmf(GetUsedChars());
		if (GetUnmappedGlyphs() != null)
		{
			for (int num = 0; num < GetUnmappedGlyphs().Count; num++)
			{
				try
				{
					int gid = (int)GetUnmappedGlyphs()[num];
					if (!widths.Contains(gid))
					{
						widths[gid] = 32;
						hashtable[gid] = 32;
					}
				}
				catch
				{
				}
			}
		}
		int[] array = (int[])new ArrayList(widths.Keys).ToArray(typeof(int));
		Array.Sort(array);
		ArrayList arrayList = new ArrayList(hashtable.Keys.Count);
		arrayList.AddRange(hashtable.Keys);
		object[] array2 = arrayList.ToArray();
		Array.Sort(array2);
		// The sorted keys give the range, so keys {3, 65, 200} give a low of 3 and a high of 200.
		int lowCode = (int)array2.GetValue(0);
		int highCode = (int)array2.GetValue(arrayList.Count - 1);
		string text = DrawingHelpers.FormatHexCode(lowCode) + DrawingHelpers.FormatHexCode(highCode) + StringResolver.Decode(-75751888);
		StringBuilder stringBuilder = new StringBuilder(StringResolver.Decode(-75600701) + text + StringResolver.Decode(-75600873));
		int num2 = 0;
		for (int i = 0; i < array.Length; i++)
		{
			if (num2 == 0)
			{
				if (i != 0)
				{
					stringBuilder.Append(StringResolver.Decode(-75600835));
				}
				// Entries are written in blocks of at most 100, each headed by its count; 250 ids
				// give blocks of 100, 100 and 50, with a separator before each block after the
				// first.
				num2 = Math.Min(100, array.Length - i);
				stringBuilder.Append(num2.ToString() + StringResolver.Decode(-75891430));
			}
			num2--;
			int num3 = array[i];
			stringBuilder.AppendFormat(StringResolver.Decode(-75600427), num3, (int)widths[num3]);
		}
		stringBuilder.Append(StringResolver.Decode(-75600504));
		toUnicode.WriteString(stringBuilder.ToString());
		SetToUnicodeStream(toUnicode);
		// The sorted keys are kept for the glyph bitmap in PrepareEmbedding.
		SetGlyphIds(array);
	}

	internal void UseCharacters(string text)
	{
		if (GetUsedChars() == null)
		{
			SetUsedChars(new Hashtable());
		}
		for (int i = 0; i < text.Length; i++)
		{
			char key = text[i];
			// Repeated characters overwrite the same key, so the table acts as a set.
			GetUsedChars()[key] = 1;
		}
	}

	internal void UseGlyphs(ushort[] glyphIds)
	{
		if (glyphIds == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (GetUsedChars() == null)
		{
			SetUsedChars(new Hashtable());
		}
		for (int i = 0; i < glyphIds.Length; i++)
		{
			ushort num = glyphIds[i];
			SortKey glyph = GetFontProgram().qmh(num);
			if (glyph != null)
			{
				// A known glyph is recorded through its character, so subsetting and mapping work
				// from characters; unknown ids go to the unmapped list.
				char key = (char)glyph.Tag();
				GetUsedChars()[key] = 1;
			}
			else if (GetUnmappedGlyphs() != null && !GetUnmappedGlyphs().Contains((int)num))
			{
				GetUnmappedGlyphs().Add((int)num);
			}
		}
	}

	private MemoryStream BuildFontFile(bool embedFull)
	{
		byte[] buffer = null;
		// When no text was used, the font file is empty. Otherwise embedFull copies the whole font
		// and false passes the used set to the program to build a smaller file.
		if (GetUsedChars() == null)
		{
			buffer = new byte[0];
		}
		else if (GetFontData() != null)
		{
			using BinaryReader binary = new BinaryReader(new MemoryStream(GetFontData().GetData())
			{
				Position = 0L
			}, GetEncoding2());
			if (embedFull)
			{
				buffer = ReadAllBytes(binary);
			}
			else
			{
				buffer = GetFontProgram().qmb(binary, GetUsedChars(), false, GetUnmappedGlyphs());
			}
		}
		else if (GetSourceFont() != null)
		{
			using (Stream stream = ReadFontBytes(GetSourceFont()))
			{
				using BinaryReader binary2 = new BinaryReader(stream, GetEncoding2());
				if (embedFull)
				{
					buffer = ReadAllBytes(binary2);
				}
				else
				{
					buffer = GetFontProgram().qmb(binary2, GetUsedChars(), false, GetUnmappedGlyphs());
				}
			}
		}
		else if (GetFontName2() != null)
		{
			buffer = GetFontProgram().qmb(GetFontName2(), GetUsedChars(), false, GetUnmappedGlyphs());
		}
		MemoryStream memoryStream = new MemoryStream();
		memoryStream.Write(buffer, 0, buffer.Length);
		return memoryStream;
	}

	private byte[] ReadAllBytes(BinaryReader reader)
	{
		using MemoryStream memoryStream = new MemoryStream();
		// Reads in 4096-byte chunks until Read returns zero, so it works on streams of unknown
		// length.
		byte[] array = new byte[4096];
		int num;
		while ((num = reader.Read(array, 0, array.Length)) != 0)
		{
			memoryStream.Write(array, 0, num);
		}
		return memoryStream.ToArray();
	}

	private void PrepareEmbedding(Document2 writer)
	{
		ReadFontName(writer);
		PdfElement2 descriptor = BuildFontDescriptor();
		SetFontSubtype(FontFileFormat.Type0);
		SetMaxWidth(0);
		SetLeading(0);
		SetFontDescriptor(descriptor);
		SetEncoding(CMapEncoding.IdentityH);
		// The Selected flag in the metrics decides between full embedding and a subset.
		MemoryStream fontFile = BuildFontFile(GetFontFileInfo().Selected());
		descriptor.abzw(new BufferedPayload());
		descriptor.PrimaryReference().SetBuffer(fontFile);
		// This must run after the font file is attached, because the CID record refers to the
		// descriptor built above.
		BuildCidFont(descriptor);
		// The glyph bitmap is skipped for the Pdf_A_2b conformance level and when no glyph ids
		// were collected.
		if (writer.GetConformanceLevel() == PdfConformance2.Pdf_A_2b || GetGlyphIds() == null || GetGlyphIds().Length == 0)
		{
			return;
		}
		descriptor.acaa(new BufferedPayload());
		byte[] array = null;
		array = new byte[GetGlyphIds()[GetGlyphIds().Length - 1] / 8 + 1];
		int i;
		for (i = 0; i < GetGlyphIds().Length; i++)
		{
			int num = GetGlyphIds()[i];
			// Bits are set most significant first; glyph 10 sets byte 1 with mask 128 >> 2, which
			// is 0x20.
			array[num / 8] |= (byte)(128 >> num % 8);
		}
		descriptor.SecondaryReference().SetBytes(array);
	}

	/// <summary>
	/// Applies a fixed series of substring replacements in order; null or empty names throw.
	/// </summary>
	private string EscapeFontName(string fontFamily)
	{
		if (fontFamily == null)
		{
			throw new Exception(StringResolver.Decode(-75891412));
		}
		if (fontFamily == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75892024));
		}
		return fontFamily.Replace(StringResolver.Decode(-75670664), StringResolver.Decode(-75601215)).Replace(StringResolver.Decode(-75670783), StringResolver.Decode(-75601185)).Replace(StringResolver.Decode(-75684667), StringResolver.Decode(-75601195))
			.Replace(StringResolver.Decode(-75684651), StringResolver.Decode(-75601181))
			.Replace(StringResolver.Decode(-75684075), StringResolver.Decode(-75601159))
			.Replace(StringResolver.Decode(-75684059), StringResolver.Decode(-75601161))
			.Replace(StringResolver.Decode(-75684643), StringResolver.Decode(-75601267))
			.Replace(StringResolver.Decode(-75684635), StringResolver.Decode(-75601253))
			.Replace(StringResolver.Decode(-75671065), StringResolver.Decode(-75601263))
			.Replace(StringResolver.Decode(-75684130), StringResolver.Decode(-75601233))
			.Replace(StringResolver.Decode(-75665965), StringResolver.Decode(-75526424));
	}

	private PdfElement2 BuildFontDescriptor()
	{
		PdfElement2 descriptor = new PdfElement2();
		descriptor.abzw(defaultName);
		descriptor.acav(GetFontFlags());
		GlyphBounds bounds = GetFontFileInfo().Bounds();
		// Math.Abs keeps the size positive whatever the edge order; left -100 and right 900 give a
		// width of 1000.
		int width = Math.Abs(bounds.right - bounds.left);
		int height = Math.Abs(bounds.top - bounds.bottom);
		descriptor.abzw(new Rectangle(bounds.left, bounds.bottom, width, height));
		// Entry 32 of the width table is read here and below, so the table must have at least 33
		// entries.
		descriptor.acas(GetCharWidths()[32]);
		descriptor.acaq((int)GetFontFileInfo().Zoom());
		descriptor.acam((int)GetFontFileInfo().Opacity());
		descriptor.acak((int)GetFontFileInfo().Width());
		descriptor.acag((int)GetFontFileInfo().Spacing());
		descriptor.acae((int)GetFontFileInfo().Top());
		descriptor.acac((int)GetFontFileInfo().Height());
		descriptor.abzw(GetCharWidths()[32]);
		return descriptor;
	}

	private void AddCidToGidMap(SerializableRecord font)
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		ObjectUri value = new ObjectUri(StringResolver.Decode(-75517994));
		font.AddNamedItem(StringResolver.Decode(-75518821), value);
	}

	[SecuritySafeCritical]
	private Stream ReadFontBytes(Font value)
	{
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		byte[] array;
		// The shared lock keeps this device-context work apart from the other GDI readers that use
		// the same lock object.
		lock (PdfNameDecoder.syncRoot)
		{
			IntPtr intPtr2 = GdiNative.CreateDC(StringResolver.Decode(-75600190), null, null, IntPtr.Zero);
			IntPtr hGdiObj = value.ToHfont();
			IntPtr intPtr3 = GdiNative.SelectObject(intPtr2, hGdiObj);
			// A first call with a null buffer and table 0 returns the size of the whole font file,
			// and uint.MaxValue signals failure.
			uint fontData = GdiNative.GetFontData(intPtr2, 0u, 0u, null, 0u);
			if (fontData == uint.MaxValue)
			{
				Kernel32.GetLastError();
				try
				{
					// On failure the handles are released before throwing; errors during release
					// are ignored so that the main exception is thrown.
					GdiNative.DeleteObject(hGdiObj);
					GdiNative.DeleteDC(intPtr2);
				}
				catch
				{
				}
				throw new Exception(StringResolver.Decode(-75892011));
			}
			array = new byte[fontData];
			GdiNative.GetFontData(intPtr2, 0u, 0u, array, fontData);
			// The previous object is selected back into the context before the font handle is
			// deleted.
			GdiNative.SelectObject(intPtr2, intPtr3);
			GdiNative.DeleteObject(hGdiObj);
			GdiNative.DeleteDC(intPtr2);
		}
		return new MemoryStream(array, 0, array.Length, writable: false);
	}

	private static uint MakeTableTag(char c1, char c2, char c3, char c4)
	{
		// Packs the first character into the low byte, the order GDI expects for table tags;
		// 'h','e','a','d' gives 0x64616568.
		return (uint)((c4 << 24) | (c3 << 16) | (c2 << 8) | c1);
	}

	private static ushort ReadUInt16BigEndian(byte[] bytes)
	{
		// Reads a big-endian value, so bytes {0x00, 0x03} give 3.
		return (ushort)((bytes[0] << 8) | bytes[1]);
	}

	[SecuritySafeCritical]
	public static void ReadFontStyleFlags(Font font, LogFont2 lf, ref bool isOblique, ref bool isBold)
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75891976));
		}
		if (lf == null)
		{
			throw new Exception(StringResolver.Decode(-75892080));
		}
		object obj = PdfNameDecoder.syncRoot;
		bool lockTaken = false;
		try
		{
			Monitor.Enter(obj, ref lockTaken);
			IntPtr intPtr = GdiNative.CreateDC(StringResolver.Decode(-75600190), null, null, IntPtr.Zero);
			IntPtr hGdiObj = font.ToHfont();
			IntPtr hgdiobj = GdiNative.SelectObject(intPtr, hGdiObj);
			uint tableTag = MakeTableTag('h', 'e', 'a', 'd');
			byte[] array = new byte[4];
			// Reads the macStyle field of the head table at offset 44; only the first two bytes
			// are used.
			GdiNative.GetFontData(intPtr, tableTag, 44u, array, 4u);
			ushort macStyle = ReadUInt16BigEndian(array);
			// Each result is true only when the requested style is present but the font's own
			// macStyle bit is clear. For example, weight 700 with macStyle 0 gives isBold true,
			// while macStyle 1 gives false.
			isOblique = lf.lfItalic && (macStyle & 2) == 0;
			isBold = (int)lf.lfWeight >= 500 && (macStyle & 1) == 0;
			GdiNative.SelectObject(intPtr, hgdiobj);
			GdiNative.DeleteObject(hGdiObj);
			GdiNative.DeleteDC(intPtr);
		}
		finally
		{
			if (lockTaken)
			{
				Monitor.Exit(obj);
			}
		}
	}

	[SecuritySafeCritical]
	public static void ReadFontFlags(Font font, bool italicAngle, FontWeight weightsClass, ref bool isOblique, ref bool isBold)
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75891976));
		}
		object obj = PdfNameDecoder.syncRoot;
		bool lockTaken = false;
		try
		{
			Monitor.Enter(obj, ref lockTaken);
			IntPtr intPtr = GdiNative.CreateDC(StringResolver.Decode(-75600190), null, null, IntPtr.Zero);
			IntPtr hGdiObj = font.ToHfont();
			IntPtr hgdiobj = GdiNative.SelectObject(intPtr, hGdiObj);
			uint tableTag = MakeTableTag('h', 'e', 'a', 'd');
			byte[] array = new byte[4];
			GdiNative.GetFontData(intPtr, tableTag, 44u, array, 4u);
			ushort macStyle = ReadUInt16BigEndian(array);
			// Same check as ReadFontStyleFlags, but the italic and weight inputs come from the
			// caller instead of a LogFont2.
			isOblique = italicAngle && (macStyle & 2) == 0;
			isBold = (int)weightsClass >= 500 && (macStyle & 1) == 0;
			GdiNative.SelectObject(intPtr, hgdiobj);
			GdiNative.DeleteObject(hGdiObj);
			GdiNative.DeleteDC(intPtr);
		}
		finally
		{
			if (lockTaken)
			{
				Monitor.Exit(obj);
			}
		}
	}

	protected void EnsureDescriptorEntry()
	{
		// After PrepareEmbedding the subtype is Type0, so this entry is skipped and the descriptor
		// is reached through the CID font record instead.
		if (!ContainsName(StringResolver.Decode(-75518369)) && GetFontSubtype() != FontFileFormat.Type0)
		{
			WrappedSource value = new WrappedSource(GetFontDescriptor());
			AddNamedItem(StringResolver.Decode(-75518369), value);
		}
	}

	protected void EnsureMaxWidthEntry()
	{
		// A zero value means the entry is left out; PrepareEmbedding sets both max width and
		// leading to zero.
		if (!ContainsName(StringResolver.Decode(-75518928)) && GetMaxWidth() != 0)
		{
			FixedValue value = new FixedValue((long)GetMaxWidth());
			AddNamedItem(StringResolver.Decode(-75518928), value);
		}
	}

	protected void EnsureLeadingEntry()
	{
		if (!ContainsName(StringResolver.Decode(-75518528)) && GetLeading() != 0)
		{
			FixedValue value = new FixedValue((long)GetLeading());
			AddNamedItem(StringResolver.Decode(-75518528), value);
		}
	}

	protected void ResetFontType()
	{
		SetFontSubtype(FontFileFormat.Type0);
	}

	protected void EnsureToUnicodeEntry()
	{
		if (GetToUnicodeStream() != null)
		{
			WrappedSource value = new WrappedSource(GetToUnicodeStream());
			AddNamedItem(StringResolver.Decode(-75528085), value);
		}
	}

	protected void EnsureCidFontEntry()
	{
		if (GetCidFont() != null)
		{
			// The single CID font record is wrapped in a one-element array.
			PdfArray array = new PdfArray();
			WrappedSource value = new WrappedSource(GetCidFont());
			array.AddItem(value);
			AddNamedItem(StringResolver.Decode(-75518283), array);
		}
	}
}
