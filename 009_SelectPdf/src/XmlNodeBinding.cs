/*
 * Base class binding an XML node to a prefix, local name and namespace URI, with subclasses
 * supplying how the element is built and written. Emit calls Write only when ShouldSkip returns
 * false and CreateElement returns null. HasElement, CheckElement and GetElement each call
 * CreateElement afresh.
 */
using System;
using System.Xml;

internal abstract class XmlNodeBinding
{
    private XmlNode node;
    private string prefix;
    private string localName;
    private string namespaceUri;

    /// <summary>
    /// The node and local name must be non-null; prefix and namespace URI may be null.
    /// </summary>
    protected internal XmlNodeBinding(XmlNode a, string b, string c, string d)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        if (c == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        node = a;
        prefix = b;
        localName = c;
        namespaceUri = d;
    }

    protected internal XmlNode GetNode()
    {
        return node;
    }

    protected internal string GetPrefix()
    {
        return prefix;
    }

    protected internal string GetLocalName()
    {
        return localName;
    }

    protected internal string GetNamespaceUri()
    {
        return namespaceUri;
    }

    protected bool IsSkipped()
    {
        return ShouldSkip();
    }

    protected virtual void Emit()
    {
        if (!IsSkipped() && !HasElement())
        {
            Write();
        }
    }

    protected virtual bool CheckElement()
    {
        return CreateElement() != null;
    }

    /// <summary>
    /// Subclasses override this to make Emit skip writing; the default never skips.
    /// </summary>
    protected virtual bool ShouldSkip()
    {
        return false;
    }

    public XmlElement GetElement()
    {
        return CreateElement();
    }

    /// <summary>
    /// Swaps the node but keeps the names, rejecting null as the constructor does.
    /// </summary>
    internal void SetNode(XmlNode a)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        node = a;
    }

    protected internal bool HasElement()
    {
        return CheckElement();
    }

    protected abstract void Write();

    protected abstract XmlElement CreateElement();
}
