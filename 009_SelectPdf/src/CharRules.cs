/// <summary>
/// Character-class tests used to tokenize PDF syntax. Most of them cast the int to char, so a value
/// of -1 becomes U+FFFF, which none of them accept.
/// </summary>
static class CharRules
{
		public static readonly char[] separators = new char[] { ',', '-' };

		public static bool IsWhiteSpace(int value)
		{

				var ch = (char)value;
				var result = char.IsWhiteSpace(ch);
				return result;
		}

		public static bool IsOctalDigit(int value)
		{
			var ch = (char)value;
			return '0' <= ch && ch <= '7';
		}

		public static bool IsHexDigit(int value)
		{
			var ch = (char)value;
			return ('0' <= ch && ch <= '9') || ('A' <= ch && ch <= 'F') || ('a' <= ch && ch <= 'f');
		}

		/// <summary>
		/// Whitespace, NUL and % ( ) / &lt; &gt; [ ] { } count as delimiters. Every other character
		/// returns false, including the explicitly listed = | \ &amp; and the single quote.
		/// </summary>
		public static bool IsDelimiter(int value)
		{

				var ch = (char)value;

				if (char.IsWhiteSpace(ch))
				{

						return true;
				}

				switch (ch)
				{

						case '\0':
						case '%':
						case '(':
						case ')':

						case '/':
						case '<':
						case '>':
						case '[':
						case ']':
						case '{':

						case '}':
						return true;
						case '=':

						case '|':
						case '\\':
						case '&':
						case '\'':

						return false;
				}

				return false;
		}

		public static bool IsLetter(int value)
		{
			var result = char.IsLetter((char)value);
			return result;
		}

		/// <summary>
		/// Peeks at most two bytes ahead, and a leading sign must be followed by a digit or a dot.
		/// So "-.5" and "+3" match, but "-x" and a lone "+" do not.
		/// </summary>
		public static bool IsSignedNumber(CharSource source)
		{

				var ch = (char)source.PeekByteAt(0);

				if (ch == '+' || ch == '-')
				{

						return CharRules.IsNumberStart((char)source.PeekByteAt(1));
				}

				return CharRules.IsNumberStart(ch);
		}

		/// <summary>
		/// True only for values from 0x50 through 0x80, both inclusive.
		/// </summary>
		public static bool IsSmallAscii(int value)
		{

				if (0x50 <= value)
				{

						var result = value <= 0x80;
						return result;
				}

				return false;
		}

		private static bool IsNumberStart(char ch)
		{

				if (char.IsDigit(ch))
				{
						var result = true;
						return result;
				}

				return ch == '.';
		}
}
