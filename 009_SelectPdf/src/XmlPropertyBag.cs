/*
 * Stores named string properties as child elements of a node, each tagged with a name attribute,
 * and finds them again with an XPath query built from that name. A fixed content property holds
 * the bag's XML; Write creates it, and XmlContent creates it on demand. Reads of other names
 * return null when the property is missing, while writes create the element first. All values are
 * stored through XmlValueConverter.WriteString.
 */
using System;
using System.Runtime.CompilerServices;
using System.Xml;

internal sealed class XmlPropertyBag : XmlNodeBase
{
    public string XmlContent()
    {
        // Reading creates the content property if it is absent, so a getter call can change the
        // document; a new element yields empty inner XML.
        XmlElement xmlElement = this.FindProperty(StringResolver.Decode(-75941160));
        bool flag = xmlElement == null;
        if (flag)
        {
            xmlElement = this.CreateProperty(StringResolver.Decode(-75941160));
        }
        return xmlElement.InnerXml;
    }

    public void XmlContent(string value)
    {
        bool flag = value == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        XmlElement xmlElement = this.FindProperty(StringResolver.Decode(-75941160));
        bool flag2 = xmlElement == null;
        if (flag2)
        {
            xmlElement = this.CreateProperty(StringResolver.Decode(-75941160));
        }
        XmlValueConverter.WriteString(xmlElement, value);
    }

    [IndexerName("Property")]
    public string this[string name]
    {
        get
        {
            // Unlike XmlContent, a missing name gives null here and creates nothing.
            string result = null;
            XmlElement xmlElement = this.FindProperty(name);
            bool flag = xmlElement != null;
            if (flag)
            {
                result = xmlElement.InnerXml;
            }
            return result;
        }
        set
        {
            bool flag = value == null;
            if (flag)
            {
                throw new Exception(StringResolver.Decode(-75901179));
            }
            XmlElement xmlElement = this.FindProperty(name);
            bool flag2 = xmlElement == null;
            if (flag2)
            {
                xmlElement = this.CreateProperty(name);
            }
            XmlValueConverter.WriteString(xmlElement, value);
        }
    }

    [SpecialName]
    protected override CharacterSet ReadKind()
    {
        return CharacterSet.Alt;
    }

    /// <summary>
    /// Always appends a new property without checking for one of the same name. Since FindProperty
    /// returns the first match in document order, a later read of that name still sees the earlier
    /// value.
    /// </summary>
    public void SetAttribute(string name, string value)
    {
        bool flag = name == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = value == null;
        if (flag2)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        XmlValueConverter.WriteString(this.CreateProperty(name), value);
    }

    /// <summary>
    /// Runs the base write first, then adds the empty content property.
    /// </summary>
    protected override void Write()
    {
        base.Write();
        this.CreateProperty(StringResolver.Decode(-75941160));
    }

    private XmlElement CreateProperty(string name)
    {
        bool flag = name == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // The element comes from asbr with three fixed strings and is appended under the node from
        // FindElement. The name is then attached as an attribute made by a four-argument asbr.
        XmlElement xmlElement = base.GetElementHandle().asbr(StringResolver.Decode(-75567277), StringResolver.Decode(-75626599), StringResolver.Decode(-75567233));
        base.FindElement().AppendChild(xmlElement);
        XmlAttribute xmlAttribute = base.GetElementHandle().asbr(StringResolver.Decode(-75591155), StringResolver.Decode(-75941206), StringResolver.Decode(-75941215), name);
        xmlElement.Attributes.Append(xmlAttribute);
        return xmlElement;
    }

    private XmlElement FindProperty(string name)
    {
        bool flag = name == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // The name is placed between two fixed strings to form the query, and the namespace
        // manager from asbo() resolves its prefixes. A match that is not an element becomes null
        // through the as cast.
        string expression = StringResolver.Decode(-75941269) + name + StringResolver.Decode(-75941258);
        return base.FindElement().SelectSingleNode(expression, base.GetElementHandle().asbo()) as XmlElement;
    }
}
