using System;
using System.Collections.Generic;
using System.Text;

internal sealed class Code93Encoder : CheckCharGenerator
{
	private Dictionary<char, char[]> extendedMap;

	public Code93Encoder()
	{
		this.Initialize();
	}

	/// <summary>
	/// Expands s through extendedMap into the caption and stores s itself as the text; for example
	/// "a1" gives the caption "þA1".
	/// </summary>
	public Code93Encoder(string s) : this()
	{
		StringBuilder stringBuilder = new StringBuilder();
		for (int i = 0; i < s.Length; i++)
		{
			char key = s[i];
			char[] array = this.extendedMap[key];
			if (array != null)
			{
				for (int j = 0; j < array.Length; j++)
				{
					stringBuilder.Append(array[j]);
				}
			}
		}
		// Whenever __n7823fa6865a7e0ffbe64e897 runs, BuildEncodedCaption rebuilds this caption
		// from the text, so both stay derived from s.
		base.SetCaption(stringBuilder.ToString());
		base.SetText(s);
	}

	/// <summary>
	/// Returns the two check characters for the current text, or null when compact mode is off.
	/// </summary>
	protected internal override char[] __n7823fa6865a7e0ffbe64e897()
	{
		// Refreshes the caption first, so the check characters follow the latest SetText value
		// rather than an older caption.
		this.BuildEncodedCaption();
		if (!base.IsCompactMode())
		{
			return null;
		}
		int num = 0;
		// Prefers the caption; the raw text is used only when the caption is empty.
		string text = (base.GetCaption().Equals(string.Empty) ? base.GetText() : base.GetCaption());
		for (int i = 0; i < text.Length; i++)
		{
			char key = text[i];
			GlyphInfo glyph = base.GetGlyphsByChar()[key];
			num += glyph.Index();
		}
		return this.CheckCharacters();
	}

	/// <summary>
	/// Computes both check characters from the caption and returns them as {first, second}; the
	/// caption held by the base class is left unchanged.
	/// </summary>
	protected internal char[] CheckCharacters()
	{
		string text = base.GetCaption();
		int num = 0;
		string text2 = text;
		int length = text2.Length;
		for (int i = 0; i < length; i++)
		{
			// Weights run from 1 at the rightmost character and restart after 20: with 22
			// characters, index 0 gets 22 % 20 = 2, index 2 gets 0, which is raised to 20, and the
			// last character gets 1.
			int num2 = (length - i) % 20;
			if (num2 == 0)
			{
				num2 = 20;
			}
			int num3 = base.GetGlyphsByChar()[text2[i]].Index();
			num += num3 * num2;
		}
		// If 'A' had glyph index 10 and 'B' index 11, the caption "AB" would sum 10*2 + 11*1 = 31,
		// and 31 % 47 = 31 selects the first check character.
		num %= 47;
		char c = ' ';
		// Takes the first glyph whose index equals the remainder, in the table's enumeration
		// order; if none matches, the check character stays a space.
		foreach (KeyValuePair<char, GlyphInfo> item in base.GetGlyphsByChar())
		{
			GlyphInfo value = item.Value;
			if (value.Index() == num)
			{
				c = value.Code();
				break;
			}
		}
		string text3 = base.GetCaption();
		text3 += c.ToString();
		char[] array = new char[2]
		{
			c,
			default(char)
		};
		// The second pass runs over the caption with the first check character appended, so any
		// change to the first check character also changes the second.
		text = text3;
		num = 0;
		text2 = text;
		length = text2.Length;
		for (int k = 0; k < length; k++)
		{
			// Same weighting as above but cycling 1..15, so in a 16-character string the first
			// character gets 16 % 15 = 1.
			int num4 = (length - k) % 15;
			if (num4 == 0)
			{
				num4 = 15;
			}
			int num5 = base.GetGlyphsByChar()[text2[k]].Index();
			num += num5 * num4;
		}
		num %= 47;
		text += num.ToString();
		char c2 = ' ';
		foreach (KeyValuePair<char, GlyphInfo> item2 in base.GetGlyphsByChar())
		{
			GlyphInfo value2 = item2.Value;
			if (value2.Index() == num)
			{
				c2 = value2.Code();
				break;
			}
		}
		text3 += c2.ToString();
		// Slot 0 holds the first check character and slot 1 the second.
		array[1] = c2;
		return array;
	}

	/// <summary>
	/// Fills extendedMap for all 128 ASCII codes; the string constructor chains to the
	/// parameterless one that calls this, so the map exists before any lookup.
	/// </summary>
	private void Initialize()
	{
		this.tau();
		this.SetValidationPattern("BCDFGHJKLMNPQRSTVWXYZ");
		this.extendedMap = new Dictionary<char, char[]>();
		// Two-char entries pair a prefix char with an uppercase letter: codes 1 to 26 use 'û' with
		// 'A' to 'Z', while '\0', codes 27 to 31 and most punctuation use 'ü' or 'ý'.
		this.extendedMap['\0'] = new char[2]
		{
			'ü',
			'U'
		};
		this.extendedMap['\u0001'] = new char[2]
		{
			'û',
			'A'
		};
		this.extendedMap['\u0002'] = new char[2]
		{
			'û',
			'B'
		};
		this.extendedMap['\u0003'] = new char[2]
		{
			'û',
			'C'
		};
		this.extendedMap['\u0004'] = new char[2]
		{
			'û',
			'D'
		};
		this.extendedMap['\u0005'] = new char[2]
		{
			'û',
			'E'
		};
		this.extendedMap['\u0006'] = new char[2]
		{
			'û',
			'F'
		};
		this.extendedMap['\a'] = new char[2]
		{
			'û',
			'G'
		};
		this.extendedMap['\b'] = new char[2]
		{
			'û',
			'H'
		};
		this.extendedMap['\t'] = new char[2]
		{
			'û',
			'I'
		};
		this.extendedMap['\n'] = new char[2]
		{
			'û',
			'J'
		};
		this.extendedMap['\v'] = new char[2]
		{
			'û',
			'K'
		};
		this.extendedMap['\f'] = new char[2]
		{
			'û',
			'L'
		};
		this.extendedMap['\r'] = new char[2]
		{
			'û',
			'M'
		};
		this.extendedMap['\u000e'] = new char[2]
		{
			'û',
			'N'
		};
		this.extendedMap['\u000f'] = new char[2]
		{
			'û',
			'O'
		};
		this.extendedMap['\u0010'] = new char[2]
		{
			'û',
			'P'
		};
		this.extendedMap['\u0011'] = new char[2]
		{
			'û',
			'Q'
		};
		this.extendedMap['\u0012'] = new char[2]
		{
			'û',
			'R'
		};
		this.extendedMap['\u0013'] = new char[2]
		{
			'û',
			'S'
		};
		this.extendedMap['\u0014'] = new char[2]
		{
			'û',
			'T'
		};
		this.extendedMap['\u0015'] = new char[2]
		{
			'û',
			'U'
		};
		this.extendedMap['\u0016'] = new char[2]
		{
			'û',
			'V'
		};
		this.extendedMap['\u0017'] = new char[2]
		{
			'û',
			'W'
		};
		this.extendedMap['\u0018'] = new char[2]
		{
			'û',
			'X'
		};
		this.extendedMap['\u0019'] = new char[2]
		{
			'û',
			'Y'
		};
		this.extendedMap['\u001a'] = new char[2]
		{
			'û',
			'Z'
		};
		this.extendedMap['\u001b'] = new char[2]
		{
			'ü',
			'A'
		};
		this.extendedMap['\u001c'] = new char[2]
		{
			'ü',
			'B'
		};
		this.extendedMap['\u001d'] = new char[2]
		{
			'ü',
			'C'
		};
		this.extendedMap['\u001e'] = new char[2]
		{
			'ü',
			'D'
		};
		this.extendedMap['\u001f'] = new char[2]
		{
			'ü',
			'E'
		};
		// Space, '$', '%', '+', '-', '.', '/', the digits and the uppercase letters map to
		// themselves, adding one caption character each.
		this.extendedMap[' '] = new char[1]
		{
			' '
		};
		this.extendedMap['!'] = new char[2]
		{
			'ý',
			'A'
		};
		this.extendedMap['"'] = new char[2]
		{
			'ý',
			'B'
		};
		this.extendedMap['#'] = new char[2]
		{
			'ý',
			'C'
		};
		this.extendedMap['$'] = new char[1]
		{
			'$'
		};
		this.extendedMap['%'] = new char[1]
		{
			'%'
		};
		this.extendedMap['&'] = new char[2]
		{
			'ý',
			'F'
		};
		this.extendedMap['\''] = new char[2]
		{
			'ý',
			'G'
		};
		this.extendedMap['('] = new char[2]
		{
			'ý',
			'H'
		};
		this.extendedMap[')'] = new char[2]
		{
			'ý',
			'I'
		};
		this.extendedMap['*'] = new char[2]
		{
			'ý',
			'J'
		};
		this.extendedMap['+'] = new char[1]
		{
			'+'
		};
		this.extendedMap[','] = new char[2]
		{
			'ý',
			'L'
		};
		this.extendedMap['-'] = new char[1]
		{
			'-'
		};
		this.extendedMap['.'] = new char[1]
		{
			'.'
		};
		this.extendedMap['/'] = new char[1]
		{
			'/'
		};
		this.extendedMap['0'] = new char[1]
		{
			'0'
		};
		this.extendedMap['1'] = new char[1]
		{
			'1'
		};
		this.extendedMap['2'] = new char[1]
		{
			'2'
		};
		this.extendedMap['3'] = new char[1]
		{
			'3'
		};
		this.extendedMap['4'] = new char[1]
		{
			'4'
		};
		this.extendedMap['5'] = new char[1]
		{
			'5'
		};
		this.extendedMap['6'] = new char[1]
		{
			'6'
		};
		this.extendedMap['7'] = new char[1]
		{
			'7'
		};
		this.extendedMap['8'] = new char[1]
		{
			'8'
		};
		this.extendedMap['9'] = new char[1]
		{
			'9'
		};
		this.extendedMap[':'] = new char[2]
		{
			'ý',
			'Z'
		};
		this.extendedMap[';'] = new char[2]
		{
			'ü',
			'F'
		};
		this.extendedMap['<'] = new char[2]
		{
			'ü',
			'G'
		};
		this.extendedMap['='] = new char[2]
		{
			'ü',
			'H'
		};
		this.extendedMap['>'] = new char[2]
		{
			'ü',
			'I'
		};
		this.extendedMap['?'] = new char[2]
		{
			'ü',
			'J'
		};
		this.extendedMap['@'] = new char[2]
		{
			'ü',
			'V'
		};
		this.extendedMap['A'] = new char[1]
		{
			'A'
		};
		this.extendedMap['B'] = new char[1]
		{
			'B'
		};
		this.extendedMap['C'] = new char[1]
		{
			'C'
		};
		this.extendedMap['D'] = new char[1]
		{
			'D'
		};
		this.extendedMap['E'] = new char[1]
		{
			'E'
		};
		this.extendedMap['F'] = new char[1]
		{
			'F'
		};
		this.extendedMap['G'] = new char[1]
		{
			'G'
		};
		this.extendedMap['H'] = new char[1]
		{
			'H'
		};
		this.extendedMap['I'] = new char[1]
		{
			'I'
		};
		this.extendedMap['J'] = new char[1]
		{
			'J'
		};
		this.extendedMap['K'] = new char[1]
		{
			'K'
		};
		this.extendedMap['L'] = new char[1]
		{
			'L'
		};
		this.extendedMap['M'] = new char[1]
		{
			'M'
		};
		this.extendedMap['N'] = new char[1]
		{
			'N'
		};
		this.extendedMap['O'] = new char[1]
		{
			'O'
		};
		this.extendedMap['P'] = new char[1]
		{
			'P'
		};
		this.extendedMap['Q'] = new char[1]
		{
			'Q'
		};
		this.extendedMap['R'] = new char[1]
		{
			'R'
		};
		this.extendedMap['S'] = new char[1]
		{
			'S'
		};
		this.extendedMap['T'] = new char[1]
		{
			'T'
		};
		this.extendedMap['U'] = new char[1]
		{
			'U'
		};
		this.extendedMap['V'] = new char[1]
		{
			'V'
		};
		this.extendedMap['W'] = new char[1]
		{
			'W'
		};
		this.extendedMap['X'] = new char[1]
		{
			'X'
		};
		this.extendedMap['Y'] = new char[1]
		{
			'Y'
		};
		this.extendedMap['Z'] = new char[1]
		{
			'Z'
		};
		this.extendedMap['['] = new char[2]
		{
			'ü',
			'K'
		};
		this.extendedMap['\\'] = new char[2]
		{
			'ü',
			'L'
		};
		this.extendedMap[']'] = new char[2]
		{
			'ü',
			'M'
		};
		this.extendedMap['^'] = new char[2]
		{
			'ü',
			'N'
		};
		this.extendedMap['_'] = new char[2]
		{
			'ü',
			'O'
		};
		this.extendedMap['`'] = new char[2]
		{
			'ü',
			'W'
		};
		// Lowercase letters become 'þ' followed by the matching uppercase letter, so "ab" expands
		// to four caption characters.
		this.extendedMap['a'] = new char[2]
		{
			'þ',
			'A'
		};
		this.extendedMap['b'] = new char[2]
		{
			'þ',
			'B'
		};
		this.extendedMap['c'] = new char[2]
		{
			'þ',
			'C'
		};
		this.extendedMap['d'] = new char[2]
		{
			'þ',
			'D'
		};
		this.extendedMap['e'] = new char[2]
		{
			'þ',
			'E'
		};
		this.extendedMap['f'] = new char[2]
		{
			'þ',
			'F'
		};
		this.extendedMap['g'] = new char[2]
		{
			'þ',
			'G'
		};
		this.extendedMap['h'] = new char[2]
		{
			'þ',
			'H'
		};
		this.extendedMap['i'] = new char[2]
		{
			'þ',
			'I'
		};
		this.extendedMap['j'] = new char[2]
		{
			'þ',
			'J'
		};
		this.extendedMap['k'] = new char[2]
		{
			'þ',
			'K'
		};
		this.extendedMap['l'] = new char[2]
		{
			'þ',
			'L'
		};
		this.extendedMap['m'] = new char[2]
		{
			'þ',
			'M'
		};
		this.extendedMap['n'] = new char[2]
		{
			'þ',
			'N'
		};
		this.extendedMap['o'] = new char[2]
		{
			'þ',
			'O'
		};
		this.extendedMap['p'] = new char[2]
		{
			'þ',
			'P'
		};
		this.extendedMap['q'] = new char[2]
		{
			'þ',
			'Q'
		};
		this.extendedMap['r'] = new char[2]
		{
			'þ',
			'R'
		};
		this.extendedMap['s'] = new char[2]
		{
			'þ',
			'S'
		};
		this.extendedMap['t'] = new char[2]
		{
			'þ',
			'T'
		};
		this.extendedMap['u'] = new char[2]
		{
			'þ',
			'U'
		};
		this.extendedMap['v'] = new char[2]
		{
			'þ',
			'V'
		};
		this.extendedMap['w'] = new char[2]
		{
			'þ',
			'W'
		};
		this.extendedMap['x'] = new char[2]
		{
			'þ',
			'X'
		};
		this.extendedMap['y'] = new char[2]
		{
			'þ',
			'Y'
		};
		this.extendedMap['z'] = new char[2]
		{
			'þ',
			'Z'
		};
		this.extendedMap['{'] = new char[2]
		{
			'ü',
			'P'
		};
		this.extendedMap['|'] = new char[2]
		{
			'ü',
			'Q'
		};
		this.extendedMap['}'] = new char[2]
		{
			'ü',
			'R'
		};
		this.extendedMap['~'] = new char[2]
		{
			'ü',
			'S'
		};
		this.extendedMap['\u007f'] = new char[2]
		{
			'ü',
			'T'
		};
	}

	/// <summary>
	/// Rebuilds the caption from the current text with the same expansion the string constructor
	/// uses; an empty text yields an empty caption.
	/// </summary>
	private void BuildEncodedCaption()
	{
		string text = base.GetText();
		string text2 = string.Empty;
		string text3 = text;
		for (int i = 0; i < text3.Length; i++)
		{
			char key = text3[i];
			char[] array = this.extendedMap[key];
			foreach (char c in array)
			{
				text2 += c.ToString();
			}
		}
		base.SetCaption(text2);
	}
}
