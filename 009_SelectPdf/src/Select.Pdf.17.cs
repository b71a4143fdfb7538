/*
 * Represents a PDF font dictionary and turns text-showing operands into readable strings. The
 * constructors store the font dictionary and read the entry that becomes Config. When Config has
 * one particular value, the two-argument constructor also builds the font's resource map with
 * BuildFontMap and fills CharProcs with each glyph procedure stream by name. Most lookup maps
 * (code-to-name, name-to-code, string map, glyph names, char names) are built lazily on first get
 * and cached in fields, so the getters can be called in any order. ParseTextOperand strips the
 * operand's delimiters, decodes each piece, then picks one mapping step based on base font name,
 * Config and the unicode flags; ParseTextOperandRaw stops before that mapping step.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.Text;
using System.Windows.Forms;

internal sealed partial class EmbeddedFont2
{
	/// <summary>
	/// Null means not yet computed; GetFontName fills it once from GetFamilyName and reuses it
	/// afterwards.
	/// </summary>
	private string			cachedFontName			= null;
	/// <summary>
	/// Zero means not yet computed, so GetFontStyle asks GetFontStyle2 again on every call that
	/// still finds zero.
	/// </summary>
	private FontStyle		fontStyle				= 0;
	private PropertyBag3	dictionary				= null;
	/// <summary>
	/// Keys are numeric character codes held as doubles; GetCodeToNameMap fills this lazily from
	/// ParseToUnicodeCMap.
	/// </summary>
	private Dictionary<double, string> codeToName	= null;
	private Dictionary<double, string> extraUnicodeMap = new Dictionary<double, string>();
	private Dictionary<string, double> nameToCode	= null;
	/// <summary>
	/// Only read in this part; when non-null, ParseTextOperand passes its result through
	/// EncodeWithMap as the last step but one.
	/// </summary>
	private Dictionary<double, string> altCodeToName = null;
	private Dictionary<string, string> stringMap	= null;
	private Font			font					= null;
	private float			fontSize				= 0f;
	private string			baseFontName			= null;
	/// <summary>
	/// While set, GetFont never tries to create the font again.
	/// </summary>
	private bool			fontLoadFailed			= false;
	/// <summary>
	/// Returned by GetGlyphIndexMap after BuildCidWidths or BuildCodeMap has run.
	/// </summary>
	private Dictionary<int, int> cidMap				= null;
	private bool			allowSubstitution		= true;
	private bool			symbolicFlag			= false;
	/// <summary>
	/// Overwritten by the isCid argument on every ParseTextOperand and ParseTextOperandRaw call.
	/// </summary>
	private bool			cidMode					= false;
	private PrivateFontCollection privateFonts		= new PrivateFontCollection();
	private Dictionary<int, int> codeToGid			= null;
	private Dictionary<int, int> gidToCode			= null;
	internal bool			EncodingApplied			= false;
	public  bool			IsEmbedded				= false;
	internal Dictionary<string, byte[]> FontFiles	= new Dictionary<string, byte[]>();
	private Dictionary<int, int> charToGlyph		= null;
	private float			heightScale				= 0f;
	internal bool			UseSymbolEncoding		= false;
	internal bool			IsStandard				= false;
	private bool			compositeFlag			= false;
	/// <summary>
	/// Static, so one table serves every instance; GetSharedCharNames builds it once and
	/// SetSharedCharNames replaces it for all fonts.
	/// </summary>
	internal static Dictionary<int, string> sharedCharNames = null;
	private Dictionary<int, string> charNames		= null;
	public byte[]			FontData				= null;
	internal Dictionary<int, string> UnicodeByCode	= new Dictionary<int, string>();
	internal Dictionary<int, string> NameByCode		= new Dictionary<int, string>();
	internal Dictionary<long, ModelData> GlyphModels = new Dictionary<long, ModelData>();
	private OpenTypeFontReader glyphEncoding		= null;
	internal bool			IsInitialized			= false;
	internal bool			IsCached				= false;
	internal bool			IsEmbeddedProgram		= false;
	internal bool			HasUnicodeMap			= false;
	private string			encodingName			= null;
	internal Dictionary<string, int> GlyphIndexByName = new Dictionary<string, int>();
	private string			encodingHint			= string.Empty;
	internal FontFileParser	FontParser				= null;
	private Type1FontReader	fontProgram				= null;
	internal PropertyBag	FontMap					= null;
	private string			rawFontName				= string.Empty;
	/// <summary>
	/// Glyph procedure streams keyed by glyph name, filled only by the two-argument constructor.
	/// </summary>
	internal Dictionary<string, PdfStream2> CharProcs = new Dictionary<string, PdfStream2>();
	private Dictionary<int, string> cidToUnicode	= null;
	/// <summary>
	/// Bit 1 of this byte is read and written through HasFlagBitOne and SetFlagBitOne.
	/// </summary>
	private byte			flags					= 0;
	internal List<string>   UsedGlyphNames			= new List<string>();
	private bool			useUnicodeEncoding		= false;
	private string[]		glyphNames				= null;
	public GraphicsPath		GlyphPath				= null;
	internal ModelData		Model					= new ModelData();
	public  MemoryStream	FontStream				= new MemoryStream();
	internal Dictionary<int, string> ToUnicodeMap	= new Dictionary<int, string>();
	internal Dictionary<int, string> ReverseUnicodeMap = new Dictionary<int, string>();
	internal float			ScaleFactor				= 0f;
	private PropertyBag3	fontDescriptor			= null;
	internal bool			HasMetrics				= false;
	internal bool			IsSubset				= false;
	private string			fontFileName			= null;
	public PdfName			Config					= null;
	internal bool			IsBold					= false;

	public EmbeddedFont2()
	{
	}
	
	/// <summary>
	/// Reads the Config entry without first checking that the key exists, unlike the two-argument
	/// constructor.
	/// </summary>
	public EmbeddedFont2(PdfObject2 fontObject)
	{
		this.dictionary = fontObject as PropertyBag3;
		this.Config = this.dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75527467))] as PdfName;
	}
	
	public EmbeddedFont2(PdfObject2 fontObject, string hint)
	{
		this.dictionary = fontObject as PropertyBag3;
		if (this.dictionary.ContainsKey3(new PdfName(StringResolver.Decode(-75527467))))
			this.Config = this.dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75527467))] as PdfName;

		this.encodingHint = hint;
		// Only fonts whose Config matches this value get a resource map and glyph procedures;
		// ParseTextOperand later skips its mapping step for the same value.
		if (this.Config != null && this.Config.GetName() == StringResolver.Decode(-75517621))
		{
			// Passes the font's own dictionary; BuildFontMap first descends into its nested
			// resources entry if there is one.
			this.FontMap = this.BuildFontMap(this.dictionary);
			if (this.dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75517625))))
			{
				// The glyph procedure dictionary may be stored directly or as an indirect
				// reference; the fallback resolves the reference.
				PropertyBag3 procs = this.dictionary.GetValue(StringResolver.Decode(-75517625)) as PropertyBag3;
				if (procs == null)
				{
					procs = (this.dictionary.GetValue(StringResolver.Decode(-75517625)) as ValueReference).GetValue() as PropertyBag3;
				}
				// Keys are copied to an array so the running index pairs each key with the value
				// enumerated at the same position, since a Dictionary enumerates Keys and Values
				// in matching order.
				PdfName[] keys = new PdfName[procs.CountEntries()];
				procs.GetEntries().Keys.CopyTo(keys, 0);
				int index = 0;
				foreach (ValueReference current in procs.GetEntries().Values)
				{
					// Every value is treated as a ValueReference whose target is the glyph's
					// content stream.
					this.CharProcs.Add(keys[index].GetName(), (current.GetValue() as PdfStream2));
					index++;
				}
			}
		}
	}
	
	internal Type1FontReader GetFontProgram()
	{
		return this.fontProgram;
	}
	
	internal void SetFontProgram(Type1FontReader value)
	{
		if (value != null)
			this.fontProgram = value;
	}
	
	internal bool UseUnicodeEncoding()
	{
		return this.useUnicodeEncoding;
	}
	
	internal void SetUseUnicodeEncoding(bool value)
	{
		this.useUnicodeEncoding = value;
	}
	
	internal PropertyBag3 GetFontDictionary()
	{
		return this.dictionary;
	}
	
	internal void SetFontDictionary(PropertyBag3 value)
	{
		if (value != null)
			this.dictionary = value;
	}
	
	public string GetEncodingName()
	{
		return this.encodingName;
	}
	
	public void SetEncodingName(string value)
	{
		this.encodingName = value;
	}
	
	public bool HasFlagThree()
	{
		return this.IsBitSet((byte)3);
	}
	
	public bool HasFlagSix()
	{
		return this.IsBitSet((byte)6);
	}
	
	public NumericValue GetFontInfo()
	{
		return this.FindFontDescriptor();
	}
	
	/// <summary>
	/// Recomputes and overwrites compositeFlag on every call, so a value stored by SetCompositeFont
	/// lasts only until the next call here.
	/// </summary>
	internal bool IsCompositeFont()
	{
		this.compositeFlag = this.HasStandardEncoding();
		return this.compositeFlag;
	}
	
	internal void SetCompositeFont(bool value)
	{
		this.compositeFlag = value;
	}
	
	internal OpenTypeFontReader GetGlyphEncoding()
	{
		return this.glyphEncoding;
	}
	
	internal void SetGlyphEncoding(OpenTypeFontReader value)
	{
		this.glyphEncoding = value;
	}
	
	internal string GetEncodingHint()
	{
		return this.encodingHint;
	}
	
	internal void SetEncodingHint(string value)
	{
		this.encodingHint = value;
	}
	
	internal Dictionary<int, string> GetCharNames()
	{
		if (this.charNames == null)
		{
			this.InitCharNames();
		}
		return this.charNames;
	}
	
	internal void SetCharNames(Dictionary<int, string> value)
	{
		this.charNames = value;
	}
	
	internal Dictionary<int, string> GetSharedCharNames()
	{
		if (sharedCharNames == null)
		{
			sharedCharNames = CreateEncodingNames();
		}
		return sharedCharNames;
	}
	
	internal void SetSharedCharNames(Dictionary<int, string> value)
	{
		sharedCharNames = value;
	}
	
	internal Dictionary<string, double> GetNameToCodeMap()
	{
		if (this.nameToCode == null)
		{
			this.nameToCode = this.ReverseCodeMap();
		}
		return this.nameToCode;
	}
	
	internal void SetNameToCodeMap(Dictionary<string, double> value)
	{
		this.nameToCode = value;
	}
	
	internal Dictionary<double, string> GetCodeToNameMap()
	{
		if (this.codeToName == null)
		{
			this.codeToName = this.ParseToUnicodeCMap();
		}
		return this.codeToName;
	}
	
	internal void SetCodeToNameMap(Dictionary<double, string> value)
	{
		this.codeToName = value;
	}
	
	internal string[] GetGlyphNames()
	{
		if (this.glyphNames == null)
		{
			this.glyphNames = this.BuildCharNameTable();
		}
		return this.glyphNames;
	}
	
	internal void SetGlyphNames(string[] value)
	{
		this.glyphNames = value;
	}
	
	internal Dictionary<string, string> GetStringMap()
	{
		if (this.stringMap == null)
		{
			this.stringMap = this.ReadEncodingDifferences();
		}
		return this.stringMap;
	}
	
	internal void SetStringMap(Dictionary<string, string> value)
	{
		this.stringMap = value;
	}
	
	/// <summary>
	/// Never returns null: an empty map is created on first use, so callers can add entries
	/// straight away.
	/// </summary>
	internal Dictionary<int, int> GetCodeToGidMap()
	{
		if (this.codeToGid == null)
		{
			this.codeToGid = new Dictionary<int, int>();
		}
		return this.codeToGid;
	}
	
	internal void SetCodeToGidMap(Dictionary<int, int> value)
	{
		this.codeToGid = value;
	}
	
	internal Dictionary<int, int> GetGidToCodeMap()
	{
		if (this.gidToCode == null)
		{
			this.gidToCode = new Dictionary<int, int>();
		}
		return this.gidToCode;
	}
	
	internal void SetGidToCodeMap(Dictionary<int, int> value)
	{
		this.gidToCode = value;
	}
	
	/// <summary>
	/// No lazy creation here; this returns null until something else assigns the map.
	/// </summary>
	internal Dictionary<int, string> GetCidToUnicodeMap()
	{
		return this.cidToUnicode;
	}
	
	/// <summary>
	/// Isolates bit 1, for example flags 6 (binary 110): 6 &amp; 2 = 2, shifted right once gives 1,
	/// so true.
	/// </summary>
	internal bool HasFlagBitOne()
	{
		return ((int) this.flags & 2) >> 1 != 0;
	}
	
	internal void SetFlagBitOne(bool value)
	{
		// 253 keeps every bit except bit 1. For example flags 7 with false: 7 & 253 = 5; setting
		// true again gives 5 | 2 = 7.
		this.flags = (byte) ((int) this.flags & 253 | (value ? 1 : 0) << 1);
	}
	
	/// <summary>
	/// Builds a name-to-renderer map for every font listed in a resource dictionary, resolving
	/// indirect references and picking a renderer type per subtype entry.
	/// </summary>
	internal PropertyBag BuildFontMap(PropertyBag3 resources)
	{
		PropertyBag fontMap = new PropertyBag();
		// If the dictionary holds a nested resources entry, work on that; otherwise the passed
		// dictionary is the resource dictionary itself. A nested value that is not a PropertyBag3
		// leaves resources null, and an empty map is returned.
		if (resources.ContainsKey2(StringResolver.Decode(-75517609)))
		{
			resources = (resources.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3);
		}
		if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75517593)))
		{
			PdfObject2 fonts;
			// The font dictionary inside the resources may be direct or an indirect reference.
			if (resources.GetValue(StringResolver.Decode(-75517593)) is PropertyBag3)
			{
				fonts = resources.GetValue(StringResolver.Decode(-75517593));
			}
			else
			{
				fonts = (resources.GetValue(StringResolver.Decode(-75517593)) as ValueReference).GetValue();
			}
			if (fonts is PropertyBag3)
			{
				foreach (KeyValuePair<PdfName, PdfObject2> entry in (fonts as PropertyBag3).GetEntries())
				{
					string name = entry.Key.GetName();
					PropertyBag3 item;
					// Direct entries are added at once with no subtype check.
					if (!(entry.Value is ValueReference))
					{
						item = (entry.Value as PropertyBag3);
						fontMap.Add(name, new GraphicsRenderer(item, name));
						continue;
					}
					item = (entry.Value as ValueReference).GetValue() as PropertyBag3;
					// Referenced entries without the subtype key are skipped and never reach the
					// map.
					if (!item.ContainsKey2(StringResolver.Decode(-75527467)))
					{
						continue;
					}
					if ((item.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75517583))
					{
						// This subtype gets a FaxImageDecoder that is loaded here, before being
						// stored.
						FaxImageDecoder decoder = new FaxImageDecoder(item, new FontMetricsReader());
						decoder.LoadDecodedImage();
						fontMap.Add(name, decoder);
					}
					else if ((item.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75759573))
					{
						// For this subtype, the item's stream is decoded and rewound once for each
						// font entry in its nested resources, and it is then stored as a
						// GraphicsRenderer.
						if (item.ContainsKey2(StringResolver.Decode(-75517609)) && item.GetValue(StringResolver.Decode(-75517609)) is PropertyBag3)
						{
							foreach (KeyValuePair<PdfName, PdfObject2> resource in (item.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3).GetEntries())
							{
								if (resource.Key.GetName() == StringResolver.Decode(-75517593) && resource.Value is PropertyBag3)
								{
									foreach (KeyValuePair<PdfName, PdfObject2> font in (resource.Value as PropertyBag3).GetEntries())
									{
										(item as PdfStream2).ForceDecode = true;
										PdfStream2 stream = item as PdfStream2;
										stream.ApplyFilterChain();
										MemoryStream memoryStream = stream.GetStream();
										memoryStream.Position = 0L;
										SeekableStreamReader reader = new SeekableStreamReader(memoryStream);
										reader.SetPosition(0L);
									}
								}
							}
						}
						fontMap.Add(name, new GraphicsRenderer(item, name));
					}
					// Adds any other referenced subtype; the Contains check stops a second Add for
					// names already stored by the two branches above.
					if (!fontMap.Contains(name))
					{
						fontMap.Add(name, new GraphicsRenderer(item, name));
					}
				}
			}
		}
		return fontMap;
	}
	
	public string GetFontName()
	{
		if (this.cachedFontName == null)
		{
			this.cachedFontName = this.GetFamilyName();
		}
		return this.cachedFontName;
	}
	
	/// <summary>
	/// FontStyle.Regular is zero, so a regular font has its style recomputed on every call.
	/// </summary>
	public FontStyle GetFontStyle()
	{
		if ((int) this.fontStyle == 0)
		{
			this.fontStyle = this.GetFontStyle2();
		}
		return this.fontStyle;
	}
	
	public bool IsCidMode()
	{
		return this.cidMode;
	}
	
	public void SetCidMode(bool value)
	{
		this.cidMode = value;
	}
	
	internal Dictionary<double, string> GetAltCodeToNameMap()
	{
		return this.altCodeToName;
	}
	
	internal Dictionary<int, int> GetGlyphIndexMap()
	{
		// The base font name picks how cidMap is filled: BuildCidWidths for two names,
		// BuildCodeMap for the rest. The build runs on every call.
		if (this.GetBaseFontName() == StringResolver.Decode(-75528296) || this.GetBaseFontName() == StringResolver.Decode(-75517683))
		{
			this.BuildCidWidths();
		}
		else
		{
			this.BuildCodeMap();
		}
		return this.cidMap;
	}
	
	internal void SetGlyphIndexMap(Dictionary<int, int> value)
	{
		this.cidMap = value;
	}
	
	internal float GetHeightScale()
	{
		return this.heightScale;
	}
	
	public Font GetFont()
	{
		// Created lazily only while no font exists, no earlier load failed and a nonzero size has
		// been set.
		if (this.font == null && !this.fontLoadFailed && this.fontSize != 0f)
		{
			this.font = this.CreateFont(this.fontSize);
		}
		return this.font;
	}
	
	public float GetFontSize()
	{
		return this.fontSize;
	}
	
	public void SetFontSize(float value)
	{
		this.fontSize = value;
		// Unlike GetFont, this recreates the font at once on every size change.
		this.font = this.CreateFont(this.fontSize);
	}
	
	public string GetBaseFontName()
	{
		if (this.baseFontName == null)
		{
			// Cached once computed, including an empty result, so GetLanguageTag runs at most once
			// unless it returns null.
			this.baseFontName = this.GetLanguageTag();
		}
		return this.baseFontName;
	}
	
	public string GetRawFontName()
	{
		return this.rawFontName;
	}
	
	internal bool IsSymbolicFont()
	{
		return this.symbolicFlag;
	}
	
	/// <summary>
	/// True when the value holds any of nine marker substrings; the literal-string path keeps
	/// unescaping until this turns false.
	/// </summary>
	private bool HasEscapeMarkers(string value)
	{
		return value.Contains(StringResolver.Decode(-75517655)) || value.Contains(StringResolver.Decode(-75673235)) || value.Contains(StringResolver.Decode(-75517658)) || value.Contains(StringResolver.Decode(-75517633)) || value.Contains(StringResolver.Decode(-75517644)) || value.Contains(StringResolver.Decode(-75518259)) || value.Contains(StringResolver.Decode(-75518246)) || value.Contains(StringResolver.Decode(-75518253)) || value.Contains(StringResolver.Decode(-75738674));
	}
	
	/// <summary>
	/// True when an odd number of backslashes directly precede the character at index.
	/// </summary>
	private static bool IsEscapedAt(string text, int index)
	{
		int count = 0;
		for (int k = index - 1; k >= 0 && text[k] == '\\'; k--)
		{
			count++;
		}
		return count % 2 == 1;
	}
	
	/// <summary>
	/// The first character picks the operand kind: '(' literal, '&lt;' hex, '[' array; anything
	/// else yields an empty string before the later steps. The operand must be non-empty and its
	/// last character is taken to be the closing delimiter.
	/// </summary>
	public string ParseTextOperand(string operand, bool isCid)
	{
		string result = string.Empty;
		string text = operand;
		this.cidMode = isCid;
		switch (text[0])
		{
		case '(':
		{
			// This substring is removed from the whole operand before the delimiters are stripped.
			if (text.Contains(StringResolver.Decode(-75517680)))
			{
				StringBuilder builder = new StringBuilder(text);
				builder.Replace(StringResolver.Decode(-75517680), string.Empty);
				text = builder.ToString();
			}
			// Drops the outer delimiters, for example "(abc)" becomes "abc".
			text = text.Substring(1, text.Length - 2);
			result = this.DecodeLiteralString(text);
			bool unescaped = false;
			// The flag records this single unescape so the block below does not unescape again.
			if (result.Contains(StringResolver.Decode(-75673243)) && this.GetBaseFontName() == StringResolver.Decode(-75528296))
			{
				unescaped = true;
				result = this.UnescapeSequences(result);
			}
			// When the dictionary entry under this key is a name equal to that same value, the
			// text is read as two-byte big-endian: each char is cut to its low byte and the bytes
			// are decoded as UTF-16BE, so chars 0x00 0x41 become "A".
			if (this.dictionary.ContainsKey2(StringResolver.Decode(-75528045)) && this.dictionary.GetValue(StringResolver.Decode(-75528045)) is PdfName && (this.dictionary.GetValue(StringResolver.Decode(-75528045)) as PdfName).GetName() == StringResolver.Decode(-75528296))
			{
				string raw = result;
				if (!unescaped)
				{
					if (this.HasEscapeMarkers(raw))
					{
						// Repeats until no marker remains, so escapes nested at several levels are
						// all removed; text without markers still gets one pass.
						while (this.HasEscapeMarkers(raw))
						{
							raw = this.UnescapeSequences(raw);
						}
					}
					else
					{
						raw = this.UnescapeSequences(raw);
					}
				}
				List<byte> bytes = new List<byte>();
				for (int i = 0; i < raw.Length; i++)
				{
					char value = raw[i];
					bytes.Add((byte)value);
				}
				result = Encoding.BigEndianUnicode.GetString(bytes.ToArray());
				if (result.Contains(StringResolver.Decode(-75673235)))
				{
					result = result.Replace(StringResolver.Decode(-75673235), StringResolver.Decode(-75673243));
				}
			}
			break;
		}
		case '<':
		{
			// For example "<48656C>" passes "48656C" to DecodeHexString.
			string hex = text.Substring(1, text.Length - 2);
			result = this.DecodeHexString(hex);
			if (result.Contains(StringResolver.Decode(-75673235)))
			{
				result = result.Replace(StringResolver.Decode(-75673235), StringResolver.Decode(-75673243));
			}
			break;
		}
		default:
			if (text[0] == '[')
			{
				if (text.Contains(StringResolver.Decode(-75517680)))
				{
					StringBuilder arrayBuilder = new StringBuilder(text);
					arrayBuilder.Replace(StringResolver.Decode(-75517680), string.Empty);
					text = arrayBuilder.ToString();
				}
				// After the brackets are stripped, the loop takes one delimited piece at a time
				// from the left until none remains.
				text = text.Substring(1, text.Length - 2);
				while (text.Length > 0)
				{
					bool isHex = false;
					int start = text.IndexOf('(');
					int end = text.IndexOf(')');
					int hexStart = text.IndexOf('<');
					int hexEnd = text.IndexOf('>');
					// Whichever delimiter comes first wins: a '<' before the first '(' makes this
					// piece hex.
					if (hexStart < start && hexStart > -1)
					{
						start = hexStart;
						end = hexEnd;
						isHex = true;
					}
					// With no '(' left, fall back to hex; with neither left, stop, so trailing
					// text outside delimiters is ignored.
					if (start < 0)
					{
						start = text.IndexOf('<');
						end = text.IndexOf('>');
						if (start < 0)
						{
							break;
						}
						isHex = true;
					}
					else
					{
						if (end > 0)
						{
							// A ')' preceded by a backslash is escaped, so the end moves to the
							// next ')'. For example in "(a\)b)" the end moves from index 3 to 5
							// and the piece is "a\)b".
							while (IsEscapedAt(text, end))
							{
								if (text.IndexOf(')', end + 1) < 0)
								{
									break;
								}
								end = text.IndexOf(')', end + 1);
							}
						}
					}
					// Only text between delimiters is taken, so anything between pieces, such as
					// numbers, is skipped.
					string part = text.Substring(start + 1, end - start - 1);
					if (isHex)
					{
						result += this.DecodeHexString(part);
					}
					else
					{
						// For this base font name, literal array pieces go through
						// DecodeUnicodeString instead of DecodeLiteralString.
						if (!isHex && this.GetBaseFontName() == StringResolver.Decode(-75528296))
						{
							result += this.DecodeUnicodeString(part);
						}
						else
						{
							result += this.DecodeLiteralString(part);
						}
					}
					// Drops everything through the closing delimiter and continues with the rest.
					text = text.Substring(end + 1, text.Length - end - 1);
				}
			}
			break;
		}
		// This substring is removed only when the code-to-name map is non-empty and has no entry
		// for code 0.
		if (result.Contains(StringResolver.Decode(-75685263)) && !this.GetCodeToNameMap().ContainsKey(0.0) && this.GetCodeToNameMap().Count > 0)
		{
			result = result.Replace(StringResolver.Decode(-75685263), string.Empty);
		}
		if (!this.UseUnicodeEncoding())
		{
			result = this.UnescapeSequences(result);
		}
		// The mapping step runs for a different base font name when Config is not this value, or
		// for this base font name when symbol encoding is on or no unicode map exists.
		if ((this.GetBaseFontName() != StringResolver.Decode(-75528296) && this.Config.GetName() != StringResolver.Decode(-75528598)) || (this.GetBaseFontName() == StringResolver.Decode(-75528296) && this.UseSymbolEncoding) || (this.GetBaseFontName() == StringResolver.Decode(-75528296) && !this.HasUnicodeMap))
		{
			if (this.Config.GetName() != StringResolver.Decode(-75517621))
			{
				// Skipped only when both the font name and the base font name match these values.
				if (!(this.GetFontName() == StringResolver.Decode(-75518232)) || !(this.GetBaseFontName() == StringResolver.Decode(-75528045)))
				{
					// Set once the mapping step is reached, even if no map ends up applied.
					this.EncodingApplied = true;
					// Calling the getters here builds the string map and code map lazily. When
					// they are the same size, the base name is non-empty and the font name
					// matches, the string map is tried first; otherwise the code map comes first.
					if (this.GetStringMap().Count == this.GetCodeToNameMap().Count && this.GetBaseFontName() != string.Empty && this.GetFontName() == StringResolver.Decode(-75518216))
					{
						if (this.GetStringMap() != null && this.GetStringMap().Count > 0)
						{
							result = this.ResolveEscapes(result);
						}
						else if (this.GetCodeToNameMap() != null && this.GetCodeToNameMap().Count > 0)
						{
							result = this.DecodeWithMap(result);
						}
						else if (this.GetBaseFontName() != string.Empty)
						{
							result = this.UnescapeSequences(result);
						}
					}
					else if (this.GetCodeToNameMap() != null && this.GetCodeToNameMap().Count > 0)
					{
						result = this.DecodeWithMap(result);
					}
					else if (this.GetStringMap() != null && this.GetStringMap().Count > 0)
					{
						result = this.ResolveEscapes(result);
					}
					else if (this.GetBaseFontName() != string.Empty)
					{
						result = this.UnescapeSequences(result);
					}
				}
			}
		}
		if (this.altCodeToName != null)
		{
			result = this.EncodeWithMap(result);
		}
		// Transliterate runs only for this font name when no unicode map is present.
		if (this.GetFontName() == StringResolver.Decode(-75518326) && !this.HasUnicodeMap)
		{
			result = this.Transliterate(result);
		}
		return result;
	}
	
	/// <summary>
	/// Decodes the operand exactly as ParseTextOperand does up to the unescape step, but applies no
	/// map, no EncodeWithMap and no transliteration. It also reads array pieces differently.
	/// </summary>
	internal string ParseTextOperandRaw(string operand, bool isCid)
	{
		string result = string.Empty;
		string text = operand;
		this.cidMode = isCid;
		switch (text[0])
		{
		case '(':
		{
			if (text.Contains(StringResolver.Decode(-75517680)))
			{
				StringBuilder builder = new StringBuilder(text);
				builder.Replace(StringResolver.Decode(-75517680), string.Empty);
				text = builder.ToString();
			}
			text = text.Substring(1, text.Length - 2);
			result = this.DecodeLiteralString(text);
			bool unescaped = false;
			if (result.Contains(StringResolver.Decode(-75673243)) && this.GetBaseFontName() == StringResolver.Decode(-75528296))
			{
				unescaped = true;
				result = this.UnescapeSequences(result);
			}
			if (this.dictionary.ContainsKey2(StringResolver.Decode(-75528045)) && this.dictionary.GetValue(StringResolver.Decode(-75528045)) is PdfName && (this.dictionary.GetValue(StringResolver.Decode(-75528045)) as PdfName).GetName() == StringResolver.Decode(-75528296))
			{
				string raw = result;
				if (!unescaped)
				{
					if (this.HasEscapeMarkers(raw))
					{
						while (this.HasEscapeMarkers(raw))
						{
							raw = this.UnescapeSequences(raw);
						}
					}
					else
					{
						raw = this.UnescapeSequences(raw);
					}
				}
				List<byte> bytes = new List<byte>();
				for (int i = 0; i < raw.Length; i++)
				{
					char value = raw[i];
					bytes.Add((byte)value);
				}
				result = Encoding.BigEndianUnicode.GetString(bytes.ToArray());
				if (result.Contains(StringResolver.Decode(-75673235)))
				{
					result = result.Replace(StringResolver.Decode(-75673235), StringResolver.Decode(-75673243));
				}
			}
			break;
		}
		case '<':
		{
			string hex = text.Substring(1, text.Length - 2);
			result = this.DecodeHexString(hex);
			if (result.Contains(StringResolver.Decode(-75673235)))
			{
				result = result.Replace(StringResolver.Decode(-75673235), StringResolver.Decode(-75673243));
			}
			break;
		}
		default:
			if (text[0] == '[')
			{
				if (text.Contains(StringResolver.Decode(-75517680)))
				{
					StringBuilder arrayBuilder = new StringBuilder(text);
					arrayBuilder.Replace(StringResolver.Decode(-75517680), string.Empty);
					text = arrayBuilder.ToString();
				}
				text = text.Substring(1, text.Length - 2);
				while (text.Length > 0)
				{
					bool isHex = false;
					int start = text.IndexOf('(');
					int end = text.IndexOf(')');
					int hexStart = text.IndexOf('<');
					int hexEnd = text.IndexOf('>');
					// Moves the end to a later ')' found before any '(' so a stray ')' stays in
					// the piece. For example in "(a)b)(c)" the end moves from index 2 to 4, giving
					// "a)b". A hex choice below replaces this end.
					for (int j = end + 1; j < text.Length; j++)
					{
						if (text[j] == '(')
						{
							break;
						}
						if (text[j] == ')')
						{
							end = j;
							break;
						}
					}
					if (hexStart < start && hexStart > -1)
					{
						start = hexStart;
						end = hexEnd;
						isHex = true;
					}
					if (start < 0)
					{
						start = text.IndexOf('<');
						end = text.IndexOf('>');
						if (start < 0)
						{
							break;
						}
						isHex = true;
					}
					else
					{
						if (end > 0)
						{
							while (IsEscapedAt(text, end))
							{
								if (text.IndexOf(')', end + 1) < 0)
								{
									break;
								}
								end = text.IndexOf(')', end + 1);
							}
						}
					}
					string part = text.Substring(start + 1, end - start - 1);
					if (isHex)
					{
						result += this.DecodeHexString(part);
					}
					else
					{
						if (!isHex && this.GetBaseFontName() == StringResolver.Decode(-75528296))
						{
							result += this.DecodeUnicodeString(part);
						}
						else
						{
							result += this.DecodeLiteralString(part);
						}
					}
					text = text.Substring(end + 1, text.Length - end - 1);
				}
			}
			break;
		}
		if (result.Contains(StringResolver.Decode(-75685263)) && !this.GetCodeToNameMap().ContainsKey(0.0) && this.GetCodeToNameMap().Count > 0)
		{
			result = result.Replace(StringResolver.Decode(-75685263), string.Empty);
		}
		if (!this.UseUnicodeEncoding())
		{
			result = this.UnescapeSequences(result);
		}
		return result;
	}
	
	/// <summary>
	/// Applies the same order as the default mapping step to a decoded string: string map first,
	/// then code map, then unescaping; it returns the value unchanged when both maps are empty and
	/// the base font name is empty.
	/// </summary>
	public string MapGlyphText(string value)
	{
		string result = value;
		if (this.GetStringMap() != null && this.GetStringMap().Count > 0)
		{
			result = this.ResolveEscapes(result);
		}
		else if (this.GetCodeToNameMap() != null && this.GetCodeToNameMap().Count > 0)
		{
			result = this.DecodeWithMap(result);
		}
		else if (this.GetBaseFontName() != string.Empty)
		{
			result = this.UnescapeSequences(result);
		}
		return result;
	}
}
