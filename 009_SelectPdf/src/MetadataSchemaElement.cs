/*
 * Wraps XMP metadata XML. XmlNodeBase writes a container element named after the CharacterSet kind
 * a subclass reports, then finds it again and counts its entries by XPath. DateTimeSetting keeps a
 * date together with its formatted text. DocumentSettings stores floats, text and Base64 bytes as
 * named items of a cached element. Lookups in XmlNodeBase need the container written first,
 * because FindElement throws when it is absent.
 */
using System;
using System.Xml;

internal abstract class XmlNodeBase : XmlElementWrapper
{
	protected abstract CharacterSet ReadKind();
	public int ItemCount()
	{
		int result = this.GetEntriesCount();
		return result;
	}
	/// <summary>
	/// Selects the container child by XPath, using the namespace manager from the element handle. A
	/// missing node throws instead of returning null, so ItemCount throws then too.
	/// </summary>
	protected XmlElement FindElement()
	{
		string xpath = StringResolver.Decode(-75939970) + this.GetNamespacePrefix();
		XmlNode xmlNode = base.GetElement().SelectSingleNode(xpath, base.GetElementHandle().asbo());
		if (xmlNode == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return xmlNode as XmlElement;
	}
	protected override void Write()
	{
		// A default kind skips writing entirely, including the base element. Only the lookups fall
		// back to Bag for that kind.
		if (this.ReadKind() != default(CharacterSet))
		{
			base.Write();
			string namespacePrefix = this.GetNamespacePrefix();
			XmlElement child = base.GetElementHandle().asbr(StringResolver.Decode(-75567277), namespacePrefix, StringResolver.Decode(-75567233));
			base.GetElement().AppendChild(child);
		}
	}
	protected XmlNodeList FindElements()
	{
		string xpath = StringResolver.Decode(-75940090);
		return this.FindElement().SelectNodes(xpath, base.GetElementHandle().asbo());
	}
	private string GetNamespacePrefix()
	{
		if (this.ReadKind() == default(CharacterSet))
		{
			return DrawingHelpers.EnumToName(CharacterSet.Bag);
		}
		return DrawingHelpers.EnumToName(this.ReadKind());
	}
	private int GetEntriesCount()
	{
		return this.FindElements().Count;
	}
}
[global::System.Serializable]
internal sealed class DateTimeSetting : TextString
{
	private DateTime date;
	public DateTimeSetting(DateTime date)
		: base()
	{
		this.Moment(date);
	}
	public DateTime Moment()
	{
		return this.date;
	}
	public void Moment(DateTime date)
	{
		// Text is reformatted only when the date changes. A date equal to the stored one,
		// including default(DateTime) on a new instance, leaves the text as the base constructor
		// set it.
		if (date != this.date)
		{
			this.date = date;
			this.xor(DateTimeSetting.GetStringForDate(date));
		}
	}
	private static string GetStringForDate(DateTime date)
	{
		string format = StringResolver.Decode(-75923691);
		DateTime dateTime = date;
		string result = string.Format(format, dateTime);
		return result;
	}
}
internal sealed class DocumentSettings : CachedXmlElement
{
	protected override string ElementName()
	{
		return StringResolver.Decode(-75940035);
	}
	protected override string ElementNamespace()
	{
		return StringResolver.Decode(-75942449);
	}
	public float Spacing()
	{
		return this.GetItem(StringResolver.Decode(-75624202)).GetFloat();
	}
	public void Spacing(float version)
	{
		this.GetItem(StringResolver.Decode(-75624202)).SetFloat(version);
	}
	public float Leading()
	{
		return this.GetItem(StringResolver.Decode(-75592173)).GetFloat();
	}
	public void Leading(float version)
	{
		this.GetItem(StringResolver.Decode(-75592173)).SetFloat(version);
	}
	public string Label()
	{
		return this.GetItem(StringResolver.Decode(-75950637)).Value();
	}
	public void Label(string producer)
	{
		if (producer == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75950637));
		}
		this.GetItem(StringResolver.Decode(-75950637)).SetValue(producer);
	}
	/// <summary>
	/// Convert throws if the stored text is not valid Base64.
	/// </summary>
	public byte[] Blob()
	{
		return Convert.FromBase64String(this.GetItem(StringResolver.Decode(-75633663)).Value());
	}
	public void Blob(byte[] hash)
	{
		if (hash == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75517583));
		}
		this.GetItem(StringResolver.Decode(-75633663)).SetValue(Convert.ToBase64String(hash));
	}
	protected override void OnCommitted()
	{
	}
}
