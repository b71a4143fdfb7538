/*
 * Converts typed values to and from the text of XML elements. Booleans are written as "yes" or
 * "no", numbers use invariant culture, and dates use a fixed pattern. Each setter replaces all
 * existing children of the element. The parsers turn unparseable text into a fallback value rather
 * than throwing.
 */
using System;
using System.Globalization;
using System.Xml;

internal sealed class XmlValueHelper
{
	public static void SetValue(XmlElement a, string c)
	{
		if (a == null)
		{
			throw new ArgumentNullException("xmlElement");
		}
		if (c == null)
		{
			throw new ArgumentNullException("text");
		}
		// Clearing first means the element ends with exactly one text child, whatever it held
		// before.
		RemoveChildren(a);
		XmlText newChild = a.OwnerDocument.CreateTextNode(c);
		a.AppendChild(newChild);
	}

	public static void SetValue(XmlElement a, bool c)
	{
		if (a == null)
		{
			throw new ArgumentNullException("xmlElement");
		}
		string c2 = (c ? "yes" : "no");
		SetValue(a, c2);
	}

	public static bool ParseBool(string a)
	{
		if (a == null)
		{
			throw new ArgumentNullException("attributeValue");
		}
		// The comparison is exact and case-sensitive, so "Yes" or "true" give false.
		return a.Equals("yes") ? true : false;
	}

	public static void SetValue(XmlElement a, float c)
	{
		if (a == null)
		{
			throw new ArgumentNullException("xmlElement");
		}
		string c2 = c.ToString(CultureInfo.InvariantCulture);
		SetValue(a, c2);
	}

	public static float ParseFloat(string a)
	{
		if (a == null)
		{
			throw new ArgumentNullException("attributeValue");
		}
		double result = 0.0;
		// TryParse leaves 0 in result on failure, so text that does not parse yields 0f.
		double.TryParse(a, NumberStyles.Float, CultureInfo.InvariantCulture, out result);
		return (float)result;
	}

	public static void SetValue(XmlElement a, int c)
	{
		if (a == null)
		{
			throw new ArgumentNullException("xmlElement");
		}
		string c2 = c.ToString(CultureInfo.InvariantCulture);
		SetValue(a, c2);
	}

	public static int ParseInt(string a)
	{
		if (a == null)
		{
			throw new ArgumentNullException("attributeValue");
		}
		double result = 0.0;
		// NumberStyles.Integer accepts a sign and surrounding white space but no decimal point, so
		// "1.5" fails and yields 0.
		double.TryParse(a, NumberStyles.Integer, CultureInfo.InvariantCulture, out result);
		return (int)result;
	}

	public static void SetValue(XmlElement a, Uri c)
	{
		if (a == null)
		{
			throw new ArgumentNullException("xmlElement");
		}
		string c2 = c.ToString();
		SetValue(a, c2);
	}

	public static Uri ParseUri(string a)
	{
		if (a == null)
		{
			throw new ArgumentNullException("attributeValue");
		}
		return new Uri(a);
	}

	public static void SetValue(XmlElement a, DateTime c)
	{
		if (a == null)
		{
			throw new ArgumentNullException("xmlElement");
		}
		string c2 = c.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss", CultureInfo.InvariantCulture);
		SetValue(a, c2);
	}

	/// <summary>
	/// Empty text returns the current time. Other text is cut down to 8, 10, 12 or 14 digits and
	/// read as a compact timestamp. If TryParseExact fails, result becomes DateTime.MinValue.
	/// </summary>
	public static DateTime ParseDateTime(string a)
	{
		if (a == null)
		{
			throw new ArgumentNullException("attributeValue");
		}
		DateTime result = DateTime.Now;
		if (a != string.Empty)
		{
			string format = "yyyyMMddHHmmss";
			// Separators are stripped from text longer than 14 characters or containing a dash. A
			// 19-character value with four dashes or colons, one T and no dot loses 5 characters
			// and becomes 14 digits.
			if (a.Length > 14 || a.Contains("-"))
			{
				string[] array = new string[4] { "-", ":", ".", "T" };
				for (int i = 0; i < array.Length; i++)
				{
					if (a.Contains(array[i]))
					{
						a = a.Replace(array[i], string.Empty);
					}
				}
			}
			// Text shorter than 8 characters makes Substring throw. Lengths 8 to 9 use the
			// date-only pattern, 10 to 11 keep the hour, and 12 to 13 keep the minutes.
			if (a.Length < 10)
			{
				format = "yyyyMMdd";
				a = a.Substring(0, 8);
			}
			else if (a.Length > 9 && a.Length < 12)
			{
				format = "yyyyMMddHH";
				a = a.Substring(0, 10);
			}
			else if (a.Length > 11 && a.Length < 14)
			{
				format = "yyyyMMddHHmm";
				a = a.Substring(0, 12);
			}
			else if (a.Length > 14)
			{
				a = a.Substring(0, 14);
			}
			DateTime.TryParseExact(a, format, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.AllowLeadingWhite, out result);
		}
		return result;
	}

	public static void AppendElement(XmlElement a, XmlElement c)
	{
		if (a == null)
		{
			throw new ArgumentNullException("xmlElement");
		}
		if (c == null)
		{
			throw new ArgumentNullException("child");
		}
		RemoveChildren(a);
		a.AppendChild(c);
	}

	private static void RemoveChildren(XmlNode a)
	{
		if (a == null)
		{
			throw new ArgumentNullException("xmlNode");
		}
		XmlNodeList childNodes = a.ChildNodes;
		// The count is captured once and index 0 is removed each time, because the child list
		// shrinks as nodes are removed.
		for (int i = 0, count = childNodes.Count; i < count; i++)
		{
			XmlNode oldChild = childNodes[0];
			a.RemoveChild(oldChild);
		}
	}
}
