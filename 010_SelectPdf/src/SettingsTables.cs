/*
 * Holds two static settings dictionaries that the getters return as shared instances. It also
 * turns token text into a ByteMap by reading tokens in pairs, key then value, each parsed as an
 * invariant-culture Int32.
 */
using System;

internal sealed class SettingsTables
{
	private static readonly System.Collections.Generic.IDictionary<string, System.Collections.Generic.IDictionary<string, object>> nestedSettings;

	private static readonly System.Collections.Generic.IDictionary<string, System.Collections.Generic.ICollection<string>> listSettings;

	public static System.Collections.Generic.IDictionary<string, System.Collections.Generic.IDictionary<string, object>> GetNestedSettings()
	{
		return nestedSettings;
	}

	public static System.Collections.Generic.IDictionary<string, System.Collections.Generic.ICollection<string>> GetListSettings()
	{
		return listSettings;
	}

	private static ByteMap ParseMap(string text)
	{
		ByteMap map = new ByteMap();
		Tokenizer tokenizer = new Tokenizer(text);
		// Tokens are consumed two per pass, so "3 7 9 1" maps 3 to 7 and 9 to 1; a non-numeric
		// token makes Convert.ToInt32 throw.
		while (tokenizer.HasMoreTokens())
		{
			int key = Convert.ToInt32(tokenizer.NextToken(), System.Globalization.CultureInfo.InvariantCulture);
			map.Put(key, Convert.ToInt32(tokenizer.NextToken(), System.Globalization.CultureInfo.InvariantCulture));
		}
		return map;
	}
}
