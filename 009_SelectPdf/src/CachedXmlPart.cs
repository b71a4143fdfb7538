/*
 * Wraps one XML metadata block whose named child entries are created on first request and cached
 * by name, so each is built once and reused. A nested block takes its root from its own element; a
 * top-level block takes it from a node found by XPath under its parent. Derived classes supply a
 * prefix name and value through GetAttributeName and GetAttributeValue, and every child and the
 * appended element reuse them. Writing resolves that prefix, appends the element and then calls
 * OnAfterWrite, and CheckElement reports false until a write has completed.
 */
using System;
using System.Xml;

internal abstract class CachedXmlPart : XmlElementWrapper
{
    private System.Collections.Hashtable children;
    private bool nested;
    private bool written;
    protected abstract string GetAttributeName();
    protected abstract string GetAttributeValue();
    protected abstract void OnAfterWrite();
    private bool autoCreate = true;
    /// <summary>
    /// Overrides the field default so auto-creation is off, and builds the cache before calling
    /// Emit; any Write reached while the base constructor runs still sees children as null and does
    /// nothing.
    /// </summary>
    internal CachedXmlPart(PdfAXmpBuilder builder, System.Xml.XmlNode node, string prefix, string localName, string namespaceUri, bool isNested)
        : base(builder, node, prefix, localName, namespaceUri)
    {
        nested = isNested;
        autoCreate = false;
        children = new System.Collections.Hashtable();
        Emit();
    }

    /// <summary>
    /// Both branches throw rather than return null, so callers that build children can rely on a
    /// parent; for a top-level block this throws when the XPath query under the parent finds no
    /// element.
    /// </summary>
    protected internal System.Xml.XmlElement GetRootElement()
    {
        System.Xml.XmlElement root = null;
        if (nested)
        {
            root = GetElement();
        }
        else
        {
            root = FindDescriptionElement();
        }
        if (root == null) throw new System.Exception(StringResolver.Decode(-75901179));
        return root;
    }

    /// <summary>
    /// Order matters: the prefix is resolved on the handle before base.Write and the appended
    /// element use it, and written is set last so CheckElement stays false if any step throws.
    /// </summary>
    protected override void Write()
    {
        if (children != null)
        {
            GetElementHandle().ResolvePrefix(GetAttributeName(), GetAttributeValue());
            if (!nested)
            {
                base.Write();
            }
            AppendNamedElement();
            OnAfterWrite();
            written = true;
        }
    }

    /// <summary>
    /// Picks the opposite source to GetRootElement: a top-level block creates its own element
    /// through the base class, while a nested block reuses the node found by XPath.
    /// </summary>
    protected override System.Xml.XmlElement CreateElement()
    {
        System.Xml.XmlElement element = null;
        if (!nested)
        {
            element = base.CreateElement();
        }
        else
        {
            element = FindDescriptionElement();
        }
        if (element == null) throw new System.Exception(StringResolver.Decode(-75901179));
        return element;
    }

    protected override bool IsAutoCreate()
    {
        return autoCreate;
    }

    protected override bool CheckElement()
    {
        if (written)
        {
            return base.CheckElement();
        }
        return false;
    }

    protected XmlElementValue CreateChild(string name)
    {
        if (name == null) throw new System.Exception(StringResolver.Decode(-75901179));
        return CreateChild(name, GetRootElement());
    }

    /// <summary>
    /// The cache is one table shared with typed children and keyed only by name; if the name holds
    /// an entry of the other kind, the as-cast gives null and a new child replaces that entry.
    /// </summary>
    protected XmlElementValue GetCachedChild(string name)
    {
        XmlElementValue child = default(XmlElementValue);
        if (name == null) throw new System.Exception(StringResolver.Decode(-75901179));
        child = children[name] as XmlElementValue;
        if (child == null)
        {
            child = CreateChild(name);
            children[name] = child;
        }
        return child;
    }

    protected XmlElementValue CreateChild(string name, System.Xml.XmlNode parent)
    {
        if (name == null) throw new System.Exception(StringResolver.Decode(-75901179));
        if (parent == null) throw new System.Exception(StringResolver.Decode(-75901179));
        return new XmlElementValue(GetElementHandle(), parent, GetAttributeName(), name, GetAttributeValue());
    }

    /// <summary>
    /// A cache hit ignores parent, so a name first created under one parent is returned unchanged
    /// when asked for under another.
    /// </summary>
    protected XmlElementValue GetCachedChild(string name, System.Xml.XmlNode parent)
    {
        XmlElementValue child = default(XmlElementValue);
        if (name == null) throw new System.Exception(StringResolver.Decode(-75901179));
        if (parent == null) throw new System.Exception(StringResolver.Decode(-75901179));
        child = children[name] as XmlElementValue;
        if (child == null)
        {
            child = CreateChild(name, parent);
            children[name] = child;
        }
        return child;
    }

    protected XmlValueElement CreateTypedChild(string name, CharacterSet kind)
    {
        if (name == null) throw new System.Exception(StringResolver.Decode(-75917953));
        if (kind == default(CharacterSet)) throw new System.Exception(StringResolver.Decode(-75942675));
        return new XmlValueElement(GetElementHandle(), GetRootElement(), GetAttributeName(), name, GetAttributeValue(), kind);
    }

    protected XmlValueElement GetCachedTypedChild(string name, CharacterSet kind)
    {
        XmlValueElement child = default(XmlValueElement);
        if (name == null) throw new System.Exception(StringResolver.Decode(-75901179));
        child = children[name] as XmlValueElement;
        if (child == null)
        {
            child = CreateTypedChild(name, kind);
            children[name] = child;
        }
        return child;
    }

    /// <summary>
    /// Appends a new element to the parent node on every call; its attribute name is a decoded
    /// prefix joined to GetAttributeName, with GetAttributeValue as the value.
    /// </summary>
    protected void AppendNamedElement()
    {
        System.Xml.XmlElement element = default(System.Xml.XmlElement);
        System.Xml.XmlNode parent = GetParentNode();
        element = GetElementHandle().CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
        parent.AppendChild(element);
        System.Xml.XmlAttribute attribute = GetElementHandle().CreateAttribute3(StringResolver.Decode(-75942133) + GetAttributeName(), GetAttributeValue());
        element.Attributes.Append(attribute);
    }

    private System.Xml.XmlElement FindDescriptionElement()
    {
        System.Xml.XmlNode parent = GetParentNode();
        return parent.SelectSingleNode(StringResolver.Decode(-75942873), GetElementHandle().GetNamespaceManager()) as System.Xml.XmlElement;
    }

    private System.Xml.XmlNode GetParentNode()
    {
        if (nested)
        {
            return GetNode();
        }
        return GetElement();
    }
}
