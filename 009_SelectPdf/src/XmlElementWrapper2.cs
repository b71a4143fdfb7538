/*
 * Wraps one XML element stored under a parent node and tied to a PdfaMetadataWriter. The
 * constructor checks and keeps the writer before calling ApplyChanges, and the overrides here
 * either look up the element by namespace and name through the writer's namespace manager or, in
 * BuildContent, create a qualified element with the writer and append it to the parent.
 */
using System;
using System.Xml;

/// <summary>
/// Base class for content that is backed by an XML element.
/// </summary>
public abstract class XmlElementWrapper2 : XmlNodeAdapter
{
	private PdfaMetadataWriter ownerPage;

	/// <summary>
	/// Initializes a new instance of the <see cref="XmlElementWrapper2" /> class.
	/// </summary>
	/// <param name="page">The writer that owns the content.</param>
	/// <param name="parent">The parental <see cref="T:System.Xml.XmlNode" />.</param>
	/// <param name="tag">The element tag of the primary element.</param>
	/// <param name="xmlNamespace">The namespace of the element.</param>
	/// <param name="schemaNamespace">The schema namespace.</param>
	internal XmlElementWrapper2(PdfaMetadataWriter page, XmlNode parent, string tag, string xmlNamespace, string schemaNamespace)
		: base(parent, tag, xmlNamespace, schemaNamespace)
	{
		if (page == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75942428));
		}
		// Stored before ApplyChanges so that any of this class's overrides reached from it already
		// see the writer.
		ownerPage = page;
		ApplyChanges();
	}

	/// <summary>
	/// Gets a reference to the writer that contains this content.
	/// </summary>
	protected internal PdfaMetadataWriter GetDefinition()
	{
		return ownerPage;
	}

	/// <summary>
	/// Returns the XmlElement that defines the content.
	/// </summary>
	/// <returns>The XmlElement that defines the content.</returns>
	protected override XmlElement CreateElement()
	{
		XmlNode node = null;
		// In legacy mode the parent is searched only when it has text or child markup; an empty
		// parent yields null without a query.
		if (ownerPage.useLegacyFlag)
		{
			if (GetNode().InnerText != string.Empty || GetNode().InnerXml != string.Empty)
			{
				node = GetNode().SelectSingleNode(StringResolver.Decode(-75942140) + GetNamespace() + StringResolver.Decode(-75686886) + GetName(), GetDefinition().GetNamespaceManager());
			}
		}
		else
		{
			node = GetNode().SelectSingleNode(StringResolver.Decode(-75942140) + GetNamespace() + StringResolver.Decode(-75686886) + GetName(), GetDefinition().GetNamespaceManager());
		}
		// A missing match, or a match that is not an element, gives null.
		return node as XmlElement;
	}

	/// <summary>
	/// Creates the XmlElement that defines the content.
	/// </summary>
	protected override void BuildContent()
	{
		XmlElement xmlElement = GetDefinition().CreateQualifiedElement(GetNamespace(), GetName(), GetPrefix());
		GetNode().AppendChild(xmlElement);
	}
}
