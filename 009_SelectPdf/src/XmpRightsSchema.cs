/*
 * Exposes the properties of an XMP rights-management schema node as typed accessors over named
 * child nodes. Each accessor finds its child through GetPlainNode, GetTypedNode or GetListNode
 * with a fixed key, so a getter and its setter always reach the same node.
 */
using System;

internal sealed class XmpRightsSchema : XmlNodeBase2
{
    public override NodeDefinition GetDefinition()
    {
        return NodeDefinition.XmpRightsManagementSchema;
    }

    protected override string NodeValue()
    {
        return StringResolver.Decode(-75940331);
    }

    protected override string NodeName()
    {
        return StringResolver.Decode(-75939901);
    }

    public Uri WebStatement()
    {
        return GetPlainNode(StringResolver.Decode(-75939885)).GetUriValue();
    }

    /// <summary>
    /// Both URL setters reject null rather than clearing the property.
    /// </summary>
    public void SetWebStatement(Uri url)
    {
        if (url == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        GetPlainNode(StringResolver.Decode(-75939885)).SetUriValue(url);
    }

    public bool Marked()
    {
        return GetPlainNode(StringResolver.Decode(-75563635)).GetBoolValue();
    }

    public void SetMarked(bool marked)
    {
        GetPlainNode(StringResolver.Decode(-75563635)).SetBoolValue(marked);
    }

    /// <summary>
    /// Owners are kept in a bag-typed node.
    /// </summary>
    public XmlValueElement Owners()
    {
        return GetTypedNode(StringResolver.Decode(-75939871), CharacterSet.Bag);
    }

    public XmlPropertyBag UsageTerms()
    {
        return GetListNode(StringResolver.Decode(-75939843));
    }

    public Uri CopyrightUrl()
    {
        return GetPlainNode(StringResolver.Decode(-75939966)).GetUriValue();
    }

    public void SetCopyrightUrl(Uri url)
    {
        if (url == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        GetPlainNode(StringResolver.Decode(-75939966)).SetUriValue(url);
    }
}
