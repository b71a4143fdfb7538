/*
 * Turns an 8-digit text into a short code. PrepareText must run after the text is set; it
 * validates the text, computes one check digit, optionally appends it, and rewrites the number in
 * base 32 through the inherited glyph table, padded to six characters. Its result is cached for
 * the life of the instance.
 */
using System.Collections.Generic;

internal sealed class AuthCodeGenerator : WeightedCharMapper
{
	private char[] checkDigits;

	private bool prepared;

	private string preparedText = string.Empty;

	public AuthCodeGenerator()
	{
		InitializeCharset();
	}

	public AuthCodeGenerator(string txt)
		: this()
	{
		SetText(txt);
	}

	/// <summary>
	/// Needs at least 8 digit characters. Digits at indices 1, 3, 5 and 7 are doubled and their
	/// decimal digits summed, while the others are added plainly, and the total mod 10 becomes the
	/// digit. For 12345678 this gives 4+8+(1+2)+(1+6)=22 plus 1+3+5+7=16, and 38 mod 10 yields '8'.
	/// </summary>
	protected internal override char[] ComputeCheckDigits()
	{
		int a;
		int c;
		int e;
		int i;
		int num = GetText()[0] - 48;
		a = 2 * (GetText()[1] - 48);
		int num2 = GetText()[2] - 48;
		c = 2 * (GetText()[3] - 48);
		int num3 = GetText()[4] - 48;
		e = 2 * (GetText()[5] - 48);
		int num4 = GetText()[6] - 48;
		i = 2 * (GetText()[7] - 48);
		int num5 = a / 10 + c / 10 + e / 10 + i / 10 + a % 10 + c % 10 + e % 10 + i % 10;
		int num6 = num + num2 + num3 + num4;
		int num7 = (num5 + num6) % 10;
		return new char[1] { (char)(num7 + 48) };
	}

	protected string BuildAuthCode()
	{
		string text = string.Empty;
		checkDigits = ComputeCheckDigits();
		if (checkDigits != null)
		{
			for (int i = 0; i < checkDigits.Length; i++)
			{
				if (IsCompactMode())
				{
					text += checkDigits[i];
				}
			}
		}
		return ConvertToCustomBase(GetText() + text);
	}

	/// <summary>
	/// Takes base-32 digits from the low end and prepends the code of the glyph whose index matches
	/// each one. An input of 0 yields no digits, so the result is '000000'.
	/// </summary>
	protected string ConvertToCustomBase(string txtnum)
	{
		string text = string.Empty;
		int num = int.Parse(txtnum);
		while (num != 0)
		{
			int num2 = num % 32;
			num /= 32;
			foreach (KeyValuePair<char, GlyphInfo> item in GetGlyphsByChar())
			{
				GlyphInfo value = item.Value;
				if (value.Index() == num2)
				{
					text = value.Code() + text;
				}
			}
		}
		if (text.Length < 6)
		{
			text = new string('0', 6 - text.Length) + text;
		}
		return text;
	}

	internal override string PrepareText()
	{
		if (prepared && preparedText != string.Empty)
		{
			return preparedText;
		}
		SetText(GetText().TrimStart('A'));
		if (GetText().Length != 8)
		{
			throw new EncodingException(StringResolver.Decode(-75512261));
		}
		if (!IsValid(GetText()))
		{
			throw new EncodingException(StringResolver.Decode(-75511120));
		}
		string text = ((GetCaption() != string.Empty) ? GetCaption().Trim('*') : GetText().Trim('*'));
		text = BuildAuthCode();
		prepared = true;
		preparedText = text;
		if (IsCompactMode())
		{
			SetText(GetText() + checkDigits[0]);
		}
		SetText(StringResolver.Decode(-75685348) + GetText());
		return preparedText;
	}
}
