/*
 * Character tests for scanning input: each narrows an int to char before checking a range or a
 * set, and StartsWithNumber looks ahead through an ITokenSource.
 */
using System;

internal static class CharPredicates
{
	public static readonly char[] Separators = new char[]
	{
		',',
		'-'
	};

	public static bool IsWhiteSpace(int character)
	{
		return char.IsWhiteSpace((char)character);
	}

	public static bool IsOctalDigit(int character)
	{
		char c = (char)character;
		return '0' <= c && c <= '7';
	}

	public static bool IsHexDigit(int character)
	{
		char c = (char)character;
		if ('0' > c || c > '9')
		{
			if ('A' > c || c > 'F')
			{
				return 'a' <= c && c <= 'f';
			}
		}
		return true;
	}

	/// <summary>
	/// True for whitespace, NUL, or one of the listed brackets, the slash and the percent sign.
	/// Because the int is narrowed first, -1 becomes U+FFFF and gives false.
	/// </summary>
	public static bool IsDelimiter(int character)
	{
		char c = (char)character;
		if (char.IsWhiteSpace(c))
		{
			return true;
		}
		switch (c)
		{
		case '\0':
		case '%':
		case '(':
		case ')':
		case '/':
		case '[':
		case ']':
		case '{':
		case '}':
		case '<':
		case '>':
			break;
		default:
			return false;
		}
		return true;
	}

	public static bool IsLetter(int character)
	{
		return char.IsLetter((char)character);
	}

	/// <summary>
	/// Tests the value from __nfeff59a10fd578a8d682374e(0), or after a sign the value from (1), for
	/// a digit or '.': "-5" and "+.5" pass, but "-x" fails.
	/// </summary>
	public static bool StartsWithNumber(ITokenSource character)
	{
		char c = (char)character.__nfeff59a10fd578a8d682374e(0);
		if (c == '+' || c == '-')
		{
			return IsNumberChar((char)character.__nfeff59a10fd578a8d682374e(1));
		}
		return IsNumberChar(c);
	}

	public static bool IsAscii(int c)
	{
		return 80 <= c && c <= 128;
	}

	private static bool IsNumberChar(char byteOne)
	{
		return char.IsDigit(byteOne) || byteOne == '.';
	}
}
