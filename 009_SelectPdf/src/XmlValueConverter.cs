/*
 * Stores values as the only text child of an XML element and parses that text back. Each Write
 * method turns its value into a string and passes it to WriteString, which clears the element
 * before appending.
 */
using System;
using System.Globalization;
using System.Xml;

/// <summary>
/// Writes values as the text of XML elements and parses them back.
/// </summary>
internal sealed class XmlValueConverter
{
	public static void WriteString(XmlElement element, string value)
	{
		if (element == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Replaces all existing content, so writing twice leaves only the second value.
		ClearChildren(element);
		XmlText text = element.OwnerDocument.CreateTextNode(value);
		element.AppendChild(text);
	}

	public static void WriteBool(XmlElement element, bool value)
	{
		if (element == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		string text = value ? StringResolver.Decode(-75942512) : StringResolver.Decode(-75593359);
		WriteString(element, text);
	}

	public static bool ParseBool(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// The match is ordinal and case sensitive against the same text that WriteBool writes for
		// true. Any other text, including empty text, gives false.
		return text.Equals(StringResolver.Decode(-75942512));
	}

	public static void WriteFloat(XmlElement element, float value)
	{
		if (element == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Invariant culture keeps the decimal point the same on every machine, matching
		// ParseFloat.
		string text = value.ToString(CultureInfo.InvariantCulture);
		WriteString(element, text);
	}

	public static float ParseFloat(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		double result = 0d;
		// The TryParse result is ignored, so unparsable text yields 0. For example, "1.5" gives
		// 1.5f and "abc" gives 0f.
		double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out result);
		return (float)result;
	}

	public static void WriteInt(XmlElement element, int value)
	{
		if (element == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		string text = value.ToString(CultureInfo.InvariantCulture);
		WriteString(element, text);
	}

	public static int ParseInt(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		double result = 0d;
		// NumberStyles.Integer allows no decimal point, so "12" gives 12 while "1.5" fails and
		// gives 0.
		double.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out result);
		return (int)result;
	}

	public static void WriteUri(XmlElement element, Uri value)
	{
		if (element == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// A null Uri throws NullReferenceException here, since only the element is checked.
		string text = value.ToString();
		WriteString(element, text);
	}

	public static Uri ParseUri(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return new Uri(text);
	}

	public static void WriteDateTime(XmlElement element, DateTime value)
	{
		if (element == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		string text = value.ToString(StringResolver.Decode(-75939924));
		WriteString(element, text);
	}

	public static DateTime ParseDateTime(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Parses with the current culture and throws FormatException on text it cannot read.
		return DateTime.Parse(text);
	}

	public static void AppendElement(XmlElement element, XmlElement child)
	{
		if (element == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (child == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		ClearChildren(element);
		element.AppendChild(child);
	}

	private static void ClearChildren(XmlNode node)
	{
		if (node == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		XmlNodeList children = node.ChildNodes;
		// The count is taken once because ChildNodes is live and shrinks with every removal.
		// Always removing index 0 empties the node, whereas indexing by i would skip every other
		// child.
		for (int i = 0, count = children.Count; i < count; i++)
		{
			XmlNode child = children[0];
			node.RemoveChild(child);
		}
	}
}
