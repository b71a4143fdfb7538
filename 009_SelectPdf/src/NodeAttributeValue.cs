/*
 * Stores one string read from a single named attribute of an XML node. When the attribute is
 * absent, the previous value, initially empty, is kept.
 */
using System.Xml;

internal sealed class NodeAttributeValue
{
    internal string GetValue()
    {
        return this.value;
    }

    internal void SetValue(string a)
    {
        this.value = a;
    }

    internal void LoadFromXml(XmlNode a)
    {
        bool flag = a.Attributes[StringResolver.Decode(-75693947)] != null;
        if (flag)
        {
            this.SetValue(a.Attributes[StringResolver.Decode(-75693947)].Value);
        }
    }

    private string value = string.Empty;
}
