/*
 * Builds the lookup tables this font object keeps in fields: code-to-width maps in cidMap, a
 * code-to-Unicode map parsed from a text stream, a code-to-name map built from a mixed array of
 * numbers and names, and the name-to-code reverse map in arhd. BuildCodeMap reads widths from the
 * top dictionary, while BuildCidWidths reads them from the first descendant dictionary. Both width
 * builders assign a fresh cidMap and set it to null when a cast or index fails, so readers must
 * treat null as "no widths". BuildCodeMap's keys depend on whether GetCodeToNameMap and
 * GetStringMap are empty when it runs. InflateStream and DecryptStream turn raw bytes into
 * readable MemoryStreams, and ReadCharMap splits two-byte data into strings.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Text;

internal sealed partial class EmbeddedFont2
{
	/// <summary>
	/// Fills cidMap with code-to-width pairs from a flat widths array, where element i belongs to
	/// code firstChar + i. For example, firstChar 32 and widths [250 300] give 32→250 and 33→300.
	/// When an earlier pair already holds a key, that first value is kept. If no widths array is
	/// found, cidMap stays an empty dictionary rather than null.
	/// </summary>
	private void BuildCodeMap()
	{
		ObjectArray2 descendants = null;
		int firstChar = 0;
		PropertyBag3 fontDict = this.dictionary;
		// ScaleFactor is only overwritten when the entry exists, so it otherwise keeps its earlier
		// value.
		bool hasScale = fontDict.ContainsKey2(StringResolver.Decode(-75518917));
		if (hasScale)
		{
			this.ScaleFactor = (fontDict.GetValue(StringResolver.Decode(-75518917)) as NumericValue).FloatValue();
		}
		bool hasFirstChar = fontDict.ContainsKey2(StringResolver.Decode(-75518928));
		if (hasFirstChar)
		{
			firstChar = (fontDict.GetValue(StringResolver.Decode(-75518928)) as NumericValue).IntValue();
		}
		bool hasLastChar = fontDict.ContainsKey2(StringResolver.Decode(-75518528));
		if (hasLastChar)
		{
			(fontDict.GetValue(StringResolver.Decode(-75518528)) as NumericValue).IntValue();
		}
		this.cidMap = new Dictionary<int, int>();
		ObjectArray2 widths = null;
		int code = 0;
		// The widths entry may be the array itself or a reference to it, so both forms are
		// checked.
		bool widthsIsArray = fontDict.GetValue(StringResolver.Decode(-75518509)) is ObjectArray2;
		if (widthsIsArray)
		{
			widths = fontDict.GetValue(StringResolver.Decode(-75518509)) as ObjectArray2;
		}
		bool widthsIsReference = fontDict.GetValue(StringResolver.Decode(-75518509)) is ValueReference;
		if (widthsIsReference)
		{
			widths = (fontDict.GetValue(StringResolver.Decode(-75518509)) as ValueReference).GetValue() as ObjectArray2;
		}
		// When the first descendant is a reference, its widths entry replaces whatever the top
		// dictionary gave, but only in the direct-array form.
		bool hasDescendants = fontDict.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75518283)));
		if (hasDescendants)
		{
			descendants = fontDict.GetValue(StringResolver.Decode(-75518283)) as ObjectArray2;
			if (descendants != null && descendants[0] is ValueReference)
			{
				PropertyBag3 descendant = (descendants[0] as ValueReference).GetValue() as PropertyBag3;
				bool hasDescendantWidths = descendant.ContainsKey2(StringResolver.Decode(-75685414));
				if (hasDescendantWidths)
				{
					widths = descendant.GetValue(StringResolver.Decode(-75685414)) as ObjectArray2;
				}
			}
		}
		bool hasWidths = widths != null;
		if (hasWidths)
		{
			// Any failed cast, for example a non-numeric width that makes the `as NumericValue`
			// result null, lands in the catch and discards the whole map.
			try
			{
				for (int i = 0; i < widths.GetCount(); i++)
				{
					code = firstChar + i;
					// All three branches below key the width by code itself, so the name maps only
					// decide which branch runs, not the stored key.
					bool hasNames = this.GetCodeToNameMap().Count > 0 || this.GetStringMap().Count > 0;
					if (hasNames)
					{
						bool inCodeMap = this.GetCodeToNameMap().ContainsKey((double)code);
						if (inCodeMap)
						{
							string name = this.GetCodeToNameMap()[(double)code];
							int key = code;
							bool isNew = !this.cidMap.ContainsKey(key);
							if (isNew)
							{
								this.cidMap.Add(key, (widths[i] as NumericValue).IntValue());
							}
						}
						else
						{
							bool inStringMap = this.GetStringMap().ContainsKey(code.ToString());
							if (inStringMap)
							{
								string name = this.GetStringMap()[code.ToString()];
								int key = code;
								bool isNew = !this.cidMap.ContainsKey(key);
								if (isNew)
								{
									this.cidMap.Add(key, (widths[i] as NumericValue).IntValue());
								}
							}
							else
							{
								bool isNew = !this.cidMap.ContainsKey(code);
								if (isNew)
								{
									this.cidMap.Add(code, (widths[i] as NumericValue).IntValue());
								}
							}
						}
					}
					else
					{
						// Without name maps, an element may itself be an array of widths whose
						// entries are keyed from firstChar + j, restarting at firstChar for each
						// such array.
						bool isSubArray = widths[i] is ObjectArray2;
						if (isSubArray)
						{
							ObjectArray2 subWidths = widths[i] as ObjectArray2;
							for (int j = 0; j < subWidths.GetCount(); j++)
							{
								code = firstChar + j;
								bool hasSubNames = this.GetCodeToNameMap().Count > 0 || this.GetStringMap().Count > 0;
								if (hasSubNames)
								{
									bool inCodeMap = this.GetCodeToNameMap().ContainsKey((double)code);
									if (inCodeMap)
									{
										// Here the key is the numeric value of the name's first
										// character, e.g. a name "A" stores its width under 65.
										int charCode = this.GetCodeToNameMap()[(double)code].ToCharArray()[0];
										bool isNew = !this.cidMap.ContainsKey(charCode);
										if (isNew)
										{
											this.cidMap.Add(charCode, (subWidths[j] as NumericValue).IntValue());
										}
									}
									else
									{
										bool inStringMap = this.GetStringMap().ContainsKey(code.ToString());
										if (inStringMap)
										{
											string name = this.GetStringMap()[code.ToString()];
											int key = code;
											bool isNew = !this.cidMap.ContainsKey(key);
											if (isNew)
											{
												this.cidMap.Add(key, (subWidths[j] as NumericValue).IntValue());
											}
										}
										else
										{
											bool isNew = !this.cidMap.ContainsKey(code);
											if (isNew)
											{
												this.cidMap.Add(code, (subWidths[j] as NumericValue).IntValue());
											}
										}
									}
								}
								else
								{
									if (!this.cidMap.ContainsKey(code))
									{
										this.cidMap.Add(code, (subWidths[j] as NumericValue).IntValue());
									}
								}
							}
						}
						else
						{
							int width = (widths[i] as NumericValue).IntValue();
							bool isNew = !this.cidMap.ContainsKey(code);
							if (isNew)
							{
								this.cidMap.Add(code, width);
							}
						}
					}
				}
			}
			catch
			{
				// Null signals to readers that no usable widths exist, which differs from the
				// empty map left when no widths array was found.
				this.cidMap = null;
			}
		}
	}

	/// <summary>
	/// Returns true only when the encoding entry is a name equal to the decoded constant. When the
	/// name contains the decoded marker, only the text before its first '+' is compared, e.g. "X+Y"
	/// compares as "X".
	/// </summary>
	private bool IsIdentityEncoding()
	{
		bool isIdentity = false;
		bool hasEncoding = this.dictionary.ContainsKey2(StringResolver.Decode(-75528016));
		if (hasEncoding)
		{
			PdfName encoding = this.dictionary.GetValue(StringResolver.Decode(-75528016)) as PdfName;
			if (encoding != null)
			{
				string encodingName;
				bool hasPrefix = encoding.GetName().Contains(StringResolver.Decode(-75684067));
				if (hasPrefix)
				{
					encodingName = encoding.GetName().Split(new char[]
					{
						'+'
					})[0];
				}
				else
				{
					encodingName = encoding.GetName();
				}
				bool matches = encodingName == StringResolver.Decode(-75518484);
				if (matches)
				{
					isIdentity = true;
				}
			}
		}
		return isIdentity;
	}

	/// <summary>
	/// Runs only when GetBaseFontName() equals the decoded constant; otherwise cidMap is left
	/// untouched. It reads a widths array in two forms: a start code followed by an array (or
	/// reference to one) of consecutive widths, or a start code, a last code and one width for the
	/// whole range. For example, [10 [500 600] 20 25 700] yields 10→500, 11→600 and 20 through
	/// 25→700.
	/// </summary>
	private void BuildCidWidths()
	{
		bool notComposite = this.GetBaseFontName() != StringResolver.Decode(-75528296);
		if (!notComposite)
		{
			PropertyBag3 fontDict = this.dictionary;
			bool hasDescendants = fontDict.ContainsKey2(StringResolver.Decode(-75518283));
			if (hasDescendants)
			{
				ObjectArray2 descendants = null;
				// The descendants entry may be a direct array or a reference, and its first
				// element may be a dictionary or a reference to one.
				bool descendantsIsArray = fontDict.GetValue(StringResolver.Decode(-75518283)) is ObjectArray2;
				if (descendantsIsArray)
				{
					descendants = fontDict.GetValue(StringResolver.Decode(-75518283)) as ObjectArray2;
				}
				bool descendantsIsReference = fontDict.GetValue(StringResolver.Decode(-75518283)) is ValueReference;
				if (descendantsIsReference)
				{
					descendants = (fontDict.GetValue(StringResolver.Decode(-75518283)) as ValueReference).GetValue() as ObjectArray2;
				}
				// From here on fontDict points at the descendant, so the widths and scale entries
				// are read from it rather than from the top dictionary.
				fontDict = descendants[0] as PropertyBag3;
				bool found = fontDict != null;
				if (!found)
				{
					fontDict = (descendants[0] as ValueReference).GetValue() as PropertyBag3;
				}
				descendants = null;
			}
			this.cidMap = new Dictionary<int, int>();
			ObjectArray2 widths = null;
			int code = 0;
			int lastCode = 0;
			ObjectArray2 run = null;
			bool widthsIsArray = fontDict.GetValue(StringResolver.Decode(-75685414)) is ObjectArray2;
			if (widthsIsArray)
			{
				widths = fontDict.GetValue(StringResolver.Decode(-75685414)) as ObjectArray2;
			}
			bool widthsIsReference = fontDict.GetValue(StringResolver.Decode(-75685414)) is ValueReference;
			if (widthsIsReference)
			{
				widths = (fontDict.GetValue(StringResolver.Decode(-75685414)) as ValueReference).GetValue() as ObjectArray2;
			}
			bool hasScale = fontDict.ContainsKey2(StringResolver.Decode(-75518917));
			if (hasScale)
			{
				this.ScaleFactor = (fontDict.GetValue(StringResolver.Decode(-75518917)) as NumericValue).FloatValue();
			}
			try
			{
				bool noWidths = widths == null;
				if (noWidths)
				{
					// A missing widths array yields a null cidMap, not an empty one.
					this.cidMap = null;
				}
				else
				{
					for (int i = 0; i < widths.GetCount(); i++)
					{
						// A leading number sets the current code; if the element is not a number,
						// code carries on from where the previous run stopped.
						bool isStart = widths[i] is NumericValue;
						if (isStart)
						{
							code = (widths[i] as NumericValue).IntValue();
						}
						// Advances to the element after the start code so that the branches below
						// can tell an array run from a last-code range.
						i++;
						bool isArray = widths[i] is ObjectArray2;
						if (isArray)
						{
							run = widths[i] as ObjectArray2;
							for (int j = 0; j < run.GetCount(); j++)
							{
								// When allowSubstitution is false, later runs overwrite earlier
								// widths for the same code; otherwise the first width for a code
								// is kept.
								bool overwrite = !this.allowSubstitution;
								if (overwrite)
								{
									this.cidMap[code] = (run[j] as NumericValue).IntValue();
								}
								else
								{
									bool isNew = !this.cidMap.ContainsKey(code);
									if (isNew)
									{
										this.cidMap.Add(code, (run[j] as NumericValue).IntValue());
									}
								}
								code++;
							}
						}
						else
						{
							bool isRange = widths[i] is NumericValue;
							if (isRange)
							{
								// Range form: the next element is the last code and the one after
								// it is the width shared by every code up to and including it.
								// These entries always keep the first width already stored for a
								// code.
								lastCode = (widths[i] as NumericValue).IntValue();
								i++;
								while (code <= lastCode)
								{
									bool isNew = !this.cidMap.ContainsKey(code);
									if (isNew)
									{
										this.cidMap.Add(code, (widths[i] as NumericValue).IntValue());
									}
									code++;
								}
							}
							else
							{
								bool isReference = widths[i] is ValueReference;
								if (isReference)
								{
									run = (widths[i] as ValueReference).GetValue() as ObjectArray2;
									for (int j = 0; j < run.GetCount(); j++)
									{
										bool overwrite = !this.allowSubstitution;
										if (overwrite)
										{
											this.cidMap[code] = (run[j] as NumericValue).IntValue();
										}
										else
										{
											bool isNew = !this.cidMap.ContainsKey(code);
											if (isNew)
											{
												this.cidMap.Add(code, (run[j] as NumericValue).IntValue());
											}
										}
										code++;
									}
								}
							}
						}
					}
				}
			}
			catch
			{
				// Any failed cast or out-of-range index during the walk discards the partial map.
				this.cidMap = null;
			}
			widths = null;
			run = null;
			fontDict = null;
		}
	}

	/// <summary>
	/// Collects the names stored under the decoded key. A single name gives a one-element array,
	/// while an array or a reference to an array gives one string per element, and each element
	/// must be a name. The method returns null when source is null, the key is absent, or the value
	/// has another type.
	/// </summary>
	private string[] ReadNameList(PropertyBag3 source)
	{
		string[] array = null;
		bool hasSource = source != null;
		if (hasSource)
		{
			bool hasKey = source.ContainsKey2(StringResolver.Decode(-75501114));
			if (hasKey)
			{
				bool isName = source.GetValue(StringResolver.Decode(-75501114)) is PdfName;
				if (isName)
				{
					array = new string[]
					{
						(source.GetValue(StringResolver.Decode(-75501114)) as PdfName).GetName()
					};
				}
				else
				{
					bool isArray = source.GetValue(StringResolver.Decode(-75501114)) is ObjectArray2;
					if (isArray)
					{
						ObjectArray2 names = source.GetValue(StringResolver.Decode(-75501114)) as ObjectArray2;
						array = new string[names.GetCount()];
						for (int i = 0; i < names.GetCount(); i++)
						{
							array[i] = (names[i] as PdfName).GetName();
						}
					}
					else
					{
						bool isReference = source.GetValue(StringResolver.Decode(-75501114)) is ValueReference;
						if (isReference)
						{
							ObjectArray2 names = (source.GetValue(StringResolver.Decode(-75501114)) as ValueReference).GetValue() as ObjectArray2;
							array = new string[names.GetCount()];
							for (int j = 0; j < names.GetCount(); j++)
							{
								array[j] = (names[j] as PdfName).GetName();
							}
						}
					}
				}
			}
		}
		return array;
	}

	/// <summary>
	/// Decodes the stream's whole underlying buffer with Ascii85Decoder and returns the result at
	/// position 0. The returned stream is writable and exposes its buffer, so GetBuffer works on
	/// it.
	/// </summary>
	private MemoryStream DecryptStream(MemoryStream stream)
	{
		Ascii85Decoder decoder = new Ascii85Decoder();
		byte[] bytes = decoder.Decode(stream.GetBuffer());
		return new MemoryStream(bytes, 0, bytes.Length, true, true)
		{
			Position = 0L
		};
	}

	/// <summary>
	/// Skips the two-byte zlib header, which DeflateStream does not parse, and then inflates the
	/// rest in 4096-byte chunks. The input stays open because leaveOpen is true. The returned
	/// stream is left positioned at its end, so callers must reset Position before reading.
	/// </summary>
	internal MemoryStream InflateStream(MemoryStream stream)
	{
		stream.Position = 0L;
		stream.ReadByte();
		stream.ReadByte();
		MemoryStream memoryStream = new MemoryStream();
		using (DeflateStream deflateStream = new DeflateStream(stream, CompressionMode.Decompress, true))
		{
			byte[] buffer = new byte[4096];
			while (true)
			{
				int count = deflateStream.Read(buffer, 0, 4096);
				if (count <= 0)
				{
					break;
				}
				memoryStream.Write(buffer, 0, count);
			}
		}
		return memoryStream;
	}

	/// <summary>
	/// Turns each pair of bytes into one string keyed 0, 1, 2 and so on, so data must have an even
	/// length. For composite fonts the pair is decoded as one big-endian UTF-16 character, e.g. 00
	/// 41 gives "A". Otherwise each byte becomes an ASCII character, giving a two-character string.
	/// </summary>
	private Dictionary<double, string> ReadCharMap(byte[] data)
	{
		Dictionary<double, string> map = new Dictionary<double, string>();
		byte[] array = new byte[2];
		int index = 0;
		for (int i = 0; i < data.Length; i++)
		{
			array[0] = data[i];
			array[1] = data[++i];
			string text;
			bool isComposite = this.GetBaseFontName() == StringResolver.Decode(-75528296);
			if (isComposite)
			{
				text = Encoding.BigEndianUnicode.GetString(array);
			}
			else
			{
				text = Encoding.ASCII.GetString(array);
			}
			// Every occurrence of the decoded string is stripped before the string is stored.
			text = text.Replace(StringResolver.Decode(-75685263), string.Empty);
			map.Add((double)index, text);
			index++;
		}
		return map;
	}

	/// <summary>
	/// Rebuilds arhd as name → code from GetCodeToNameMap. When several codes share a name, the
	/// first one enumerated wins.
	/// </summary>
	private Dictionary<string, double> ReverseCodeMap()
	{
		this.arhd = new Dictionary<string, double>();
		foreach (KeyValuePair<double, string> keyValuePair in this.GetCodeToNameMap())
		{
			bool exists = this.arhd.ContainsKey(keyValuePair.Value);
			if (!exists)
			{
				this.arhd.Add(keyValuePair.Value, keyValuePair.Key);
			}
		}
		return this.arhd;
	}

	/// <summary>
	/// Parses the mapping stream into code → string. The first pass handles each section between
	/// the two character-section markers in order, and a second pass then restarts at the first
	/// begin marker for range sections. If the first marker is absent, an empty map is returned. In
	/// every branch an existing code keeps its first mapping.
	/// </summary>
	private Dictionary<double, string> ParseToUnicodeCMap()
	{
		int lastLine = 0;
		Dictionary<double, string> map = new Dictionary<double, string>();
		bool hasToUnicode = this.dictionary.ContainsKey2(StringResolver.Decode(-75528085));
		if (hasToUnicode)
		{
			PdfObject2 obj = this.dictionary.GetValue(StringResolver.Decode(-75528085));
			PdfStream2 stream;
			bool isReference = obj is ValueReference;
			if (isReference)
			{
				stream = (obj as ValueReference).GetValue() as PdfStream2;
			}
			else
			{
				stream = obj as PdfStream2;
			}
			obj = null;
			bool hasStream = stream != null;
			if (hasStream)
			{
				// arpl is set before ApplyFilterChain, and the filtered bytes are then read as
				// UTF-8 text.
				stream.arpl = true;
				stream.ApplyFilterChain();
				string content = Encoding.UTF8.GetString(stream.GetBytes(), 0, stream.GetBytes().Length);
				bool inRange = false;
				bool inChar = false;
				int beginPos = content.IndexOf(StringResolver.Decode(-75528672));
				int endPos = content.IndexOf(StringResolver.Decode(-75528656));
				int searchPos = beginPos;
				int sectionStart = beginPos;
				int sectionEnd = endPos;
				bool notFound = searchPos == -1;
				if (notFound)
				{
					return map;
				}
				while (true)
				{
					// inRange stays true while range sections are being walked, which stops the
					// loop from searching for character sections again.
					if (!inRange)
					{
						sectionStart = content.IndexOf(StringResolver.Decode(-75528702), searchPos);
						bool noChar = sectionStart < 0;
						if (noChar)
						{
							// Once no character section remains, the search position goes back to
							// the begin marker so that range sections anywhere after it are found.
							inChar = false;
							sectionStart = beginPos;
							searchPos = beginPos;
							sectionEnd = endPos;
						}
						else
						{
							sectionEnd = content.IndexOf(StringResolver.Decode(-75528688), sectionStart);
							searchPos = sectionEnd;
							inChar = true;
						}
					}
					if (!inChar)
					{
						int rangeStart = content.IndexOf(StringResolver.Decode(-75528254), searchPos);
						bool noRange = rangeStart < 0;
						if (noRange)
						{
							inRange = false;
						}
						else
						{
							int rangeEnd = content.IndexOf(StringResolver.Decode(-75528239), searchPos + 5);
							sectionStart = rangeStart;
							sectionEnd = rangeEnd;
							searchPos = sectionEnd;
							inRange = true;
						}
					}
					bool hasSection = inChar || inRange;
					if (!hasSection)
					{
						// The loop ends only when neither a character section nor a range section
						// was found on this pass.
						break;
					}
					string section = content.Substring(sectionStart, sectionEnd - sectionStart);
					if (inChar)
					{
						char[] separator = new char[]
						{
							'\n',
							'\r'
						};
						string[] lines = section.Split(separator);
						// When the first line contains neither decoded marker, each line's
						// bracketed tokens are consumed two at a time as source/target pairs.
						// Otherwise only the first two tokens of each line are used.
						bool isPaired = !lines[0].Contains(StringResolver.Decode(-75673153)) && !lines[0].Contains(StringResolver.Decode(-75684499));
						if (isPaired)
						{
							List<string> tokens = new List<string>();
							for (int i = 0; i < lines.Length; i++)
							{
								tokens = this.ExtractBracketed(lines[i]);
								for (int count = tokens.Count, j = 0; j < count / 2; j++)
								{
									bool hasPair = tokens.Count >= 2;
									if (hasPair)
									{
										List<string> pair = new List<string>();
										pair.Add(tokens[0]);
										pair.Add(tokens[1]);
										tokens.Remove(tokens[0]);
										tokens.Remove(tokens[0]);
										bool tooShort = pair.Count <= 1;
										if (!tooShort)
										{
											// Targets longer than four hex digits are split into
											// four-digit groups, one character each, e.g.
											// "00660069" gives "fi" before CleanCharacters.
											// Shorter targets become a single character, e.g.
											// source "0003" and target "0041" store 3 → "A".
											bool isMultiChar = pair[1].Length > 4;
											if (isMultiChar)
											{
												string hex = pair[1];
												hex = hex.Replace(StringResolver.Decode(-75665965), string.Empty);
												string unicode = string.Empty;
												for (int k = hex.Length / 4; k > 0; k--)
												{
													char c = (char)long.Parse(hex.Substring(0, 4), global::System.Globalization.NumberStyles.HexNumber);
													hex = hex.Substring(4);
													unicode += c.ToString();
												}
												unicode = this.CleanCharacters(unicode);
												bool isNew = !map.ContainsKey((double)long.Parse(pair[0], global::System.Globalization.NumberStyles.HexNumber));
												if (isNew)
												{
													map.Add((double)long.Parse(pair[0], global::System.Globalization.NumberStyles.HexNumber), unicode.ToString());
												}
											}
											else
											{
												bool isNew = !map.ContainsKey((double)long.Parse(pair[0], global::System.Globalization.NumberStyles.HexNumber));
												if (isNew)
												{
													char tcs = (char)long.Parse(pair[1], global::System.Globalization.NumberStyles.HexNumber);
													map.Add((double)long.Parse(pair[0], global::System.Globalization.NumberStyles.HexNumber), tcs.ToString());
												}
											}
										}
									}
								}
							}
						}
						else
						{
							for (int i = 0; i < lines.Length; i++)
							{
								this.ariv = this.ExtractBracketed(lines[i]);
								bool hasPair = this.ariv.Count > 1;
								if (hasPair)
								{
									bool isMultiChar = this.ariv[1].Length > 4;
									if (isMultiChar)
									{
										string hex = this.ariv[1];
										hex = hex.Replace(StringResolver.Decode(-75665965), string.Empty);
										string unicode = string.Empty;
										for (int l = hex.Length / 4; l > 0; l--)
										{
											char c2 = (char)long.Parse(hex.Substring(0, 4), global::System.Globalization.NumberStyles.HexNumber);
											hex = hex.Substring(4);
											unicode += c2.ToString();
										}
										unicode = this.CleanCharacters(unicode);
										bool isNew = !map.ContainsKey((double)long.Parse(this.ariv[0], global::System.Globalization.NumberStyles.HexNumber));
										if (isNew)
										{
											map.Add((double)long.Parse(this.ariv[0], global::System.Globalization.NumberStyles.HexNumber), unicode.ToString());
										}
									}
									else
									{
										bool isNew = !map.ContainsKey((double)long.Parse(this.ariv[0], global::System.Globalization.NumberStyles.HexNumber));
										if (isNew)
										{
											char single = (char)long.Parse(this.ariv[1], global::System.Globalization.NumberStyles.HexNumber);
											map.Add((double)long.Parse(this.ariv[0], global::System.Globalization.NumberStyles.HexNumber), single.ToString());
										}
									}
								}
							}
						}
					}
					else
					{
						if (inRange)
						{
							char[] separator2 = new char[]
							{
								'\n',
								'\r'
							};
							string[] rangeLines = section.Split(separator2);
							string arrayText = StringResolver.Decode(-75665965);
							for (int i = 0; i < rangeLines.Length; i++)
							{
								// A line holding the decoded array-open marker maps a code range
								// to an explicit list of targets, and the array may continue over
								// several lines until the closing marker.
								bool hasArray = rangeLines[i].Contains(StringResolver.Decode(-75684667));
								if (hasArray)
								{
									int arrayStart = rangeLines[i].IndexOf(StringResolver.Decode(-75684667));
									int arrayEnd = rangeLines[i].IndexOf(StringResolver.Decode(-75684651));
									int firstLine = i;
									bool spansLines = arrayEnd == -1;
									if (spansLines)
									{
										arrayText = rangeLines[i].Substring(arrayStart, rangeLines[i].Length - arrayStart);
										i++;
										// Gathers continuation lines until one contains the
										// closing marker, leaving i on that line.
										for (;;)
										{
											bool closes = rangeLines[i].Contains(StringResolver.Decode(-75684651));
											if (closes)
											{
												break;
											}
											arrayText += rangeLines[i];
											i++;
										}
										arrayText += rangeLines[i].Substring(0, rangeLines[i].IndexOf(StringResolver.Decode(-75684651)));
									}
									else
									{
										arrayText = rangeLines[i].Substring(arrayStart, arrayEnd - arrayStart);
									}
									List<string> values = new List<string>();
									values = this.ExtractBracketed(arrayText);
									string joined = StringResolver.Decode(-75665965);
									// For a multi-line array, all lines from firstLine through i
									// are rejoined so the range bounds and the list values come
									// from the same text.
									bool joinLines = arrayEnd == -1;
									if (joinLines)
									{
										for (int m = firstLine; m <= i; m++)
										{
											joined += rangeLines[m];
										}
										this.ariv = this.ExtractBracketed(joined);
									}
									else
									{
										this.ariv = this.ExtractBracketed(rangeLines[i]);
									}
									lastLine = i;
									bool hasBounds = this.ariv.Count > 1;
									if (hasBounds)
									{
										double rangeLow = (double)long.Parse(this.ariv[0], global::System.Globalization.NumberStyles.HexNumber);
										double rangeHigh = (double)long.Parse(this.ariv[1], global::System.Globalization.NumberStyles.HexNumber);
										int n = 0;
										// The n-th code in the range takes values[n], read in
										// groups of four hex digits.
										for (double charCode = rangeLow; charCode <= rangeHigh; charCode += 1.0)
										{
											string unicode = string.Empty;
											for (int k = 0; k < values[n].Length; k += 4)
											{
												int value = (int)Convert.ToInt64(values[n].Substring(k, 4), 16);
												char ch = (char)(ushort)long.Parse(value.ToString(StringResolver.Decode(-75685399)), global::System.Globalization.NumberStyles.HexNumber);
												unicode += ch.ToString();
											}
											bool isNew = !map.ContainsKey(charCode);
											if (isNew)
											{
												map.Add(charCode, unicode);
											}
											n++;
										}
									}
								}
								else
								{
									this.ariv = this.ExtractBracketed(rangeLines[i]);
									// A three-token line maps a contiguous code range onto rising
									// values: the value starts at the target's first four hex
									// digits and grows by one per code. For example, 0020 0022
									// 0041 gives values 0x41, 0x42 and 0x43 for codes 32, 33 and
									// 34.
									bool isRange = this.ariv.Count == 3;
									if (isRange)
									{
										double rangeLow = (double)long.Parse(this.ariv[0], global::System.Globalization.NumberStyles.HexNumber);
										double rangeHigh = (double)long.Parse(this.ariv[1], global::System.Globalization.NumberStyles.HexNumber);
										string target = this.ariv[2];
										bool isLong = this.ariv[2].Length > 4;
										if (isLong)
										{
											target = target.Substring(0, 4);
										}
										double baseValue = Convert.ToInt64(target, 16);
										double offset = 0.0;
										for (double charCode = rangeLow; charCode <= rangeHigh; charCode += 1.0)
										{
											int value = (int)(baseValue + offset);
											char ch = (char)(ushort)long.Parse(value.ToString(StringResolver.Decode(-75685399)), global::System.Globalization.NumberStyles.HexNumber);
											bool isNew = !map.ContainsKey(charCode);
											if (isNew)
											{
												map.Add(charCode, ch.ToString());
											}
											offset += 1.0;
										}
									}
									else
									{
										bool hasEntries = this.ariv.Count > 1;
										if (hasEntries)
										{
											// Any other line with two or more tokens is read as
											// triples, mapping the first token of each triple to
											// the character of its third.
											for (int count = this.ariv.Count, k = 0; k < count; k += 3)
											{
												char c3 = (char)long.Parse(this.ariv[k + 2], global::System.Globalization.NumberStyles.HexNumber);
												double sourceCode = (double)long.Parse(this.ariv[k], global::System.Globalization.NumberStyles.HexNumber);
												if (!map.ContainsKey(sourceCode))
												{
													map.Add(sourceCode, c3.ToString());
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
			stream = null;
		}
		// When arho is set, every parsed entry is also copied into extraUnicodeMap, replacing any
		// value already stored for that code.
		bool mergeExtra = this.arho;
		if (mergeExtra)
		{
			foreach (KeyValuePair<double, string> keyValuePair in map)
			{
				bool isNew = !this.extraUnicodeMap.ContainsKey(keyValuePair.Key);
				if (isNew)
				{
					this.extraUnicodeMap.Add(keyValuePair.Key, keyValuePair.Value);
				}
				else
				{
					this.extraUnicodeMap.Remove(keyValuePair.Key);
					this.extraUnicodeMap.Add(keyValuePair.Key, keyValuePair.Value);
				}
			}
		}
		return map;
	}

	/// <summary>
	/// Walks the array stored under the second decoded key of the encoding dictionary. A number
	/// sets the current code, and each following name is stored under that code as a decimal string
	/// before the code advances by one. For example, [32 /a /b 40 /c] gives "32", "33" and "40".
	/// The encoding may be a dictionary or a reference to one, and the array may also be a
	/// reference.
	/// </summary>
	private Dictionary<string, string> ReadEncodingDifferences()
	{
		Dictionary<string, string> map = new Dictionary<string, string>();
		PropertyBag3 encoding = null;
		bool hasEncoding = this.dictionary.ContainsKey2(StringResolver.Decode(-75528045));
		if (hasEncoding)
		{
			bool isReference = this.dictionary.GetValue(StringResolver.Decode(-75528045)) is ValueReference;
			if (isReference)
			{
				encoding = (this.dictionary.GetValue(StringResolver.Decode(-75528045)) as ValueReference).GetValue() as PropertyBag3;
			}
			else
			{
				bool isDictionary = this.dictionary.GetValue(StringResolver.Decode(-75528045)) is PropertyBag3;
				if (isDictionary)
				{
					encoding = this.dictionary.GetValue(StringResolver.Decode(-75528045)) as PropertyBag3;
				}
			}
			bool hasDifferences = encoding != null && encoding.ContainsKey2(StringResolver.Decode(-75528030));
			if (hasDifferences)
			{
				int code = 0;
				ObjectArray2 differences = encoding.GetValue(StringResolver.Decode(-75528030)) as ObjectArray2;
				bool notArray = differences == null;
				if (notArray)
				{
					differences = (encoding.GetValue(StringResolver.Decode(-75528030)) as ValueReference).GetValue() as ObjectArray2;
				}
				for (int i = 0; i < differences.GetCount(); i++)
				{
					string text = string.Empty;
					bool isNumber = differences[i] is NumericValue;
					if (isNumber)
					{
						// The number's float text is parsed with int.Parse, so it must be a whole
						// number.
						text = (differences[i] as NumericValue).FloatValue().ToString();
						code = int.Parse(text);
					}
					else
					{
						bool isName = differences[i] is PdfName;
						if (isName)
						{
							text = (differences[i] as PdfName).GetName();
							// In this special case the decoded replacement string is translated
							// and stored without checking for an existing key.
							bool isSpecial = this.Config.GetName() == StringResolver.Decode(-75528586) && text == StringResolver.Decode(-75514211);
							if (isSpecial)
							{
								text = StringResolver.Decode(-75665965);
								map.Add(code.ToString(), this.Translate(text));
								code++;
							}
							else
							{
								// The name goes through Translate, then Resolve, then Translate
								// again before it is stored. An existing code keeps its first
								// mapping, but the code still advances.
								text = this.Translate(text);
								text = this.Resolve(text);
								bool isNew = !map.ContainsKey(code.ToString());
								if (isNew)
								{
									map.Add(code.ToString(), this.Translate(text));
								}
								code++;
							}
						}
					}
				}
				differences = null;
			}
		}
		encoding = null;
		return map;
	}
}
