/*
 * Base for wrappers that bind one XMP element under a parent XML node. A PdfAXmpBuilder supplies
 * the namespace manager for lookups and creates the qualified elements. The constructor stores the
 * builder before calling Emit, so the overridden lookup and write methods can already reach it
 * through GetElementHandle.
 */
using System;
using System.Xml;

internal abstract class XmlElementWrapper : XmlNodeBinding
{
    private PdfAXmpBuilder _xmpBuilder;

    internal XmlElementWrapper(PdfAXmpBuilder xmpBuilder, XmlNode node, string tagName, string id, string htmlId)
        : base(node, tagName, id, htmlId)
    {
        if (xmpBuilder == null)
            throw new Exception(StringResolver.Decode(-75901179));

        _xmpBuilder = xmpBuilder;
        Emit();
    }

    protected internal PdfAXmpBuilder GetElementHandle()
    {
        return _xmpBuilder;
    }

    protected override XmlElement CreateElement()
    {
        // Finds the existing child with an XPath built from the prefix and local name, resolved
        // through the builder's namespace manager; a non-element match gives null.
        return GetNode().SelectSingleNode(StringResolver.Decode(-75942140) + GetPrefix() + StringResolver.Decode(-75686886) + GetLocalName(), GetElementHandle().GetNamespaceManager()) as XmlElement;
    }

    protected override void Write()
    {
        XmlElement newElement = GetElementHandle().CreateQualifiedElement(GetPrefix(), GetLocalName(), GetNamespaceUri());
        GetNode().AppendChild(newElement);
    }
}
