/*
 * Converts geometry and style values between property text and objects. Comma-separated text is
 * split by a Tokenizer and parsed, always with the invariant culture, into rectangles, four-value
 * NodeLists, eight-value matrices and float lists. The reverse direction renders rectangles,
 * matrices, font flag sets, colours and number lists back to text. Each parser checks for the
 * exact token count it needs and falls back to null, zeros or an empty array on a wrong count,
 * while a non-numeric token still throws. The methods are static and share no state.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

internal sealed class GeometryTextCodec
{
	/// <summary>
	/// Splits on commas with any surrounding whitespace. Two tokens give a two-value
	/// ElementContext, four tokens give a four-value one, and any other count returns null.
	/// </summary>
	internal static ElementContext ParseVector(String A_0)
	{
		String NOM_SEPARACION_DE_VALORES_EN_PROPIEDAD = "\\s*,\\s*";
		Tokenizer scanner = new Tokenizer(A_0, NOM_SEPARACION_DE_VALORES_EN_PROPIEDAD);
		IList<String> list = new List<String>();
		while (scanner.hasNext())
		{
			list.Add(scanner.next());
		}
		if (list.Count == 2)
		{
			return new ElementContext(float.Parse(list[0], CultureInfo.InvariantCulture), float.Parse(list[1], CultureInfo.InvariantCulture));
		}
		else if (list.Count == 4)
		{
			return new ElementContext(float.Parse(list[0], CultureInfo.InvariantCulture), float.Parse(list[1], CultureInfo.InvariantCulture), float.Parse(list[2], CultureInfo.InvariantCulture), float.Parse(list[3], CultureInfo.InvariantCulture));
		}
		return null;
	}

	internal static NodeList ParseVector4(String A_0)
	{
		String NOM_SEPARACION_DE_VALORES_EN_PROPIEDAD = "\\s*,\\s*";
		Tokenizer scanner = new Tokenizer(A_0, NOM_SEPARACION_DE_VALORES_EN_PROPIEDAD);
		IList<String> list = new List<String>();
		while (scanner.hasNext())
		{
			list.Add(scanner.next());
		}
		// Stays all zeros unless exactly four tokens were read, so malformed text still yields a
		// NodeList.
		float[] limits = new float[4];
		if (list.Count == 4)
		{
			for (int i = 0; i < 4; i++)
			{
				limits[i] = float.Parse(list[i], CultureInfo.InvariantCulture);
			}
		}

		return new NodeList(limits);
	}

	internal static String FormatEdges(ElementContext A_0)
	{
		// Emits corner coordinates rather than the size: x=10, y=20, width=30, height=40 gives 10
		// 20 40 60, with each value passed through FormatFloat.
		return FormatFloat(A_0.GetX()) + " " + FormatFloat(A_0.GetY()) + " " + FormatFloat(A_0.GetX() + A_0.GetWidth()) + " " + FormatFloat(A_0.GetY() + A_0.GetHeight());
	}

	internal static String FormatFloat(float A_0)
	{
		return DataHelper.BytesToString(Base64Codec.Encode(A_0), System.Text.Encoding.UTF8);
	}

	internal static float[] ParseMatrix8(String A_0)
	{
		String NOM_SEPARACION_DE_VALORES_EN_PROPIEDAD = "\\s*,\\s*";
		Tokenizer scanner = new Tokenizer(A_0, NOM_SEPARACION_DE_VALORES_EN_PROPIEDAD);
		IList<String> list = new List<String>();
		while (scanner.hasNext())
		{
			list.Add(scanner.next());
		}
		if (list.Count == 8)
		{
			float[] result = new float[8];
			for (int i = 0; i < 8; i++)
			{
				result[i] = float.Parse(list[i], CultureInfo.InvariantCulture);
			}
			return result;
		}
		// Any count other than eight returns an empty array, never null.
		return new float[0];
	}

	internal static String FormatMatrix8(float[] A_0)
	{
		// Reads indices 0 to 7, so an array shorter than eight throws IndexOutOfRangeException,
		// and extra elements are ignored.
		StringBuilder sb = new StringBuilder(FormatValue(A_0[0]));
		for (int i = 1; i < 8; i++)
		{
			sb.Append(" ").Append(FormatValue(A_0[i]));
		}
		return sb.ToString();
	}

	private static String FormatValue(float A_0)
	{
		return DataHelper.BytesToString(Base64Codec.Encode(A_0), System.Text.Encoding.UTF8);
	}

	internal static String FormatFlags(ElementScope A_0)
	{
		// Names are collected in ascending bit order from 1 to 256 and joined with commas. When no
		// tested bit is set, the result is null rather than an empty string.
		IList<String> list = new List<String>();
		StringBuilder sb = new StringBuilder();
		if (A_0.HasFlag(1))
		{
			list.Add("monospace");
		}
		if (A_0.HasFlag(2))
		{
			list.Add("sans-serif");
		}
		if (A_0.HasFlag(4))
		{
			list.Add("sans-serif-bold");
		}
		if (A_0.HasFlag(8))
		{
			list.Add("sans-serif-oblique");
		}
		if (A_0.HasFlag(16))
		{
			list.Add("sans-serif-bold-oblique");
		}
		if (A_0.HasFlag(32))
		{
			list.Add("serif");
		}
		if (A_0.HasFlag(64))
		{
			list.Add("serif-bold");
		}
		if (A_0.HasFlag(128))
		{
			list.Add("serif-italic");
		}
		if (A_0.HasFlag(256))
		{
			list.Add("serif-bold-italic");
		}
		foreach (String item in list)
		{
			sb.Append(item).Append(',');
		}

		String s = sb.ToString();
		if (s.Length > 0)
		{
			return s.Substring(0, s.Length - 1);
		}
		return null;
	}

	internal static String FormatHexRgb(float[] A_0)
	{
		if (A_0.Length == 3)
		{
			return "#" + ToHexByte(A_0[0]) + ToHexByte(A_0[1]) + ToHexByte(A_0[2]);
		}
		return null;
	}

	internal static String FormatHexColor(ColorValue2 A_0)
	{
		float[] color = A_0.GetComponents();
		if (color != null)
		{
			if (color.Length == 3)
			{
				return "#" + ToHexByte(color[0]) + ToHexByte(color[1]) + ToHexByte(color[2]);
			}
		}
		return null;
	}

	private static String ToHexByte(float A_0)
	{
		// Rounds to the nearest integer, so 0.5 becomes 128 ("80") and 1.0 becomes 255 ("FF"). The
		// value is then left-padded with zeros and only the last two characters are kept.
		String HEX_VALUE = "0000000" + DataHelper.Int32ToHexString((int)(A_0 * 255f + 0.5)).ToUpperInvariant();
		return HEX_VALUE.Substring(HEX_VALUE.Length - 2);
	}

	internal static String ToHexString(String A_0)
	{
		StringBuilder sb = new StringBuilder();
		foreach (char s in A_0.ToCharArray())
		{
			sb.Append(DataHelper.Int32ToHexString(s).ToUpperInvariant());
		}
		return sb.ToString();
	}

	internal static ColorValue2 ParseHexColor(String A_0)
	{
		return ColorValue2.Create(new FalseFlagBase.ContentTypeInfo(), ParseHexBytes(A_0));
	}

	internal static float[] ParseHexBytes(String A_0)
	{
		float[] rgb = new float[3];
		// IndexOf returns -1 when there is no '#', so the whole string is used; otherwise only the
		// text after the first '#' is read.
		String hex = A_0.Substring(A_0.IndexOf('#') + 1);
		if (hex.Length == 6)
		{
			for (int i = 0; i < 3; i++)
			{
				// Each pass reads two hex digits at offset i*2, so "#FF8000" gives 255, 128, 0 on
				// a 0–255 scale. Any length other than six leaves all three values at zero.
				rgb[i] = Convert.ToInt32(hex.Substring(i * 2, 2 + (i * 2) - (i * 2)), 16);
			}
		}
		return rgb;
	}

	internal static String JoinValues(float[] A_0)
	{
		// An empty array returns null. Values are joined with ", ", the separator ParseFloatList
		// splits on, and each float is formatted with the invariant culture.
		if (A_0.Length == 0)
		{
			return null;
		}
		StringBuilder sb = new StringBuilder();
		sb.Append(A_0[0].ToString(CultureInfo.InvariantCulture));
		for (int i = 1; i < A_0.Length; i++)
		{
			sb.Append(", ").Append(A_0[i].ToString(CultureInfo.InvariantCulture));
		}
		return sb.ToString();
	}

	internal static String JoinQuad(float[] A_0)
	{
		if (A_0.Length != 4)
		{
			return null;
		}
		StringBuilder sb = new StringBuilder();
		sb.Append(A_0[0].ToString(CultureInfo.InvariantCulture));
		for (int i = 1; i < 4; i++)
		{
			sb.Append(", ").Append(A_0[i].ToString(CultureInfo.InvariantCulture));
		}
		return sb.ToString();
	}

	internal static float[] ParseFloatList(String A_0)
	{
		// The separator is the literal text ", ", unlike the other parsers, so it matches the
		// output of JoinValues and JoinQuad.
		String NOM_SEPARACION_DE_VALORES_EN_PROPIEDAD = ", ";
		Tokenizer scanner = new Tokenizer(A_0, NOM_SEPARACION_DE_VALORES_EN_PROPIEDAD);
		IList<String> list = new List<String>();
		while (scanner.hasNext())
		{
			list.Add(scanner.next());
		}
		float[] result = new float[list.Count];
		for (int i = 0; i < list.Count; i++)
		{
			result[i] = float.Parse(list[i], CultureInfo.InvariantCulture);
		}
		return result;
	}

	internal static String FormatLeadingPair(float[] A_0)
	{
		// Only four-element arrays are accepted: [1, 2, 3, 4] gives "1, 2" here and "3, 4" from
		// FormatTrailingPair.
		if (A_0.Length == 4)
		{
			return A_0[0].ToString(CultureInfo.InvariantCulture) + ", " + A_0[1].ToString(CultureInfo.InvariantCulture);
		}
		return null;
	}

	internal static String FormatTrailingPair(float[] A_0)
	{
		if (A_0.Length == 4)
		{
			return A_0[2].ToString(CultureInfo.InvariantCulture) + ", " + A_0[3].ToString(CultureInfo.InvariantCulture);
		}
		return null;
	}
}
