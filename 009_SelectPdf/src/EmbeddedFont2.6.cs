internal sealed partial class EmbeddedFont2
{
	/// <summary>
	/// Checks three style markers in a fixed order, and the first match wins. A name holding the
	/// first marker returns Regular even if it also holds the others. Bold and Italic are never
	/// combined.
	/// </summary>
	internal global::System.Drawing.FontStyle GetFontStyle(string a)
	{
		string text = a;
		if (text.Contains(StringResolver.Decode(-75517495)))
		{
			return global::System.Drawing.FontStyle.Regular;
		}
		string text2 = a;
		if (text2.Contains(StringResolver.Decode(-75517922)))
		{
			return global::System.Drawing.FontStyle.Bold;
		}
		string text3 = a;
		if (text3.Contains(StringResolver.Decode(-75518066)))
		{
			return global::System.Drawing.FontStyle.Italic;
		}
		return global::System.Drawing.FontStyle.Regular;
	}

	internal static string StripStyleWords(string a)
	{
		string text = a;
		if (text.Contains(StringResolver.Decode(-75526424)))
		{
			text = text.Replace(StringResolver.Decode(-75526424), StringResolver.Decode(-75665965));
		}
		string[] array = new string[1];
		array[0] = string.Empty;
		int num = 0;
		// Splits the name into segments. A new segment starts at a character from the
		// Decode(-75519291) set when the previous character is not in that set. So for a set {X},
		// "aXbXXc" gives "a", "Xb", "XXc".
		for (int i = 0; i < text.Length; i++)
		{
			string text2 = text.Substring(i, 1);
			if (StringResolver.Decode(-75519291).Contains(text2) && i > 0)
			{
				if (!StringResolver.Decode(-75519291).Contains(text[i - 1].ToString()))
				{
					num++;
					// Grows the array by one slot and keeps the num segments already built.
					string[] array2 = new string[num + 1];
					global::System.Array.Copy(array, 0, array2, 0, num);
					array = array2;
				}
			}
			array[num] += text2;
		}
		a = string.Empty;
		foreach (string text5 in array)
		{
			// Every segment, including the last, is followed by the joining string.
			a = string.Concat(a, text5.Trim(), StringResolver.Decode(-75665965));
		}
		if (a.Contains(StringResolver.Decode(-75519248)))
		{
			a = StringResolver.Decode(-75753657);
		}
		// This is an exact comparison against the joined text, so it includes the trailing joining
		// string.
		if (a == StringResolver.Decode(-75519348))
		{
			a = StringResolver.Decode(-75519319);
		}
		// Only the first matching style marker is removed, in the same order GetFontStyle tests
		// them.
		if (a.Contains(StringResolver.Decode(-75517495)))
		{
			a = a.Replace(StringResolver.Decode(-75517495), string.Empty);
		}
		else if (a.Contains(StringResolver.Decode(-75517922)))
		{
			a = a.Replace(StringResolver.Decode(-75517922), string.Empty);
		}
		else if (a.Contains(StringResolver.Decode(-75518066)))
		{
			a = a.Replace(StringResolver.Decode(-75518066), string.Empty);
		}
		a = a.Trim();
		return a;
	}
}
