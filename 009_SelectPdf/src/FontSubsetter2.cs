/*
 * Reads a TrueType-format font from a binary stream, builds character-to-glyph lookups from its
 * character-map subtables and metrics, and writes a smaller font file that keeps only the glyph
 * outlines a caller needs. The constructors read the table directory, the name table and the head
 * table. Load then reads the remaining metric tables and cmap subtables into shared dictionaries
 * and fills layoutState, and every lookup, width query and subset depends on it having run.
 * LookupCharGlyph and LookupCodeGlyph choose among those dictionaries by a single symbol-font flag
 * and fall back to the space glyph. The subset path maps characters to glyph ids, adds glyph 0 and
 * composite components, rebuilds the glyph-data and offset tables, and writes a new file whose
 * other tables are copied from the source.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

internal sealed class FontSubsetter2
{
	/// <summary>
	/// ApplyNames appends this to the name ID 1 string. A constructor that takes no suffix leaves
	/// it equal to string.Empty, which ApplyNames treats as no suffix.
	/// </summary>
	private string nameSuffix = string.Empty;

	private EndianReader reader;

	/// <summary>
	/// Directory entries by tag. First is the table's byte offset after any shift applied while
	/// reading, Second is its length, and Third is the checksum read from the file.
	/// </summary>
	private Dictionary<string, IntTriple> tableDirectory;

	private LayoutState layoutState;

	private int[] glyphWidths;

	/// <summary>
	/// Maps a character code to its cell for ReadFormat0 and ReadFormat6 subtables and for
	/// ReadFormat4 subtables whose encoding is not Unicode.
	/// </summary>
	private Dictionary<int, GlyphCell> byteCodeMap;

	/// <summary>
	/// Maps a character code to its cell for Unicode ReadFormat4 subtables. LookupCharGlyph
	/// consults it first for non-symbol fonts.
	/// </summary>
	private Dictionary<int, GlyphCell> unicodeCodeMap;

	/// <summary>
	/// Filled for symbol and Macintosh subtables. Entries added by AddGlyphById are keyed by glyph
	/// id, and entries added by AddGlyphByCode (ReadFormat12) are keyed by code.
	/// </summary>
	private Dictionary<int, GlyphCell> symbolGlyphMap;

	/// <summary>
	/// Filled for Unicode subtables, with the same keying split as symbolGlyphMap: glyph id from
	/// AddGlyphById, code from ReadFormat12.
	/// </summary>
	private Dictionary<int, GlyphCell> unicodeGlyphMap;

	/// <summary>
	/// Set by ReadFontTables when the head table's IndexToLocFormat is 0. It selects halved 16-bit
	/// offsets in both ReadLocaOffsets and BuildLocaTable, so the subset keeps the source's offset
	/// width.
	/// </summary>
	internal bool shortLocaFormat;

	internal static readonly Encoding SingleByteEncoding;

	private static readonly string[] standardTables;

	private static readonly string[] extendedTables;

	/// <summary>
	/// Indexed by table count; each entry is the floor of log2 of its index, so 9 gives 3.
	/// BuildFontFile derives the directory search fields from it, and the array covers counts up to
	/// 20.
	/// </summary>
	private static readonly short[] entrySelectors;

	/// <summary>
	/// Chooses extendedTables over standardTables as the list of tables written into a subset.
	/// </summary>
	private bool altTableOrder;

	/// <summary>
	/// High surrogate remembered between LookupCharGlyph calls so that the next low surrogate can
	/// be combined with it into one code point. The pairing therefore relies on the characters
	/// arriving in order.
	/// </summary>
	private char pendingHighSurrogate;

	/// <summary>
	/// Stream position just after the table directory. NormalizeTableOffsets shifts the offsets so
	/// that the lowest one lands on this value.
	/// </summary>
	private long tableDataStart;

	/// <summary>
	/// Largest code seen by ReadFormat0 or ReadFormat6. When it is non-zero, byte-code lookups wrap
	/// codes modulo maxByteCode + 1.
	/// </summary>
	private int maxByteCode;

	/// <summary>
	/// Set by LookupCharGlyph for the last non-space character it resolved. Space lookups leave the
	/// previous value in place.
	/// </summary>
	private bool lastLookupFound;

	/// <summary>
	/// Counts requested characters that did not become distinct glyph ids: those whose cell was
	/// empty, and those that collapsed onto a glyph already taken by another character.
	/// </summary>
	internal int droppedGlyphCount;

	/// <summary>
	/// Set by CheckFontFormat when the leading tag is not one of the three single-font values. It
	/// stops offset normalization and keeps FindTableOffset running for every directory entry.
	/// </summary>
	private bool isCollection;

	/// <summary>
	/// Lets LookupCharGlyph use byteCodeMap even when the font is not a symbol font.
	/// </summary>
	private bool isAppleTrueType;

	private string fontName;

	/// <summary>
	/// When true, ReadTableDirectory fetches no system table data to detect an offset shift.
	/// </summary>
	private bool skipOffsetProbe;

	/// <summary>
	/// Glyph-id-keyed map built lazily by GetResolvedGlyphMap. LookupCodeGlyph reads it only once
	/// something else has built it.
	/// </summary>
	private Dictionary<int, GlyphCell> resolvedGlyphMap;

	/// <summary>
	/// Units per em from the head table. ReadWidths and InitializeLayout also use this value to
	/// scale metrics to 1000 units.
	/// </summary>
	internal int UnitsPerEm;

	/// <summary>
	/// Maps a code point to its cell for UCS-4 subtables. GetResolvedGlyphMap may replace an empty
	/// map with unicodeCodeMap or byteCodeMap, after which both fields refer to the same
	/// dictionary.
	/// </summary>
	private Dictionary<int, GlyphCell> ucs4Map;

	/// <summary>
	/// This field and the two below are created on first use by their getters and kept for the life
	/// of the instance.
	/// </summary>
	private GlyphTable glyphTable;

	private CmapTable2 locaTable;

	private RecordFactory glyphOutlineTable;

	/// <summary>
	/// Set by CheckFontFormat for one of its accepted tags, including a tag read from the first
	/// font of a collection.
	/// </summary>
	internal bool IsCffFont;

	/// <summary>
	/// Makes BuildWidthTable decode each byte with CharMapEncoding instead of SingleByteEncoding.
	/// </summary>
	internal bool UseManagedEncoding;

	/// <summary>
	/// Source of the system copy of each table used by FindTableOffset, and the key of the shared
	/// offset cache in ReadTableDirectory.
	/// </summary>
	private Font sourceFont;

	/// <summary>
	/// Font names, compared case-insensitively, for which LookupCharGlyph uses a character code
	/// directly as the glyph id.
	/// </summary>
	private static HashSet<string> symbolFontNames;

	/// <summary>
	/// Filled with eleven script kinds by RegisterComplexScripts during construction.
	/// </summary>
	internal List<ScriptKind> ComplexScripts = new List<ScriptKind>();

	/// <summary>
	/// The suffix is stored before Initialize runs because ApplyNames, which Initialize calls,
	/// appends it to the name ID 1 string.
	/// </summary>
	internal FontSubsetter2(BinaryReader binaryReader, string suffix)
	{
		nameSuffix = suffix;
		if (binaryReader == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75627727));
		}
		reader = new EndianReader(binaryReader);
		Initialize();
	}

	/// <summary>
	/// Reads the directory, name and head data immediately. Load must still be called before any
	/// glyph lookup or subset, because glyphWidths and the code maps are filled there.
	/// </summary>
	public FontSubsetter2(BinaryReader binaryReader)
	{
		if (binaryReader == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628340));
		}
		reader = new EndianReader(binaryReader);
		Initialize();
	}

	/// <summary>
	/// The font supplies the name used by LookupCharGlyph's special cases and the source for offset
	/// probing. skipProbe turns the probing off.
	/// </summary>
	internal FontSubsetter2(BinaryReader binaryReader, Font font, bool skipProbe)
	{
		if (binaryReader == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628325));
		}
		skipOffsetProbe = skipProbe;
		reader = new EndianReader(binaryReader);
		if (font != null)
		{
			fontName = font.Name;
		}
		sourceFont = font;
		Initialize();
	}

	public BinaryReader GetReader()
	{
		return reader.GetReader();
	}

	public void SetReader(BinaryReader binaryReader)
	{
		reader.SetReader(binaryReader);
	}

	/// <summary>
	/// Reports the flag left by the most recent LookupCharGlyph call.
	/// </summary>
	internal bool WasLastLookupFound()
	{
		return lastLookupFound;
	}

	public EndianReader GetTableReader()
	{
		return reader;
	}

	public LayoutState GetRenderState()
	{
		return layoutState;
	}

	/// <summary>
	/// Like the getters below, creates the dictionary on first use so the getter never returns
	/// null. Code that reads the fields directly, as the lookups do, can still see null.
	/// </summary>
	private Dictionary<string, IntTriple> GetTableDirectory()
	{
		if (tableDirectory == null)
		{
			tableDirectory = new Dictionary<string, IntTriple>();
		}
		return tableDirectory;
	}

	private Dictionary<int, GlyphCell> GetByteCodeMap()
	{
		if (byteCodeMap == null)
		{
			byteCodeMap = new Dictionary<int, GlyphCell>();
		}
		return byteCodeMap;
	}

	private Dictionary<int, GlyphCell> GetUnicodeCodeMap()
	{
		if (unicodeCodeMap == null)
		{
			unicodeCodeMap = new Dictionary<int, GlyphCell>();
		}
		return unicodeCodeMap;
	}

	private Dictionary<int, GlyphCell> GetSymbolGlyphMap()
	{
		if (symbolGlyphMap == null)
		{
			symbolGlyphMap = new Dictionary<int, GlyphCell>();
		}
		return symbolGlyphMap;
	}

	private Dictionary<int, GlyphCell> GetUnicodeGlyphMap()
	{
		if (unicodeGlyphMap == null)
		{
			unicodeGlyphMap = new Dictionary<int, GlyphCell>();
		}
		return unicodeGlyphMap;
	}

	/// <summary>
	/// A missing table yields a zeroed directory entry rather than an exception. The glyph-data and
	/// outline helpers share the one CmapTable2 instance returned by GetLocaTable.
	/// </summary>
	internal GlyphTable GetGlyphTable()
	{
		if (glyphTable == null)
		{
			IntTriple entry = GetTableEntry(StringResolver.Decode(-75517067));
			glyphTable = new GlyphTable(reader, entry.First, GetLocaTable(), this);
		}
		return glyphTable;
	}

	internal CmapTable2 GetLocaTable()
	{
		if (locaTable == null)
		{
			IntTriple entry = GetTableEntry(StringResolver.Decode(-75517749));
			locaTable = new CmapTable2(reader, entry);
		}
		return locaTable;
	}

	internal RecordFactory GetGlyphOutlineTable()
	{
		if (glyphOutlineTable == null)
		{
			IntTriple entry = GetTableEntry(StringResolver.Decode(-75517778));
			glyphOutlineTable = new RecordFactory(reader, entry.First, GetLocaTable(), this);
		}
		return glyphOutlineTable;
	}

	internal Dictionary<int, GlyphCell> GetUcs4Map()
	{
		if (ucs4Map == null)
		{
			ucs4Map = new Dictionary<int, GlyphCell>();
		}
		return ucs4Map;
	}

	/// <summary>
	/// Replaces the map wholesale. A resolved map that was already built is not rebuilt from the
	/// new one.
	/// </summary>
	internal void SetUcs4Map(Dictionary<int, GlyphCell> map)
	{
		ucs4Map = map;
	}

	/// <summary>
	/// Built once, keyed by glyph id, from whichever code map has entries, then padded with every
	/// glyph that has a width. Load must have run first because glyphWidths is read.
	/// </summary>
	internal Dictionary<int, GlyphCell> GetResolvedGlyphMap()
	{
		if (resolvedGlyphMap == null)
		{
			resolvedGlyphMap = new Dictionary<int, GlyphCell>();
			// When no UCS-4 subtable was read, the Unicode code map stands in, or failing that the
			// byte code map. The substitute stays in ucs4Map afterwards.
			if (GetUcs4Map().Count == 0)
			{
				if (GetUnicodeCodeMap() != null && GetUnicodeCodeMap().Count > 0)
				{
					SetUcs4Map(GetUnicodeCodeMap());
				}
				else if (GetByteCodeMap() != null && GetByteCodeMap().Count > 0)
				{
					SetUcs4Map(GetByteCodeMap());
				}
			}
			// The first cell seen for a glyph id wins. When several codes share a glyph, the cell
			// kept depends on the dictionary's enumeration order.
			foreach (KeyValuePair<int, GlyphCell> item in GetUcs4Map())
			{
				if (!resolvedGlyphMap.ContainsKey(item.Value.GlyphId))
				{
					resolvedGlyphMap.Add(item.Value.GlyphId, item.Value);
				}
			}
			// Glyph ids below glyphWidths.Length that no code maps get a cell with Flags -1 and
			// their width. Ids at or beyond that length get no cell from this loop.
			for (int i = 0; i < glyphWidths.Length; i++)
			{
				if (!resolvedGlyphMap.ContainsKey(i))
				{
					GlyphCell value = default(GlyphCell);
					value.Cluster = glyphWidths[i];
					value.Flags = -1;
					value.GlyphId = i;
					resolvedGlyphMap.Add(i, value);
				}
			}
		}
		return resolvedGlyphMap;
	}

	private string[] GetTableOrder()
	{
		if (UsesAltTableOrder())
		{
			return extendedTables;
		}
		return standardTables;
	}

	internal Font GetSourceFont()
	{
		return sourceFont;
	}

	internal bool UsesAltTableOrder()
	{
		return altTableOrder;
	}

	internal void SetAltTableOrder(bool value)
	{
		altTableOrder = value;
	}

	/// <summary>
	/// Closes the reader and drops the directory, the code maps and the widths. The instance cannot
	/// serve lookups or table reads afterwards, since those references are now null.
	/// </summary>
	public void Release()
	{
		if (reader != null)
		{
			reader.CloseReader();
			reader = null;
		}
		if (tableDirectory != null)
		{
			tableDirectory.Clear();
			tableDirectory = null;
		}
		if (byteCodeMap != null)
		{
			byteCodeMap.Clear();
			byteCodeMap = null;
		}
		if (unicodeCodeMap != null)
		{
			unicodeCodeMap.Clear();
			unicodeCodeMap = null;
		}
		if (symbolGlyphMap != null)
		{
			symbolGlyphMap.Clear();
			symbolGlyphMap = null;
		}
		if (unicodeGlyphMap != null)
		{
			unicodeGlyphMap.Clear();
			unicodeGlyphMap = null;
		}
		glyphWidths = null;
	}

	/// <summary>
	/// Resolves a UTF-16 character to a cell in this order: Unicode maps for non-symbol fonts, then
	/// folded byte codes for symbol or isAppleTrueType fonts, then ucs4Map, then the space glyph.
	/// The recursive fallback through GetDefaultGlyph ends after one level, because a space always
	/// leaves with a non-null glyph at the space check.
	/// </summary>
	public GlyphCell LookupCharGlyph(char ch)
	{
		int code = ch;
		object glyph = null;
		// layoutState.HasAnchor is the symbol-font flag set by InitializeLayout from the cmap
		// encoding records.
		if (!layoutState.HasAnchor && unicodeCodeMap != null)
		{
			string name = fontName;
			if (symbolFontNames.Contains(name))
			{
				if (ch == '\uF0B7')
				{
					lastLookupFound = false;
					code = 0;
					return new GlyphCell
					{
						Flags = code,
						GlyphId = code,
						Cluster = glyphWidths[code]
					};
				}
				if (glyphWidths.Length > code)
				{
					return new GlyphCell
					{
						Flags = code,
						GlyphId = code,
						Cluster = glyphWidths[code]
					};
				}
			}
			if (unicodeCodeMap.ContainsKey(code))
			{
				glyph = unicodeCodeMap[code];
				if (code != 32)
				{
					lastLookupFound = true;
				}
			}
			else if (code != 32)
			{
				// A second font name, compared case-insensitively, gets the same identity mapping,
				// but only after the Unicode map misses.
				if (name != null && name.Equals(StringResolver.Decode(-75628330), StringComparison.OrdinalIgnoreCase) && glyphWidths.Length > code)
				{
					return new GlyphCell
					{
						Flags = code,
						GlyphId = code,
						Cluster = glyphWidths[code]
					};
				}
				// Surrogates are handled only when ucs4Map exists. A high surrogate is stored and
				// yields a default cell with lastLookupFound true. The next low surrogate combines
				// with it: D83D then DE00 gives 0x1F600, which is looked up in ucs4Map. A lone low
				// surrogate or a miss returns a default cell.
				if (ucs4Map != null && char.IsSurrogate(ch))
				{
					GlyphCell result = default(GlyphCell);
					if (char.IsHighSurrogate(ch))
					{
						pendingHighSurrogate = ch;
						lastLookupFound = true;
						result.Cluster = 0;
					}
					if (char.IsLowSurrogate(ch) && char.IsSurrogatePair(pendingHighSurrogate, ch))
					{
						code = char.ConvertToUtf32(pendingHighSurrogate, ch);
						if (ucs4Map.ContainsKey(code))
						{
							result = ucs4Map[code];
						}
					}
					return result;
				}
				lastLookupFound = false;
			}
		}
		else if (byteCodeMap != null && (layoutState.HasAnchor || isAppleTrueType))
		{
			// Folds codes into the byte range. With maxByteCode 255, 0x141 becomes 0x41. With no
			// byte subtable, a code whose high byte is 0xF0 keeps only its low byte, so 0xF041
			// becomes 0x41.
			if (maxByteCode != 0)
			{
				code %= maxByteCode + 1;
			}
			else if ((code & 0xFF00) == 61440)
			{
				code &= 0xFF;
			}
			if (byteCodeMap.ContainsKey(code))
			{
				glyph = byteCodeMap[code];
				lastLookupFound = true;
			}
			// Under a PdfDocument2 conformance other than None and Pdf_X1A2001, a miss yields a
			// default cell instead of falling through to the space glyph.
			if (glyph == null && PdfDocument2.conformance != PdfConformance.None && PdfDocument2.conformance != PdfConformance.Pdf_X1A2001)
			{
				glyph = default(GlyphCell);
			}
		}
		// This step guarantees that a lookup of ' ' never reaches GetDefaultGlyph, which is what
		// stops the recursion.
		if (ch == ' ' && glyph == null)
		{
			glyph = default(GlyphCell);
		}
		// Last resort: ucs4Map keyed by the raw UTF-16 value, tried only when HasGlyphTables finds
		// all three glyph tables.
		if (glyph == null && HasGlyphTables() && GetUcs4Map() != null && GetUcs4Map().ContainsKey(ch))
		{
			glyph = GetUcs4Map()[ch];
		}
		if (glyph == null)
		{
			return GetDefaultGlyph();
		}
		return (GlyphCell)glyph;
	}

	/// <summary>
	/// Looks the number up in the glyph-keyed map chosen by the symbol flag, then in ucs4Map, then
	/// in the resolved map if it has been built, and falls back to the space glyph. Maps filled by
	/// ReadFormat12 are keyed by code, so the meaning of the number depends on which subtable
	/// filled the map.
	/// </summary>
	public GlyphCell LookupCodeGlyph(int glyphId)
	{
		object glyph = null;
		if (!layoutState.HasAnchor && unicodeGlyphMap != null)
		{
			if (unicodeGlyphMap.ContainsKey(glyphId))
			{
				glyph = unicodeGlyphMap[glyphId];
			}
		}
		else if (layoutState.HasAnchor && symbolGlyphMap != null && symbolGlyphMap.ContainsKey(glyphId))
		{
			glyph = symbolGlyphMap[glyphId];
		}
		if (glyph == null && ucs4Map != null && ucs4Map.ContainsKey(glyphId))
		{
			glyph = ucs4Map[glyphId];
		}
		else if (glyph == null && resolvedGlyphMap != null && resolvedGlyphMap.ContainsKey(glyphId))
		{
			glyph = resolvedGlyphMap[glyphId];
		}
		if (glyph == null)
		{
			return GetDefaultGlyph();
		}
		return (GlyphCell)glyph;
	}

	/// <summary>
	/// True when the code-keyed map or the glyph-keyed map for the font kind contains the number.
	/// Byte codes are folded as in LookupCharGlyph. Space never counts in the Unicode code map,
	/// though a glyph-map entry with key 32 still does.
	/// </summary>
	internal bool HasCodeMapping(int code)
	{
		bool result = false;
		if (!layoutState.HasAnchor)
		{
			if (unicodeCodeMap != null)
			{
				if (unicodeCodeMap.ContainsKey(code))
				{
					if (code != 32)
					{
						result = true;
					}
				}
				else if (code == 32)
				{
					result = false;
				}
			}
		}
		else if (layoutState.HasAnchor && byteCodeMap != null)
		{
			if (maxByteCode != 0)
			{
				code %= maxByteCode + 1;
			}
			else if ((code & 0xFF00) == 61440)
			{
				code &= 0xFF;
			}
			if (byteCodeMap.ContainsKey(code))
			{
				result = true;
			}
		}
		if (!layoutState.HasAnchor && unicodeGlyphMap != null)
		{
			if (unicodeGlyphMap.ContainsKey(code))
			{
				result = true;
			}
		}
		else if (layoutState.HasAnchor && symbolGlyphMap != null && symbolGlyphMap.ContainsKey(code))
		{
			result = true;
		}
		return result;
	}

	/// <summary>
	/// Copies one whole table into memory. The tag must be present, since the dictionary indexer
	/// throws KeyNotFoundException otherwise; InitializeLayout records whether it is present in
	/// IsMarked.
	/// </summary>
	internal Stream OpenTableStream()
	{
		IntTriple entry = GetTableDirectory()[StringResolver.Decode(-75517058)];
		byte[] buffer = new byte[entry.Second];
		reader.SeekTo(entry.First);
		reader.ReadInto(buffer, 0, entry.Second);
		return new MemoryStream(buffer);
	}

	/// <summary>
	/// Lists one cell per width entry, with its index and width and Flags left at 0. Reusing one
	/// local is fine because each Add stores a copy of the value-type cell.
	/// </summary>
	internal List<GlyphCell> GetAllGlyphs()
	{
		List<GlyphCell> list = new List<GlyphCell>();
		GlyphCell item = default(GlyphCell);
		int glyphId = 0;
		int[] widths = glyphWidths;
		foreach (int width in widths)
		{
			item.GlyphId = glyphId;
			item.Cluster = width;
			list.Add(item);
			glyphId++;
		}
		return list;
	}

	/// <summary>
	/// Must follow construction and come before lookups, width queries and subsetting.
	/// ReadFontTables resets layoutState, so the names applied during construction are applied
	/// again.
	/// </summary>
	public void Load()
	{
		ReadFontTables();
	}

	/// <summary>
	/// Subset pipeline: characters become glyph ids, the source offsets are read, glyph 0 and
	/// composite components are added, and new glyph-data and offset tables are built and wrapped
	/// in a complete font file.
	/// </summary>
	public byte[] BuildSubsetFromMap(ConcurrentDictionary<char, char> chars)
	{
		Dictionary<int, int> glyphs = MapCharsToGlyphs(chars);
		LocaOffsets offsets = ReadLocaOffsets(shortLocaFormat);
		// droppedGlyphCount is written only when some characters were lost, so a value from an
		// earlier call survives otherwise.
		if (glyphs.Count < chars.Count)
		{
			droppedGlyphCount = chars.Count - glyphs.Count;
		}
		// Glyph 0 and component glyphs are added after the drop count is taken, so they never
		// reduce it.
		AddCompositeComponents(glyphs, offsets);
		int[] newOffsets = null;
		byte[] glyphData = null;
		byte[] locaData = null;
		// BuildGlyfTable returns the unpadded byte total, which the directory records as the table
		// length; glyphData itself is padded to a multiple of four bytes.
		uint glyphDataLength = BuildGlyfTable(glyphs, offsets, out newOffsets, out glyphData);
		uint locaLength = (uint)BuildLocaTable(newOffsets, shortLocaFormat, out locaData);
		return BuildFontFile(locaData, glyphData, glyphDataLength, locaLength);
	}

	/// <summary>
	/// Each entry keeps its glyph-id key and stores its code point, or its first char when the code
	/// point is -1. Later steps use only the keys, so the stored value does not affect the output.
	/// </summary>
	internal byte[] BuildSubset(Dictionary<int, Glyph> glyphMap)
	{
		Dictionary<int, int> glyphs = new Dictionary<int, int>();
		foreach (KeyValuePair<int, Glyph> item in glyphMap)
		{
			if (item.Value.GetCodePoint() != -1)
			{
				glyphs[item.Key] = item.Value.GetCodePoint();
			}
			else
			{
				glyphs[item.Key] = (int)item.Value.GetChars()[0];
			}
		}
		LocaOffsets offsets = ReadLocaOffsets(shortLocaFormat);
		if (glyphs.Count < glyphMap.Count)
		{
			droppedGlyphCount = glyphMap.Count - glyphs.Count;
		}
		AddCompositeComponents(glyphs, offsets);
		int[] newOffsets = null;
		byte[] glyphData = null;
		byte[] locaData = null;
		uint glyphDataLength = BuildGlyfTable(glyphs, offsets, out newOffsets, out glyphData);
		uint locaLength = (uint)BuildLocaTable(newOffsets, shortLocaFormat, out locaData);
		return BuildFontFile(locaData, glyphData, glyphDataLength, locaLength);
	}

	public string MapText(string text)
	{
		if (text == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628296));
		}
		char[] array = new char[text.Length];
		int count = 0;
		int i = 0;
		int length = text.Length;
		while (i < length)
		{
			char c = text[i];
			GlyphCell glyph = LookupCharGlyph(c);
			if (!glyph.IsEmpty())
			{
				array[count++] = (char)glyph.GlyphId;
			}
			i++;
		}
		return new string(array, 0, count);
	}

	/// <summary>
	/// True only if every character passes HasCodeMapping. An empty string gives false, because
	/// result starts false and the loop never runs.
	/// </summary>
	internal bool CanEncodeText(string text)
	{
		bool result = false;
		if (text == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628297));
		}
		int i = 0;
		for (int length = text.Length; i < length; i++)
		{
			int code = text[i];
			if (HasCodeMapping(code))
			{
				result = true;
				continue;
			}
			result = false;
			break;
		}
		return result;
	}

	/// <summary>
	/// Returns the cell's Cluster, which the cmap readers fill with the width scaled to 1000 units.
	/// An empty cell is retried with the space glyph, and 0 is returned if that is empty too.
	/// </summary>
	public int GetGlyphIndex(char ch)
	{
		GlyphCell glyph = LookupCharGlyph(ch);
		glyph = ((!glyph.IsEmpty()) ? glyph : GetDefaultGlyph());
		if (glyph.IsEmpty())
		{
			return 0;
		}
		return glyph.Cluster;
	}

	/// <summary>
	/// Only the keys of chars are used. The result maps glyph id to character. Characters the font
	/// lacks come back from LookupCharGlyph as the space glyph and collapse onto its id, and cells
	/// reporting IsEmpty are skipped.
	/// </summary>
	internal Dictionary<int, int> MapCharsToGlyphs(ConcurrentDictionary<char, char> chars)
	{
		if (chars == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628414));
		}
		Dictionary<int, int> dictionary = new Dictionary<int, int>();
		foreach (KeyValuePair<char, char> item in chars)
		{
			char key = item.Key;
			GlyphCell glyph = LookupCharGlyph(key);
			if (glyph.IsEmpty())
			{
				continue;
			}
			dictionary[glyph.GlyphId] = key;
		}
		return dictionary;
	}

	/// <summary>
	/// The directory must be read first, because every table reader seeks to an offset taken from
	/// it.
	/// </summary>
	private void Initialize()
	{
		ReadTableDirectory();
		CmapTable names = ReadNameTable();
		HeadTable head = ReadHeadTable();
		ApplyNames(names);
		layoutState.FlagBits = head.MacStyle;
		RegisterComplexScripts();
	}

	private void RegisterComplexScripts()
	{
		ComplexScripts.Add(ScriptKind.Bengali);
		ComplexScripts.Add(ScriptKind.Devanagari);
		ComplexScripts.Add(ScriptKind.Gujarati);
		ComplexScripts.Add(ScriptKind.Gurmukhi);
		ComplexScripts.Add(ScriptKind.Kannada);
		ComplexScripts.Add(ScriptKind.Khmer);
		ComplexScripts.Add(ScriptKind.Malayalam);
		ComplexScripts.Add(ScriptKind.Oriya);
		ComplexScripts.Add(ScriptKind.Tamil);
		ComplexScripts.Add(ScriptKind.Telugu);
		ComplexScripts.Add(ScriptKind.Thai);
	}

	/// <summary>
	/// Reads the directory records and may shift every offset. One shift, taken from the shared
	/// cache or from probing the first entry against the system copy of that table, is applied to
	/// all entries. Collections are probed per entry. When no shift was settled, offsets are
	/// normalized to follow the directory instead.
	/// </summary>
	private void ReadTableDirectory()
	{
		reader.SeekTo(0L);
		CheckFontFormat();
		int tableCount = reader.ReadInt16();
		int offsetShift = 0;
		bool offsetResolved = false;
		// Skips the three 16-bit search fields that follow the table count.
		reader.Skip(6L);
		for (int i = 0; i < tableCount; i++)
		{
			IntTriple entry = default(IntTriple);
			string tag = reader.ReadString(4);
			// Each record is tag, checksum, offset and length, in that order.
			entry.Third = reader.ReadInt32();
			entry.First = reader.ReadInt32();
			entry.Second = reader.ReadInt32();
			// With auto-compression on, the shift is computed once per source font and shared
			// through the thread cache under its lock. The probe is skipped when a cached value
			// exists, when there is no source font, or when skipOffsetProbe is set.
			if (PdfDocument2.GetAutoCompress())
			{
				lock (PdfDocument2.GetThreadCache())
				{
					if (!offsetResolved && GetSourceFont() != null && PdfDocument2.GetThreadCache().GetFontOffsets().ContainsKey(GetSourceFont()) && !skipOffsetProbe)
					{
						offsetShift = PdfDocument2.GetThreadCache().GetFontOffsets()[GetSourceFont()];
						offsetResolved = true;
					}
					else if (!offsetResolved && GetSourceFont() != null && !PdfDocument2.GetThreadCache().GetFontOffsets().ContainsKey(GetSourceFont()) && !skipOffsetProbe)
					{
						offsetShift = FindTableOffset(entry, tag, reader);
						PdfDocument2.GetThreadCache().GetFontOffsets().Add(GetSourceFont(), offsetShift);
						offsetResolved = true;
					}
				}
			}
			else if (!offsetResolved)
			{
				// Without the shared cache, the probe runs on the first entry only. For
				// collections offsetResolved stays false, so each entry is probed and shifted by
				// its own result.
				offsetShift = FindTableOffset(entry, tag, reader);
				if (!isCollection)
				{
					offsetResolved = true;
				}
			}
			// Probed shifts are zero or negative, moving an entry back to where the system copy of
			// its table matched.
			if (offsetShift != 0)
			{
				entry.First += offsetShift;
			}
			GetTableDirectory()[tag] = entry;
		}
		// Normalization runs only when no shift was settled, and never for collections.
		if (offsetResolved)
		{
			return;
		}
		tableDataStart = reader.GetBaseStream().Position;
		if (!isCollection)
		{
			NormalizeTableOffsets();
		}
	}

	/// <summary>
	/// Makes the lowest table offset equal tableDataStart. For example, if the directory ends at
	/// 156 and the lowest offset is 1180, the shift is 1024 and every offset drops by 1024. A
	/// negative shift moves offsets up instead.
	/// </summary>
	private void NormalizeTableOffsets()
	{
		int minOffset = int.MaxValue;
		foreach (KeyValuePair<string, IntTriple> item in GetTableDirectory())
		{
			int offset = item.Value.First;
			if (minOffset <= offset)
			{
				continue;
			}
			minOffset = offset;
			// Scanning stops at the first offset at or before the directory end, so the minimum is
			// taken only over the entries seen up to that point.
			if (minOffset <= tableDataStart)
			{
				break;
			}
		}
		int shift = minOffset - (int)tableDataStart;
		if (shift != 0)
		{
			Dictionary<string, IntTriple> dictionary = new Dictionary<string, IntTriple>();
			foreach (KeyValuePair<string, IntTriple> item2 in GetTableDirectory())
			{
				IntTriple value = GetTableDirectory()[item2.Key];
				value.First -= shift;
				dictionary[item2.Key] = value;
			}
			tableDirectory = dictionary;
		}
	}

	/// <summary>
	/// Widths need hhea's metric count and head's units, and the cmap readers need glyphWidths
	/// because each cell stores a width. InitializeLayout comes last because BuildWidthTable
	/// performs lookups that rely on all of these.
	/// </summary>
	private void ReadFontTables()
	{
		layoutState = default(LayoutState);
		CmapTable names = ReadNameTable();
		HeadTable head = ReadHeadTable();
		shortLocaFormat = head.IndexToLocFormat == 0;
		HheaTable hhea = ReadHheaTable();
		Os2Table os2 = ReadOs2Table();
		PostTable post = ReadPostTable();
		glyphWidths = ReadWidths(hhea.NumberOfHMetrics, head.UnitsPerEm);
		EncodingRecord[] encodings = ReadCmapTable();
		InitializeLayout(names, head, hhea, os2, post, encodings);
	}

	/// <summary>
	/// True only when all three tables used by GetGlyphTable, GetLocaTable and GetGlyphOutlineTable
	/// are in the directory, judged by IsZeroMatch on the entry that GetTableEntry returns.
	/// </summary>
	internal bool HasGlyphTables()
	{
		if (GetTableEntry(StringResolver.Decode(-75517749)).IsZeroMatch() || GetTableEntry(StringResolver.Decode(-75517067)).IsZeroMatch() || GetTableEntry(StringResolver.Decode(-75517778)).IsZeroMatch())
		{
			return false;
		}
		return true;
	}

	private void InitializeLayout(CmapTable names, HeadTable head, HheaTable hhea, Os2Table os2, PostTable post, EncodingRecord[] encodings)
	{
		if (encodings == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628391));
		}
		ApplyNames(names);
		bool isSymbol = false;
		// The font counts as a symbol font if any encoding record has platform 3 and encoding 0.
		// That single flag then steers every lookup.
		for (int i = 0; i < encodings.Length; i++)
		{
			EncodingRecord record = encodings[i];
			if (GetEncoding(record.PlatformId, record.EncodingId) == CmapEncoding.Symbol)
			{
				isSymbol = true;
				break;
			}
		}
		layoutState.HasAnchor = isSymbol;
		layoutState.FlagBits = head.MacStyle;
		layoutState.IsVisible = post.IsFixedPitch != 0;
		layoutState.AdvanceWidth = post.ItalicAngle;
		// Metrics are rescaled to 1000 units per em. With UnitsPerEm 2048 the scale is 0.48828125,
		// so an ascender of 1854 becomes about 905.3.
		float scale = 1000f / (float)head.UnitsPerEm;
		layoutState.Spacing = (float)(int)os2.TypoAscender * scale;
		layoutState.Ascent = (float)(int)hhea.Ascender * scale;
		// A zero CapHeight, which includes OS/2 tables with Version 1 or below where it is never
		// read, falls back to 0.7 em, which is 700 after scaling.
		layoutState.OffsetX = (os2.CapHeight != 0) ? ((float)(int)os2.CapHeight * scale) : (0.7f * (float)head.UnitsPerEm * scale);
		layoutState.Leading = (float)(int)os2.TypoDescender * scale;
		layoutState.Descent = (float)(int)hhea.Descender * scale;
		// For example, at 1000 units per em, TypoAscender 800, TypoDescender -200 and TypoLineGap
		// 90 give 1090.
		layoutState.OffsetY = (float)((int)(os2.TypoAscender - os2.TypoDescender + os2.TypoLineGap) * scale);
		layoutState.GlyphIndex = (int)Math.Ceiling((float)(int)hhea.LineGap * scale);
		int left = (int)((float)(int)head.XMin * scale);
		// The bounds rectangle's top is the ascent plus the rounded-up line gap, rounded up again;
		// its bottom is the descent truncated toward zero.
		int top = (int)Math.Ceiling(layoutState.Ascent + (float)layoutState.GlyphIndex);
		int right = (int)((float)(int)head.XMax * scale);
		int bottom = (int)layoutState.Descent;
		layoutState.Font = new BoundsRect(left, top, right, bottom);
		layoutState.Scale = 80f;
		// HasAnchor must be set above and the widths must already be loaded, because
		// BuildWidthTable performs lookups.
		layoutState.ClusterMap = BuildWidthTable();
		layoutState.IsMarked = GetTableDirectory().ContainsKey(StringResolver.Decode(-75517058));
		layoutState.Width = (float)head.UnitsPerEm / (float)os2.SubscriptYSize;
		layoutState.Height = (float)head.UnitsPerEm / (float)os2.SuperscriptYSize;
	}

	/// <summary>
	/// Reads every name record, returning to the next 12-byte record slot after each string read.
	/// Only records whose platform kind matches the running OS are stored. The rest stay default
	/// with NameId 0, which ApplyNames ignores, and on an OS that GetPlatformName maps to neither
	/// kind, no record is stored.
	/// </summary>
	private CmapTable ReadNameTable()
	{
		CmapSubtableEntry record = default(CmapSubtableEntry);
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75667581));
		reader.SeekTo(entry.First);
		CmapTable result = default(CmapTable);
		result.Format = reader.ReadUInt16();
		result.Count = reader.ReadUInt16();
		result.StringOffset = reader.ReadUInt16();
		result.Records = new CmapSubtableEntry[result.Count];
		long position = reader.GetBaseStream().Position;
		int recordSize = 12;
		for (int i = 0; i < result.Count; i++)
		{
			reader.SeekTo(position);
			record.PlatformId = reader.ReadUInt16();
			record.EncodingId = reader.ReadUInt16();
			record.LanguageId = reader.ReadUInt16();
			record.NameId = reader.ReadUInt16();
			record.Length = reader.ReadUInt16();
			record.Offset = reader.ReadUInt16();
			// Each string lives at the table start plus StringOffset plus the record's own offset.
			long offset = entry.First + result.StringOffset + record.Offset;
			reader.SeekTo(offset);
			bool isUnicode = record.PlatformId == 0 || record.PlatformId == 3;
			record.Value = reader.ReadString(record.Length, isUnicode);
			// Platform 1 with encoding 0 counts as Macintosh. Every other record, including
			// platform 0, counts as Microsoft.
			PlatformKind platform = (GetEncoding(record.PlatformId, record.EncodingId) == CmapEncoding.Macintosh) ? PlatformKind.Macintosh : PlatformKind.Microsoft;
			string currentPlatform = GetPlatformName();
			if (platform.ToString() == currentPlatform)
			{
				result.Records[i] = record;
			}
			position += recordSize;
		}
		return result;
	}

	/// <summary>
	/// Reads the fields in file order, so the sequence of reads must not change. It also publishes
	/// UnitsPerEm on the instance.
	/// </summary>
	private HeadTable ReadHeadTable()
	{
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75516987));
		reader.SeekTo(entry.First);
		HeadTable result = default(HeadTable);
		result.Version = reader.ReadF2Dot14();
		result.FontRevision = reader.ReadF2Dot14();
		result.ChecksumAdjustment = reader.ReadUInt32();
		result.MagicNumber = reader.ReadUInt32();
		result.Flags = reader.ReadUInt16();
		UnitsPerEm = (result.UnitsPerEm = reader.ReadUInt16());
		result.Created = reader.ReadInt64();
		result.Modified = reader.ReadInt64();
		result.XMin = reader.ReadInt16();
		result.YMin = reader.ReadInt16();
		result.XMax = reader.ReadInt16();
		result.YMax = reader.ReadInt16();
		result.MacStyle = reader.ReadUInt16();
		result.LowestRecPpem = reader.ReadUInt16();
		result.FontDirectionHint = reader.ReadInt16();
		result.IndexToLocFormat = reader.ReadInt16();
		result.GlyphDataFormat = reader.ReadInt16();
		return result;
	}

	/// <summary>
	/// NumberOfHMetrics, the last field read, sets how many widths ReadWidths reads. The 10 skipped
	/// bytes sit between the caret fields and MetricDataFormat.
	/// </summary>
	private HheaTable ReadHheaTable()
	{
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75516943));
		reader.SeekTo(entry.First);
		HheaTable result = default(HheaTable);
		result.Version = reader.ReadF2Dot14();
		result.Ascender = reader.ReadInt16();
		result.Descender = reader.ReadInt16();
		result.LineGap = reader.ReadInt16();
		result.AdvanceWidthMax = reader.ReadUInt16();
		result.MinLeftSideBearing = reader.ReadInt16();
		result.MinRightSideBearing = reader.ReadInt16();
		result.XMaxExtent = reader.ReadInt16();
		result.CaretSlopeRise = reader.ReadInt16();
		result.CaretSlopeRun = reader.ReadInt16();
		reader.Skip(10L);
		result.MetricDataFormat = reader.ReadInt16();
		result.NumberOfHMetrics = reader.ReadUInt16();
		return result;
	}

	/// <summary>
	/// With resolved true, looks up the glyph-id-keyed resolved map; otherwise looks up ucs4Map. A
	/// missing key returns a default cell.
	/// </summary>
	internal GlyphCell FindGlyph(int key, bool resolved)
	{
		if (resolved)
		{
			GetResolvedGlyphMap().TryGetValue(key, out var value);
			return value;
		}
		// Reading Count forces the resolved map to be built, which may replace an empty ucs4Map
		// with the Unicode or byte code map before the lookup below.
		_ = GetResolvedGlyphMap().Count;
		GetUcs4Map().TryGetValue(key, out var value2);
		return value2;
	}

	/// <summary>
	/// Fields after CodePageRange2 are read only when Version is above 1. For older tables XHeight
	/// and CapHeight stay 0, which triggers the cap-height fallback in InitializeLayout.
	/// </summary>
	private Os2Table ReadOs2Table()
	{
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75517118));
		reader.SeekTo(entry.First);
		Os2Table result = default(Os2Table);
		result.Version = reader.ReadUInt16();
		result.XAvgCharWidth = reader.ReadInt16();
		result.WeightClass = reader.ReadUInt16();
		result.WidthClass = reader.ReadUInt16();
		result.FsType = reader.ReadInt16();
		result.SubscriptXSize = reader.ReadInt16();
		result.SubscriptYSize = reader.ReadInt16();
		result.SubscriptXOffset = reader.ReadInt16();
		result.SubscriptYOffset = reader.ReadInt16();
		result.SuperscriptXSize = reader.ReadInt16();
		result.SuperscriptYSize = reader.ReadInt16();
		result.SuperscriptXOffset = reader.ReadInt16();
		result.SuperscriptYOffset = reader.ReadInt16();
		result.StrikeoutSize = reader.ReadInt16();
		result.StrikeoutPosition = reader.ReadInt16();
		result.FamilyClass = reader.ReadInt16();
		result.Panose = reader.ReadBytes(10);
		result.UnicodeRange1 = reader.ReadUInt32();
		result.UnicodeRange2 = reader.ReadUInt32();
		result.UnicodeRange3 = reader.ReadUInt32();
		result.UnicodeRange4 = reader.ReadUInt32();
		result.VendorId = reader.ReadBytes(4);
		result.Selection = reader.ReadUInt16();
		result.FirstCharIndex = reader.ReadUInt16();
		result.LastCharIndex = reader.ReadUInt16();
		result.TypoAscender = reader.ReadInt16();
		result.TypoDescender = reader.ReadInt16();
		result.TypoLineGap = reader.ReadInt16();
		result.WinAscent = reader.ReadUInt16();
		result.WinDescent = reader.ReadUInt16();
		result.CodePageRange1 = reader.ReadUInt32();
		result.CodePageRange2 = reader.ReadUInt32();
		if (result.Version > 1)
		{
			result.XHeight = reader.ReadInt16();
			result.CapHeight = reader.ReadInt16();
			result.DefaultChar = reader.ReadUInt16();
			result.BreakChar = reader.ReadUInt16();
			result.MaxContext = reader.ReadUInt16();
		}
		return result;
	}

	/// <summary>
	/// Reads the fixed header fields in order; IsFixedPitch and ItalicAngle are the ones
	/// InitializeLayout uses.
	/// </summary>
	private PostTable ReadPostTable()
	{
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75517029));
		reader.SeekTo(entry.First);
		PostTable result = new PostTable
		{
			FormatType = reader.ReadF2Dot14(),
			ItalicAngle = reader.ReadF2Dot14(),
			UnderlinePosition = reader.ReadInt16(),
			UnderlineThickness = reader.ReadInt16(),
			IsFixedPitch = reader.ReadUInt32(),
			MinMemType42 = reader.ReadUInt32(),
			MaxMemType42 = reader.ReadUInt32(),
			MinMemType1 = reader.ReadUInt32(),
			MaxMemType1 = reader.ReadUInt32()
		};
		return result;
	}

	/// <summary>
	/// Reads only metricCount advance widths and scales each to 1000 units with integer division:
	/// 1229 in a 2048-unit em gives 600. Glyphs past the last entry take the last width through
	/// GetGlyphWidth.
	/// </summary>
	private int[] ReadWidths(int metricCount, int unitsPerEm)
	{
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75517044));
		reader.SeekTo(entry.First);
		int[] array = new int[metricCount];
		for (int i = 0; i < metricCount; i++)
		{
			HmtxEntry metric = default(HmtxEntry);
			metric.AdvanceWidth = reader.ReadUInt16();
			metric.LeftSideBearing = reader.ReadInt16();
			int width = metric.AdvanceWidth * 1000 / unitsPerEm;
			array[i] = width;
		}
		return array;
	}

	/// <summary>
	/// Reads the encoding records and parses each subtable at once. The position is saved after
	/// each record because ReadCmapSubtable seeks away. A later subtable overwrites earlier entries
	/// for the same key in a shared map.
	/// </summary>
	private EncodingRecord[] ReadCmapTable()
	{
		CmapHeader header = default(CmapHeader);
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75516976));
		reader.SeekTo(entry.First);
		header.Version = reader.ReadUInt16();
		header.TableCount = reader.ReadUInt16();
		long position = reader.GetBaseStream().Position;
		EncodingRecord[] array = new EncodingRecord[header.TableCount];
		for (int i = 0; i < header.TableCount; i++)
		{
			reader.SeekTo(position);
			EncodingRecord record = default(EncodingRecord);
			record.PlatformId = reader.ReadUInt16();
			record.EncodingId = reader.ReadUInt16();
			record.Offset = reader.ReadUInt32();
			position = reader.GetBaseStream().Position;
			ReadCmapSubtable(record);
			array[i] = record;
		}
		return array;
	}

	/// <summary>
	/// Records whose platform and encoding pair GetEncoding does not know are skipped before any
	/// map is touched, so AddGlyphById and AddGlyphByCode always receive a handled encoding.
	/// Subtable formats other than the four listed are ignored.
	/// </summary>
	private void ReadCmapSubtable(EncodingRecord record)
	{
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75516976));
		reader.SeekTo(entry.First + record.Offset);
		SubtableFormat format = (SubtableFormat)reader.ReadUInt16();
		CmapEncoding encoding = GetEncoding(record.PlatformId, record.EncodingId);
		if (encoding == CmapEncoding.Unknown)
		{
			return;
		}
		switch (format)
		{
		case SubtableFormat.Apple:
			ReadFormat0(record, encoding);
			break;
		case SubtableFormat.Microsoft:
			ReadFormat4(record, encoding);
			break;
		case SubtableFormat.Trimmed:
			ReadFormat6(record, encoding);
			break;
		case SubtableFormat.MicrosoftExt:
			ReadFormat12(record, encoding);
			break;
		}
	}

	/// <summary>
	/// Skips the reserved, length and language fields, then reads the groups. nextCode is the first
	/// code not yet covered, so overlapping groups are trimmed and covered ones dropped. After a
	/// group ending at 0x60, a group 0x5E to 0x70 starting at glyph 10 becomes 0x61 to 0x70
	/// starting at glyph 13.
	/// </summary>
	private void ReadFormat12(EncodingRecord record, CmapEncoding encoding)
	{
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75516976));
		reader.SeekTo(entry.First + record.Offset);
		reader.ReadUInt16();
		reader.Skip(2L);
		reader.ReadInt32();
		reader.Skip(4L);
		int groupCount = reader.ReadInt32();
		int nextCode = 0;
		for (int group = 0; group < groupCount; group++)
		{
			int startCode = reader.ReadInt32();
			int endCode = reader.ReadInt32();
			int glyphId = reader.ReadInt32();
			endCode = Math.Min(endCode, 0x10FFFF);
			if (endCode < nextCode || startCode > endCode)
			{
				continue;
			}
			if (startCode < nextCode)
			{
				glyphId += nextCode - startCode;
				startCode = nextCode;
			}
			nextCode = endCode + 1;
			for (int code = startCode; code <= endCode; code++)
			{
				GlyphCell glyph = default(GlyphCell);
				glyph.Flags = code;
				glyph.Cluster = GetGlyphWidth(glyphId);
				glyph.GlyphId = glyphId;
				// These entries are keyed by code, not by glyph id.
				AddGlyphByCode(glyph, encoding, true);
				glyphId++;
			}
		}
	}

	/// <summary>
	/// Reads exactly 256 one-byte glyph ids, one per code. maxByteCode ends at 255, so byte lookups
	/// wrap codes modulo 256.
	/// </summary>
	private void ReadFormat0(EncodingRecord record, CmapEncoding encoding)
	{
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75516976));
		reader.SeekTo(entry.First + record.Offset);
		ByteEncodingHeader header = default(ByteEncodingHeader);
		header.Format = reader.ReadUInt16();
		header.Length = reader.ReadUInt16();
		header.Language = reader.ReadUInt16();
		int codeCount = 256;
		for (int i = 0; i < codeCount; i++)
		{
			GlyphCell glyph = default(GlyphCell);
			glyph.GlyphId = reader.ReadByte();
			glyph.Cluster = GetGlyphWidth(glyph.GlyphId);
			glyph.Flags = i;
			GetByteCodeMap()[i] = glyph;
			AddGlyphById(glyph, encoding);
			maxByteCode = Math.Max(i, maxByteCode);
		}
	}

	/// <summary>
	/// Segments fill unicodeCodeMap for Unicode encodings and byteCodeMap otherwise, keyed by code.
	/// Each cell also goes to the glyph-keyed map for its encoding.
	/// </summary>
	private void ReadFormat4(EncodingRecord record, CmapEncoding encoding)
	{
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75516976));
		reader.SeekTo(entry.First + record.Offset);
		Dictionary<int, GlyphCell> map = ((encoding != CmapEncoding.Unicode) ? GetByteCodeMap() : GetUnicodeCodeMap());
		Format4Header header = default(Format4Header);
		header.Format = reader.ReadUInt16();
		header.Length = reader.ReadUInt16();
		header.Language = reader.ReadUInt16();
		header.SegCountX2 = reader.ReadUInt16();
		header.SearchRange = reader.ReadUInt16();
		header.EntrySelector = reader.ReadUInt16();
		header.RangeShift = reader.ReadUInt16();
		int segCount = header.SegCountX2 / 2;
		header.EndCodes = ReadUInt16Array(segCount);
		header.ReservedPad = reader.ReadUInt16();
		header.StartCodes = ReadUInt16Array(segCount);
		header.IdDeltas = ReadUInt16Array(segCount);
		header.IdRangeOffsets = ReadUInt16Array(segCount);
		// The words left after the 8 header words and the four segment arrays are glyph ids.
		// Length 64 with 3 segments gives 32 - 8 - 12 = 12 ids. Max keeps the count at 0 for short
		// lengths.
		int glyphIdCount = Math.Max(0, header.Length / 2 - 8 - segCount * 4);
		header.GlyphIds = ReadUInt16Array(glyphIdCount);
		int glyphId = 0;
		int index = 0;
		for (int i = 0; i < segCount; i++)
		{
			int endCode = header.EndCodes[i];
			// Code 0xFFFF is never mapped; the loop stops there even if the segment runs to it.
			for (int code = header.StartCodes[i]; code <= endCode && code != 65535; code++)
			{
				if (header.IdRangeOffsets[i] == 0)
				{
					// The delta sum wraps modulo 65536: code 0x41 with delta 0xFFE3 gives 0x24.
					glyphId = code + header.IdDeltas[i] & 0xFFFF;
				}
				else
				{
					// IdRangeOffsets[i] is a byte offset from that entry's own slot, and that
					// array ends where GlyphIds begins. So i + offset/2 - segCount, plus the
					// code's distance from StartCodes[i], indexes GlyphIds. With segCount 2, i 1,
					// offset 2 and the start code, the index is 0. Out-of-range indexes skip the
					// code.
					index = i + header.IdRangeOffsets[i] / 2 - segCount + code - header.StartCodes[i];
					if (index < 0 || index >= header.GlyphIds.Length)
					{
						continue;
					}
					glyphId = header.GlyphIds[index] + header.IdDeltas[i] & 0xFFFF;
				}
				GlyphCell glyph = default(GlyphCell);
				glyph.GlyphId = glyphId;
				glyph.Cluster = GetGlyphWidth(glyph.GlyphId);
				// For symbol subtables, a code whose high byte is 0xF0 is stored under its low
				// byte, matching the folding in LookupCharGlyph.
				int mappedCode = ((encoding != CmapEncoding.Symbol) ? code : (((code & 0xFF00) != 61440) ? code : (code & 0xFF)));
				glyph.Flags = mappedCode;
				map[mappedCode] = glyph;
				AddGlyphById(glyph, encoding);
			}
		}
	}

	/// <summary>
	/// Maps a dense run of codes beginning at FirstCode into byteCodeMap. maxByteCode becomes the
	/// last code, which sets the modulus for byte lookups.
	/// </summary>
	private void ReadFormat6(EncodingRecord record, CmapEncoding encoding)
	{
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75516976));
		reader.SeekTo(entry.First + record.Offset);
		ChannelValues header = default(ChannelValues);
		header.Format = reader.ReadUInt16();
		header.Length = reader.ReadUInt16();
		header.Language = reader.ReadUInt16();
		header.FirstCode = reader.ReadUInt16();
		header.EntryCount = reader.ReadUInt16();
		for (int i = 0; i < header.EntryCount; i++)
		{
			GlyphCell glyph = default(GlyphCell);
			glyph.GlyphId = reader.ReadUInt16();
			glyph.Cluster = GetGlyphWidth(glyph.GlyphId);
			glyph.Flags = i + header.FirstCode;
			GetByteCodeMap()[glyph.Flags] = glyph;
			AddGlyphById(glyph, encoding);
			maxByteCode = Math.Max(glyph.Flags, maxByteCode);
		}
	}

	/// <summary>
	/// The entry count comes from the directory length, clamped to the bytes left in the stream. In
	/// the short format each value is doubled into a byte offset, so a stored 0x0100 becomes 512.
	/// </summary>
	private LocaOffsets ReadLocaOffsets(bool shortFormat)
	{
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75516945));
		reader.SeekTo(entry.First);
		LocaOffsets result = default(LocaOffsets);
		uint[] array = null;
		int tableLength = (int)Math.Max(0L, Math.Min((long)entry.Second, reader.GetBaseStream().Length - entry.First));
		if (shortFormat)
		{
			int count = tableLength / 2;
			array = new uint[count];
			for (int i = 0; i < count; i++)
			{
				array[i] = (uint)(reader.ReadUInt16() * 2);
			}
		}
		else
		{
			int count2 = tableLength / 4;
			array = new uint[count2];
			for (int j = 0; j < count2; j++)
			{
				array[j] = reader.ReadUInt32();
			}
		}
		result.Offsets = array;
		return result;
	}

	private ushort[] ReadUInt16Array(int count)
	{
		ushort[] array = new ushort[count];
		for (int i = 0; i < count; i++)
		{
			array[i] = reader.ReadUInt16();
		}
		return array;
	}

	private uint[] ReadUInt32Array(int count)
	{
		uint[] array = new uint[count];
		for (int i = 0; i < count; i++)
		{
			array[i] = reader.ReadUInt32();
		}
		return array;
	}

	/// <summary>
	/// Keys the cell by glyph id, so a later code for the same glyph replaces the earlier cell.
	/// </summary>
	private void AddGlyphById(GlyphCell glyph, CmapEncoding encoding)
	{
		Dictionary<int, GlyphCell> dictionary = null;
		switch (encoding)
		{
		case CmapEncoding.Unicode:
			dictionary = GetUnicodeGlyphMap();
			break;
		case CmapEncoding.Symbol:
		case CmapEncoding.Macintosh:
			dictionary = GetSymbolGlyphMap();
			break;
		case CmapEncoding.UnicodeUCS4:
			dictionary = GetUcs4Map();
			break;
		}
		dictionary[glyph.GlyphId] = glyph;
	}

	/// <summary>
	/// Keys the cell by its code, held in Flags.
	/// </summary>
	private void AddGlyphByCode(GlyphCell glyph, CmapEncoding encoding, bool byCode)
	{
		Dictionary<int, GlyphCell> dictionary = null;
		switch (encoding)
		{
		case CmapEncoding.Unicode:
			dictionary = GetUnicodeGlyphMap();
			break;
		case CmapEncoding.Symbol:
		case CmapEncoding.Macintosh:
			dictionary = GetSymbolGlyphMap();
			break;
		case CmapEncoding.UnicodeUCS4:
			dictionary = GetUcs4Map();
			break;
		}
		dictionary[glyph.Flags] = glyph;
	}

	/// <summary>
	/// Ids beyond the width table take the last width, since only NumberOfHMetrics widths are read.
	/// </summary>
	private int GetGlyphWidth(int glyphId)
	{
		int index = ((glyphId < glyphWidths.Length) ? glyphId : (glyphWidths.Length - 1));
		return glyphWidths[index];
	}

	/// <summary>
	/// Builds 256 widths indexed by byte. For symbol fonts the byte is used directly as a
	/// character. Otherwise it is decoded with the configured single-byte encoding, with '?' if
	/// decoding yields nothing. An empty cell falls back to the space width, then to 0.
	/// </summary>
	private int[] BuildWidthTable()
	{
		int[] array = new int[256];
		if (layoutState.HasAnchor)
		{
			for (int i = 0; i < 256; i++)
			{
				GlyphCell glyph = LookupCharGlyph((char)i);
				array[i] = (glyph.IsEmpty() ? 0 : glyph.Cluster);
			}
			return array;
		}
		byte[] bytes = new byte[1];
		char fallback = '?';
		char space = ' ';
		for (int j = 0; j < 256; j++)
		{
			bytes[0] = (byte)j;
			string text = string.Empty;
			text = (UseManagedEncoding ? new CharMapEncoding().GetString(bytes, 0, bytes.Length) : SingleByteEncoding.GetString(bytes, 0, bytes.Length));
			char c = ((text.Length > 0) ? text[0] : fallback);
			GlyphCell glyph2 = LookupCharGlyph(c);
			if (!glyph2.IsEmpty())
			{
				array[j] = glyph2.Cluster;
				continue;
			}
			glyph2 = LookupCharGlyph(space);
			array[j] = (glyph2.IsEmpty() ? 0 : glyph2.Cluster);
		}
		return array;
	}

	/// <summary>
	/// Accepts three leading tags as a single font. Any other tag is treated as a collection, which
	/// must carry the expected signature and a non-negative font count. Only the first font's
	/// offset is followed, and its tag is read in place of the outer one.
	/// </summary>
	private void CheckFontFormat()
	{
		int tag = reader.ReadInt32();
		if (tag == 1953658213)
		{
			isAppleTrueType = true;
		}
		switch (tag)
		{
		case 65536:
		case 1330926671:
		case 1953658213:
			break;
		default:
			isCollection = true;
			reader.SeekTo(0L);
			if (reader.ReadString(4) != StringResolver.Decode(-75628396))
			{
				throw new FontException(StringResolver.Decode(-75628381));
			}
			reader.Skip(4L);
			// After this check the first font offset is read and followed, and that font's own tag
			// is read.
			if (reader.ReadInt32() < 0)
			{
				throw new FontException(StringResolver.Decode(-75628381));
			}
			reader.SeekTo(reader.ReadInt32());
			tag = reader.ReadInt32();
			break;
		}
		// isAppleTrueType is decided from the outer tag only, while this check uses the tag after
		// any collection redirect.
		if (tag == 1330926671)
		{
			IsCffFont = true;
		}
	}

	/// <summary>
	/// Returns the PlatformKind name for Windows-family platform ids and MacOSX, and an empty
	/// string for any other platform.
	/// </summary>
	private string GetPlatformName()
	{
		PlatformID platform = Environment.OSVersion.Platform;
		string result = string.Empty;
		switch (platform)
		{
		case PlatformID.Win32S:
		case PlatformID.Win32Windows:
		case PlatformID.Win32NT:
		case PlatformID.WinCE:
			result = PlatformKind.Microsoft.ToString();
			break;
		case PlatformID.MacOSX:
			result = PlatformKind.Macintosh.ToString();
			break;
		}
		return result;
	}

	/// <summary>
	/// Recognizes four platform and encoding pairs. Every other pair is Unknown, which
	/// ReadCmapSubtable skips.
	/// </summary>
	private CmapEncoding GetEncoding(int platformId, int encodingId)
	{
		CmapEncoding result = CmapEncoding.Unknown;
		if (platformId == 3 && encodingId == 0)
		{
			result = CmapEncoding.Symbol;
		}
		else if (platformId == 3 && encodingId == 1)
		{
			result = CmapEncoding.Unicode;
		}
		else if (platformId == 1 && encodingId == 0)
		{
			result = CmapEncoding.Macintosh;
		}
		else if (platformId == 3 && encodingId == 10)
		{
			result = CmapEncoding.UnicodeUCS4;
		}
		return result;
	}

	/// <summary>
	/// An absent tag yields a default triple with zero offset and length. Callers test presence
	/// with IsZeroMatch, and table readers given such an entry seek to offset 0.
	/// </summary>
	private IntTriple GetTableEntry(string tag)
	{
		if (tag == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628478));
		}
		object entry = null;
		IntTriple result = default(IntTriple);
		if (GetTableDirectory().ContainsKey(tag))
		{
			entry = GetTableDirectory()[tag];
		}
		if (entry != null)
		{
			result = (IntTriple)entry;
		}
		return result;
	}

	/// <summary>
	/// Ensures glyph 0 is kept and adds the direct components of every composite glyph already
	/// listed. Components added here are not themselves scanned.
	/// </summary>
	private void AddCompositeComponents(Dictionary<int, int> glyphs, LocaOffsets offsets)
	{
		if (glyphs == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628455));
		}
		if (!glyphs.ContainsKey(0))
		{
			glyphs.Add(0, 0);
		}
		// Iterates a copy, because AddComponentGlyphs adds keys to glyphs and a dictionary cannot
		// change while it is being enumerated.
		Dictionary<int, int> dictionary = new Dictionary<int, int>(glyphs.Count);
		foreach (KeyValuePair<int, int> item in glyphs)
		{
			dictionary.Add(item.Key, item.Value);
		}
		foreach (KeyValuePair<int, int> item2 in dictionary)
		{
			int key = item2.Key;
			AddComponentGlyphs(glyphs, key, offsets);
		}
	}

	/// <summary>
	/// Reads one glyph record and adds each component id it references, with value 0 since
	/// components have no character of their own.
	/// </summary>
	private void AddComponentGlyphs(Dictionary<int, int> glyphs, int glyphId, LocaOffsets offsets)
	{
		if (glyphs == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628460));
		}
		// Ids with no following offset, and glyphs whose two offsets are equal (empty outlines),
		// have nothing to read.
		if (glyphId >= offsets.Offsets.Length - 1)
		{
			return;
		}
		uint offset = offsets.Offsets[glyphId];
		if (offset == offsets.Offsets[glyphId + 1])
		{
			return;
		}
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75516934));
		reader.SeekTo(entry.First + offset);
		CompositeGlyphHeader header = default(CompositeGlyphHeader);
		header.ContourCount = reader.ReadInt16();
		header.XMin = reader.ReadInt16();
		header.YMin = reader.ReadInt16();
		header.XMax = reader.ReadInt16();
		header.YMax = reader.ReadInt16();
		// A non-negative contour count marks a simple glyph with no components.
		if (header.ContourCount >= 0)
		{
			return;
		}
		int skip = 0;
		while (true)
		{
			ushort flags = reader.ReadUInt16();
			int componentId = reader.ReadUInt16();
			if (!glyphs.ContainsKey(componentId))
			{
				glyphs.Add(componentId, 0);
			}
			// Bit 0x20 means another component follows. The loop ends after the last component
			// without reading anything further.
			if ((flags & 0x20) == 0)
			{
				break;
			}
			// Argument bytes are 4 with bit 0x1 and 2 without it. Then 0x8 adds 2, or else 0x40
			// adds 4, or else 0x80 adds 8: flags 0x29 skip 6 bytes.
			skip = (((flags & 1) != 0) ? 4 : 2);
			skip = (((flags & 8) == 0) ? (((flags & 0x40) != 0) ? (skip + 4) : (((flags & 0x80) == 0) ? skip : (skip + 8))) : (skip + 2));
			reader.Skip(skip);
		}
	}

	/// <summary>
	/// Keeps an offset slot for every source glyph, so glyph ids are unchanged and unkept glyphs
	/// become empty. Keeping glyphs 0 and 3 with lengths 10 and 20 gives offsets 0,10,10,10,30,30
	/// and onward.
	/// </summary>
	private uint BuildGlyfTable(Dictionary<int, int> glyphs, LocaOffsets offsets, out int[] newOffsets, out byte[] glyphData)
	{
		if (glyphs == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628445));
		}
		newOffsets = new int[offsets.Offsets.Length];
		List<int> list = new List<int>(glyphs.Keys);
		int[] glyphIds = list.ToArray();
		// Sorting lets the second pass walk ids and offset slots together. Ids at or past the slot
		// count are never reached and are left out.
		Array.Sort(glyphIds);
		int position = 0;
		uint totalLength = 0u;
		IntTriple entry = GetTableEntry(StringResolver.Decode(-75516934));
		for (int i = 0; i < glyphIds.Length; i++)
		{
			int glyphId = glyphIds[i];
			if (offsets.Offsets.Length != 0 && IsGlyphRangeValid(offsets, glyphId, entry.Second))
			{
				totalLength += offsets.Offsets[glyphId + 1] - offsets.Offsets[glyphId];
			}
		}
		uint alignedLength = Align4(totalLength);
		glyphData = new byte[alignedLength];
		position = 0;
		int nextIndex = 0;
		for (int j = 0; j < newOffsets.Length; j++)
		{
			newOffsets[j] = position;
			if (nextIndex < glyphIds.Length && glyphIds[nextIndex] == j)
			{
				nextIndex++;
				newOffsets[j] = position;
				if (!IsGlyphRangeValid(offsets, j, entry.Second))
				{
					continue;
				}
				int start = (int)offsets.Offsets[j];
				int length = (int)offsets.Offsets[j + 1] - start;
				// A range is copied only when it is non-empty and fits in the padded buffer.
				if (length > 0 && (long)position + length <= glyphData.Length)
				{
					reader.SeekTo(entry.First + start);
					reader.ReadInto(glyphData, position, length);
					position += length;
				}
			}
		}
		return totalLength;
	}

	/// <summary>
	/// Valid when both offsets exist, the table length is non-negative, and the range is ordered
	/// and ends inside the table.
	/// </summary>
	private bool IsGlyphRangeValid(LocaOffsets offsets, int glyphId, int tableLength)
	{
		if (glyphId < 0 || glyphId + 1 >= offsets.Offsets.Length || tableLength < 0)
		{
			return false;
		}
		uint start = offsets.Offsets[glyphId];
		uint end = offsets.Offsets[glyphId + 1];
		return start <= end && end <= (uint)tableLength;
	}

	/// <summary>
	/// Returns the unpadded byte length while the buffer is padded. Five short offsets give length
	/// 10 in a 12-byte buffer, each value halved, so 30 is written as 15.
	/// </summary>
	private int BuildLocaTable(int[] offsets, bool shortFormat, out byte[] locaData)
	{
		if (offsets == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628418));
		}
		int length = (shortFormat ? (offsets.Length * 2) : (offsets.Length * 4));
		BigEndianWriter writer = new BigEndianWriter((int)Align4((uint)length));
		locaData = writer.GetBuffer();
		for (int i = 0; i < offsets.Length; i++)
		{
			int offset = offsets[i];
			if (shortFormat)
			{
				offset /= 2;
				writer.Write((short)offset);
			}
			else
			{
				writer.Write(offset);
			}
		}
		return length;
	}

	/// <summary>
	/// Writes the header, then the directory, then the table bodies, all in the same tag order.
	/// With 9 tables the selector is 3, searchRange is 128 and rangeShift is 16.
	/// </summary>
	private byte[] BuildFontFile(byte[] locaData, byte[] glyphData, uint glyphDataLength, uint locaLength)
	{
		if (locaData == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628427));
		}
		if (glyphData == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628544));
		}
		GetTableOrder();
		short tableCount = 0;
		int size = CalculateFontSize(locaData, glyphData, out tableCount);
		BigEndianWriter writer = new BigEndianWriter(size);
		writer.Write(65536);
		writer.Write(tableCount);
		short selector = entrySelectors[tableCount];
		writer.Write((short)((1 << (selector & 0x1F)) * 16));
		writer.Write(selector);
		writer.Write((short)((tableCount - (1 << (selector & 0x1F))) * 16));
		WriteTableDirectory(writer, tableCount, locaData, glyphData, glyphDataLength, locaLength);
		WriteTables(writer, locaData, glyphData);
		return writer.GetBuffer();
	}

	/// <summary>
	/// Starts the count at 2 for the rebuilt glyph-data and offset tables and adds one for each
	/// other listed tag present, padding each copied table to 4 bytes. Seven other tables give a
	/// count of 9 and a 156-byte header.
	/// </summary>
	private int CalculateFontSize(byte[] locaData, byte[] glyphData, out short tableCount)
	{
		if (locaData == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628513));
		}
		if (glyphData == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628502));
		}
		tableCount = 2;
		int size = 0;
		string[] tables = GetTableOrder();
		foreach (string tag in tables)
		{
			if (tag != StringResolver.Decode(-75516934) && tag != StringResolver.Decode(-75516945))
			{
				IntTriple entry = GetTableEntry(tag);
				if (!entry.IsZeroMatch())
				{
					tableCount = (short)(tableCount + 1);
					size += (int)Align4((uint)entry.Second);
				}
			}
		}
		size += locaData.Length;
		size += glyphData.Length;
		int headerSize = tableCount * 16 + 12;
		return size + headerSize;
	}

	/// <summary>
	/// Sums each byte column separately and recombines them, which equals adding the data as
	/// big-endian 32-bit words with wraparound: bytes 00 01 00 02 give 0x00010002. The callers pass
	/// buffers already padded to four bytes.
	/// </summary>
	private int CalculateChecksum(byte[] data)
	{
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628511));
		}
		int index = 0;
		int byte3 = 0;
		int byte2 = 0;
		int byte1 = 0;
		int byte0 = 0;
		int wordCount = (data.Length + 1) / 4;
		for (int i = 0; i < wordCount; i++)
		{
			byte0 += data[index++] & 0xFF;
			byte1 += data[index++] & 0xFF;
			byte2 += data[index++] & 0xFF;
			byte3 += data[index++] & 0xFF;
		}
		return byte3 + (byte2 << 8) + (byte1 << 16) + (byte0 << 24);
	}

	/// <summary>
	/// The first table starts after the header and directory, and each offset advances by the
	/// padded length. The two rebuilt tables get fresh checksums and lengths; the others keep their
	/// source checksum and length.
	/// </summary>
	private void WriteTableDirectory(BigEndianWriter writer, short tableCount, byte[] locaData, byte[] glyphData, uint glyphDataLength, uint locaLength)
	{
		if (writer == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628484));
		}
		if (locaData == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628085));
		}
		if (glyphData == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628090));
		}
		string[] tables = GetTableOrder();
		uint offset = (uint)(tableCount * 16 + 12);
		uint length = 0u;
		foreach (string tag in tables)
		{
			IntTriple entry = GetTableEntry(tag);
			if (entry.IsZeroMatch())
			{
				continue;
			}
			writer.Write(tag);
			if (tag == StringResolver.Decode(-75516934))
			{
				int checksum = CalculateChecksum(glyphData);
				writer.Write(checksum);
				length = glyphDataLength;
			}
			else if (tag == StringResolver.Decode(-75516945))
			{
				int checksum = CalculateChecksum(locaData);
				writer.Write(checksum);
				length = locaLength;
			}
			else
			{
				writer.Write(entry.Third);
				length = (uint)entry.Second;
			}
			writer.Write(offset);
			writer.Write(length);
			offset += Align4(length);
		}
	}

	/// <summary>
	/// Must skip and order tables exactly as WriteTableDirectory does, since the offsets written
	/// there assume this sequence. Copied tables are zero-padded to four bytes.
	/// </summary>
	private void WriteTables(BigEndianWriter writer, byte[] locaData, byte[] glyphData)
	{
		if (writer == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628067));
		}
		if (locaData == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628056));
		}
		if (glyphData == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628057));
		}
		string[] tables = GetTableOrder();
		foreach (string tag in tables)
		{
			IntTriple entry = GetTableEntry(tag);
			if (entry.IsZeroMatch())
			{
				continue;
			}
			if (tag == StringResolver.Decode(-75516934))
			{
				writer.Write(glyphData);
				continue;
			}
			if (tag == StringResolver.Decode(-75516945))
			{
				writer.Write(locaData);
				continue;
			}
			byte[] buffer = new byte[(int)Align4((uint)entry.Second)];
			reader.SeekTo(entry.First);
			reader.ReadInto(buffer, 0, entry.Second);
			writer.Write(buffer);
		}
	}

	/// <summary>
	/// Takes name ID 1 as DisplayText, with the suffix when one is set, and name ID 6 as
	/// SourceText. It stops once both are set, so later duplicates are ignored.
	/// </summary>
	private void ApplyNames(CmapTable names)
	{
		for (int i = 0; i < names.Count; i++)
		{
			CmapSubtableEntry record = names.Records[i];
			if (record.NameId == 1)
			{
				if (nameSuffix != string.Empty)
				{
					layoutState.DisplayText = record.Value + nameSuffix;
				}
				else
				{
					layoutState.DisplayText = record.Value;
				}
			}
			else if (record.NameId == 6)
			{
				layoutState.SourceText = record.Value;
			}
			if (layoutState.DisplayText != null && layoutState.SourceText != null)
			{
				break;
			}
		}
	}

	/// <summary>
	/// Reads exactly the marshalled size of the type, copies it into unmanaged memory and marshals
	/// it back as a boxed structure.
	/// </summary>
	private ValueType ReadStructure(BinaryReader binaryReader, Type type)
	{
		if (binaryReader == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628046));
		}
		if ((object)type == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628151));
		}
		int size = Marshal.SizeOf(type);
		byte[] data = binaryReader.ReadBytes(size);
		IntPtr buffer = Marshal.AllocHGlobal(size);
		Marshal.Copy(data, 0, buffer, size);
		ValueType result = (ValueType)Marshal.PtrToStructure(buffer, type);
		Marshal.FreeHGlobal(buffer);
		return result;
	}

	/// <summary>
	/// Rounds up to a multiple of 4: 5 becomes 8 and 8 stays 8.
	/// </summary>
	private uint Align4(uint value)
	{
		return (uint)((ulong)((long)value + 3L) & 0xFFFFFFFFFFFFFFFCuL);
	}

	/// <summary>
	/// Resolves the space character, which is the fallback for every lookup miss.
	/// </summary>
	private GlyphCell GetDefaultGlyph()
	{
		return LookupCharGlyph(' ');
	}

	/// <summary>
	/// Selects the font into a new device context and calls GetFontData twice: once with a null
	/// buffer to get the size, then again to fill the array. A size of uint.MaxValue signals
	/// failure and becomes a FontException.
	/// </summary>
	private byte[] GetFontTableData(Font font, uint tableTag)
	{
		if (font == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628156));
		}
		IntPtr deviceContext = GdiNativeMethods.CreateDC(StringResolver.Decode(-75600190), null, null, IntPtr.Zero);
		IntPtr fontHandle = font.ToHfont();
		IntPtr previousObject = GdiNativeMethods.SelectObject(deviceContext, fontHandle);
		uint size = GdiNativeMethods.GetFontData(deviceContext, tableTag, 0u, null, 0u);
		if (size == uint.MaxValue)
		{
			KernelNativeMethods.GetLastError();
			throw new FontException(StringResolver.Decode(-75600164));
		}
		byte[] array = new byte[size];
		GdiNativeMethods.GetFontData(deviceContext, tableTag, 0u, array, size);
		GdiNativeMethods.SelectObject(deviceContext, previousObject);
		GdiNativeMethods.DeleteObject(fontHandle);
		GdiNativeMethods.DeleteDC(fontHandle);
		GdiNativeMethods.DeleteDC(deviceContext);
		return array;
	}

	/// <summary>
	/// Compares the system copy of the table with file bytes at the recorded offset and then at
	/// every 4 bytes earlier. A match at 992 for a recorded 1000 gives -8. No match gives 0, and
	/// the stream position is restored either way.
	/// </summary>
	private int FindTableOffset(IntTriple entry, string tag, EndianReader tableReader)
	{
		if (tag == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628141));
		}
		if (tableReader == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628114));
		}
		int shift = 0;
		if (GetSourceFont() != null && !skipOffsetProbe)
		{
			uint tableTag = GetTableTag(tag);
			byte[] systemData = GetFontTableData(GetSourceFont(), tableTag);
			if (systemData != null)
			{
				int savedPosition = (int)tableReader.GetBaseStream().Position;
				for (int position = entry.First; position >= 0; position -= 4)
				{
					tableReader.GetBaseStream().Position = position;
					byte[] fileData = tableReader.ReadBytes(entry.Second);
					if (BytesEqual(systemData, fileData))
					{
						shift = position - entry.First;
						break;
					}
				}
				tableReader.GetBaseStream().Position = savedPosition;
			}
		}
		return shift;
	}

	/// <summary>
	/// True only for arrays of equal length with identical bytes.
	/// </summary>
	private bool BytesEqual(byte[] first, byte[] second)
	{
		bool result = false;
		if (first.Length == second.Length)
		{
			int i = 0;
			while (i < second.Length && second[i] == first[i])
			{
				i++;
			}
			if (i == second.Length)
			{
				result = true;
			}
		}
		return result;
	}

	/// <summary>
	/// Packs the first four bytes with the first byte lowest, so "abcd" gives 0x64636261.
	/// </summary>
	private uint GetTableTag(string tag)
	{
		if (tag == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75628123));
		}
		byte[] bytes = Encoding.UTF8.GetBytes(tag);
		return (uint)((bytes[3] << 24) | (bytes[2] << 16) | (bytes[1] << 8) | bytes[0]);
	}

	static FontSubsetter2()
	{
		SingleByteEncoding = Encoding.GetEncoding(StringResolver.Decode(-75627760));
		standardTables = new string[9]
		{
			StringResolver.Decode(-75517034),
			StringResolver.Decode(-75517011),
			StringResolver.Decode(-75516934),
			StringResolver.Decode(-75516987),
			StringResolver.Decode(-75516943),
			StringResolver.Decode(-75517044),
			StringResolver.Decode(-75516945),
			StringResolver.Decode(-75516978),
			StringResolver.Decode(-75517095)
		};
		// Holds the same tags as standardTables, plus the tag that ReadCmapTable reads placed
		// first, so the alternate order also copies that table into the subset.
		extendedTables = new string[10]
		{
			StringResolver.Decode(-75516976),
			StringResolver.Decode(-75517034),
			StringResolver.Decode(-75517011),
			StringResolver.Decode(-75516934),
			StringResolver.Decode(-75516987),
			StringResolver.Decode(-75516943),
			StringResolver.Decode(-75517044),
			StringResolver.Decode(-75516945),
			StringResolver.Decode(-75516978),
			StringResolver.Decode(-75517095)
		};
		entrySelectors = new short[21]
		{
			0,
			0,
			1,
			1,
			2,
			2,
			2,
			2,
			3,
			3,
			3,
			3,
			3,
			3,
			3,
			3,
			4,
			4,
			4,
			4,
			4
		};
		// Six names compared with OrdinalIgnoreCase, so letter case in the font name does not
		// matter.
		symbolFontNames = new HashSet<string>(new string[6]
		{
			StringResolver.Decode(-75627737),
			StringResolver.Decode(-75620730),
			StringResolver.Decode(-75620718),
			StringResolver.Decode(-75620689),
			StringResolver.Decode(-75620680),
			StringResolver.Decode(-75620684)
		}, StringComparer.OrdinalIgnoreCase);
	}
}
