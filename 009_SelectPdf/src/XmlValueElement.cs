/*
 * Wraps one form-data XML node whose values are kept as child elements. Every WriteValue overload
 * appends a new child element, so writing twice leaves two values instead of replacing the first.
 * ReadValues returns the inner XML of each matching element in document order.
 */
using System;
using System.Xml;

internal sealed class XmlValueElement : XmlNodeBase
{
	private CharacterSet kind;

	internal XmlValueElement(PdfAXmpBuilder a, XmlNode c, string e, string i, string p, CharacterSet s)
		: base(a, c, e, i, p)
	{
		// kind is assigned before Emit runs, so any ReadKind call made during Emit already sees
		// it.
		kind = s;
		Emit();
	}

	public string[] ReadValues()
	{
		return GetInnerXmlValues();
	}

	protected override CharacterSet ReadKind()
	{
		return kind;
	}

	public void WriteValue(string a)
	{
		if (a == null)
		{
			throw new Exception("No 'text' specified.");
		}
		XmlValueConverter.WriteString(CreateValueElement(), a);
	}

	public void WriteValue(int a)
	{
		XmlValueConverter.WriteInt(CreateValueElement(), a);
	}

	public void WriteValue(float a)
	{
		XmlValueConverter.WriteFloat(CreateValueElement(), a);
	}

	/// <summary>
	/// Uses a fixed pattern with literal separators and no time-zone part.
	/// </summary>
	public void WriteValue(DateTime a)
	{
		string text = a.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss", System.Globalization.CultureInfo.InvariantCulture);
		WriteValue(text);
	}

	/// <summary>
	/// The caller's format string is applied by DateTime.ToString; a null format throws before any
	/// element is created.
	/// </summary>
	public void WriteValue(DateTime a, string c)
	{
		if (c == null)
		{
			throw new Exception("No 'format' specified.");
		}
		string text = a.ToString(c);
		WriteValue(text);
	}

	/// <summary>
	/// Appends the part's element under a new child, then binds the part to that child, so the part
	/// refers to its position in this tree.
	/// </summary>
	public void WriteValue(CachedXmlPart a)
	{
		XmlElement xmlElement = CreateValueElement();
		XmlValueConverter.AppendElement(xmlElement, a.GetElement());
		BindNode(xmlElement, a);
	}

	private XmlElement CreateValueElement()
	{
		XmlElement xmlElement = GetElementHandle().CreateQualifiedElement("source", "packetRef", "xfa:packetRef");
		FindElement().AppendChild(xmlElement);
		return xmlElement;
	}

	private string[] GetInnerXmlValues()
	{
		// The result array is sized to the match count, so it is empty when nothing matches.
		XmlNodeList xmlNodeList = FindElements();
		string[] array = new string[xmlNodeList.Count];
		for (int i = 0; i < xmlNodeList.Count; i++)
		{
			XmlNode xmlNode = xmlNodeList[i];
			array[i] = xmlNode.InnerXml;
		}
		return array;
	}

	private void BindNode(XmlNode a, XmlNodeBinding c)
	{
		if (a == null)
		{
			throw new Exception("No 'parentNode' specified.");
		}
		if (c == null)
		{
			throw new Exception("No 'var' specified.");
		}
		c.SetNode(a);
	}
}
