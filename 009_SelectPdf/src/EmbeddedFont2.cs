/*
 * Pulls font details out of the shared `dictionary` field: a family name and a FontStyle, both
 * parsed from one name entry, and a language tag from another entry. It also parses a text
 * character map into a code-to-string dictionary and follows chained entries in the map returned
 * by GetCidToUnicodeMap. GetFamilyName resets `arht` and GetLanguageTag may set `ariq`, so these
 * methods share state with the rest of the class.
 */
using System;

internal sealed partial class EmbeddedFont2 {
	string GetFamilyName() {
		PdfName baseFont = null;
		var familyName = string.Empty;
		arht = false;
		// The entry must hold either a name or a ValueReference that resolves to one. When the key
		// is absent, the result is an empty string.
		if (dictionary.ContainsKey2(StringResolver.Decode(-75528016))) {
			baseFont = dictionary.GetValue(StringResolver.Decode(-75528016)) as PdfName;
			if (baseFont == null) {
				baseFont = (dictionary.GetValue(StringResolver.Decode(-75528016)) as ValueReference).GetValue() as PdfName;
			}
			if (!arht) {
				// When the marker is present, only the text after the first '+' is kept. Any later
				// suffix after '-' or ',' is then dropped, so the family keeps just the part
				// before the style.
				if (baseFont.GetName().Contains(StringResolver.Decode(-75684067))) {
					familyName = baseFont.GetName().Split(new[] { '+' })[1];
				}
				else {
					familyName = baseFont.GetName();
				}
				if (familyName.Contains(StringResolver.Decode(-75688555))) {
					familyName = familyName.Split(new[] { '-' })[0];
				}
				else if (familyName.Contains(StringResolver.Decode(-75670775))) {
					familyName = familyName.Split(new[] { ',' })[0];
				}
				if (familyName.Contains(StringResolver.Decode(-75517967))) {
					familyName = familyName.Replace(StringResolver.Decode(-75517967), string.Empty);
				}
				if (familyName.Contains(StringResolver.Decode(-75526424))) {
					familyName = familyName.Replace(StringResolver.Decode(-75526424), StringResolver.Decode(-75665965));
				}
				if (familyName.Contains(StringResolver.Decode(-75684154))) {
					familyName = DecodeHexEscapes(familyName);
				}
			}
		}
		return familyName;
	}
	/// <summary>
	/// Scans the original text for '#' followed by two characters and parses them as hex. For
	/// "A#41", hex is "41", code 65, char 'A', and every occurrence of the marker plus "41" in the
	/// builder becomes "A". Code 0 is left as it is. Two non-hex characters make int.Parse throw.
	/// </summary>
	string DecodeHexEscapes(string text) {
		var builder = new System.Text.StringBuilder(text);
		for (var index = 0; index < text.Length; index++) {
			if (text[index] == '#' && index + 2 < text.Length) {
				var hex = text[index + 1].ToString() + text[index + 2].ToString();
				var code = int.Parse(hex, System.Globalization.NumberStyles.HexNumber);
				if (code != 0) {
					var decoded = (char)code;
					builder.Replace(StringResolver.Decode(-75684154) + hex.ToString(), decoded.ToString());
					index += 2;
				}
				// Stops scanning once the builder holds no marker, since no escapes remain.
				if (!builder.ToString().Contains(StringResolver.Decode(-75684154))) {
					break;
				}
			}
		}
		return builder.ToString();
	}
	System.Drawing.FontStyle GetFontStyle2() {
		PdfName baseFont = null;
		System.Drawing.FontStyle style = System.Drawing.FontStyle.Regular;
		if (dictionary.ContainsKey2(StringResolver.Decode(-75528016))) {
			baseFont = dictionary.GetValue(StringResolver.Decode(-75528016)) as PdfName;
			if (baseFont == null) {
				baseFont = (dictionary.GetValue(StringResolver.Decode(-75528016)) as ValueReference).GetValue() as PdfName;
			}
			// A suffix after the first '-' or ',' is matched exactly against pairs of style names.
			// Without a suffix, substring tests run in order: bold is set first, a bold-italic
			// match overwrites it, and an italic match is ORed in.
			if (baseFont.GetName().Contains(StringResolver.Decode(-75688555)) || baseFont.GetName().Contains(StringResolver.Decode(-75670775))) {
				string styleName = string.Empty;
				if (baseFont.GetName().Contains(StringResolver.Decode(-75688555))) {
					styleName = baseFont.GetName().Split(new[] { '-' })[1];
				}
				else if (baseFont.GetName().Contains(StringResolver.Decode(-75670775))) {
					styleName = baseFont.GetName().Split(new[] { ',' })[1];
				}
				styleName = styleName.Replace(StringResolver.Decode(-75517967), string.Empty);
				if (styleName == StringResolver.Decode(-75518066) || styleName == StringResolver.Decode(-75518053)) {
					style = System.Drawing.FontStyle.Italic;
				}
				else if (styleName == StringResolver.Decode(-75517922) || styleName == StringResolver.Decode(-75518059)) {
					style = System.Drawing.FontStyle.Bold;
				}
				else if (styleName == StringResolver.Decode(-75518042) || styleName == StringResolver.Decode(-75518025)) {
					style = System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic;
				}
			}
			else {
				if (baseFont.GetName().Contains(StringResolver.Decode(-75517922))) {
					style = System.Drawing.FontStyle.Bold;
				}
				if (baseFont.GetName().Contains(StringResolver.Decode(-75518042)) || baseFont.GetName().Contains(StringResolver.Decode(-75518025))) {
					style = System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic;
				}
				if (baseFont.GetName().Contains(StringResolver.Decode(-75518066)) || baseFont.GetName().Contains(StringResolver.Decode(-75518053))) {
					style |= System.Drawing.FontStyle.Italic;
				}
			}
		}
		return style;
	}
	string GetLanguageTag() {
		PdfName languageName = new PdfName();
		var language = string.Empty;
		// The entry may be a name, a PropertyBag3, or a ValueReference to a PropertyBag3. From the
		// bag, one key gives the language and another sets `ariq`.
		if (dictionary.ContainsKey2(StringResolver.Decode(-75528045))) {
			languageName = dictionary.GetValue(StringResolver.Decode(-75528045)) as PdfName;
			if (languageName == null) {
				var valueType = dictionary.GetValue(StringResolver.Decode(-75528045)).GetType();
				var languageDictionary = new PropertyBag3();
				if (valueType == typeof(PropertyBag3)) {
					languageDictionary = dictionary.GetValue(StringResolver.Decode(-75528045)) as PropertyBag3;
					if (languageDictionary == null) {
						languageName = (dictionary.GetValue(StringResolver.Decode(-75528045)) as ValueReference).GetValue() as PdfName;
						language = languageName.GetName();
					}
				}
				else if (valueType == typeof(ValueReference)) {
					languageDictionary = (dictionary.GetValue(StringResolver.Decode(-75528045)) as ValueReference).GetValue() as PropertyBag3;
				}
				if (languageDictionary != null && languageDictionary.ContainsKey2(StringResolver.Decode(-75527449))) {
					language = (languageDictionary.GetValue(StringResolver.Decode(-75527449)) as PdfName).GetName();
				}
				if (languageDictionary != null && languageDictionary.ContainsKey2(StringResolver.Decode(-75518139))) {
					ariq = (languageDictionary.GetValue(StringResolver.Decode(-75518139)) as PdfName).GetName();
				}
			}
			else {
				language = languageName.GetName();
			}
		}
		// Two spellings are mapped to the same fixed tag: the first is matched case-insensitively
		// and the second exactly.
		if (StringResolver.Decode(-75518104).Equals(language, System.StringComparison.InvariantCultureIgnoreCase)) {
			language = StringResolver.Decode(-75528296);
		}
		if (language == StringResolver.Decode(-75518081)) {
			language = StringResolver.Decode(-75528296);
		}
		return language;
	}
	/// <summary>
	/// Reads the whole stream, splits it on '\n' and skips the first line. Dictionary.Add throws if
	/// a code appears twice.
	/// </summary>
	System.Collections.Generic.Dictionary<int, string> ReadCharacterMap(System.IO.StreamReader reader) {
		var separators = new[] { StringResolver.Decode(-75518198), StringResolver.Decode(-75518205), StringResolver.Decode(-75518178), StringResolver.Decode(-75518166), StringResolver.Decode(-75518176), StringResolver.Decode(-75518148), StringResolver.Decode(-75518769), StringResolver.Decode(-75518757) };
		var content = reader.ReadToEnd();
		var lines = (string.Empty + content).Split(new[] { '\n' });
		var map = new System.Collections.Generic.Dictionary<int, string>();
		for (var lineIndex = 1; lineIndex < lines.Length; lineIndex++) {
			var parts = lines[lineIndex].Split(new[] { ' ' });
			int code;
			if (!int.TryParse(parts[0], out code)) {
				// A range line such as 10..12 with start "41" maps 10→"A", 11→"B", 12→"C", one
				// code point per step.
				if (parts[0].Contains(StringResolver.Decode(-75518198))) {
					var range = parts[0].Split(separators, System.StringSplitOptions.None);
					var first = int.Parse(range[0]);
					var last = int.Parse(range[1]);
					var offset = 0;
					for (var current = first; current <= last; current++) {
						var character = char.ConvertFromUtf32(int.Parse(parts[1], System.Globalization.NumberStyles.HexNumber) + offset);
						map.Add(current, character);
						offset++;
					}
				}
			}
			else {
				// Every line with a numeric code must have a second field after a single space.
				if (parts[1].Contains(StringResolver.Decode(-75684499))) {
					parts[1] = parts[1].Replace(StringResolver.Decode(-75684499), string.Empty);
				}
				if (parts[1].Contains(StringResolver.Decode(-75518763))) {
					// Stores a prefixed reference to another code rather than a character.
					// ResolveChainedValue later follows these.
					parts[1] = StringResolver.Decode(-75518745) + parts[1].Split(separators, System.StringSplitOptions.RemoveEmptyEntries)[0];
					map.Add(code, parts[1]);
				}
				else {
					if (parts[1] == StringResolver.Decode(-75518723)) {
						parts[1] = StringResolver.Decode(-75518836);
					}
					else if (parts[1].Contains(StringResolver.Decode(-75670775))) {
						parts[1] = parts[1].Split(new[] { ',' })[0];
					}
					else if (parts[1].Contains(StringResolver.Decode(-75518205))) {
						parts[1] = parts[1].Split(separators, System.StringSplitOptions.RemoveEmptyEntries)[0];
					}
					// The cleaned second field is read as a hex code point and stored as a string,
					// so surrogate pairs are kept.
					var character = char.ConvertFromUtf32(int.Parse(parts[1], System.Globalization.NumberStyles.HexNumber));
					map.Add(code, character);
				}
			}
		}
		return map;
	}
	internal string ResolveCharacter(string value) {
		// The value must be a one-character string, whose char code is the lookup key.
		value = GetCidToUnicodeMap()[Convert.ToChar(value)];
		if (value.Contains(StringResolver.Decode(-75518745))) {
			value = ResolveChainedValue(value);
		}
		return value;
	}
	/// <summary>
	/// Follows reference entries until a plain value appears, the key is missing, or a key repeats.
	/// For 5→"&lt;m&gt;7" and 7→"&lt;m&gt;5", starting from "&lt;m&gt;7" visits 7, then 5, then
	/// stops on 7 and returns "&lt;m&gt;7", still a reference. The HashSet keeps cycles from
	/// looping forever.
	/// </summary>
	string ResolveChainedValue(string value) {
		var visited = new System.Collections.Generic.HashSet<int>();
		while (true) {
			var key = int.Parse(value.Split(new[] { StringResolver.Decode(-75518745) }, System.StringSplitOptions.None)[1]);
			if (!visited.Add(key) || !GetCidToUnicodeMap().ContainsKey(key)) {
				break;
			}
			value = GetCidToUnicodeMap()[key];
			if (!value.Contains(StringResolver.Decode(-75518745))) {
				break;
			}
		}
		return value;
	}
}
