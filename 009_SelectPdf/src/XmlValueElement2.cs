/*
 * Typed accessor over one XML element's text. Each Set method passes the element and value to
 * XmlValueHelper. Each Get reads the element's inner XML through Value and parses it with the
 * matching XmlValueHelper method. When there is no element, Value yields an empty string, so the
 * getters parse empty text. BuildContent creates the element through the definition and appends it
 * under the parent node, and RemoveNode detaches it again.
 */
using System;

public sealed class XmlValueElement2 : XmlElementWrapper2
{
    public string Value()
    {
        if (GetElement() != null)
            return GetElement().InnerXml;
        return string.Empty;
    }

    public void SetValue(string value)
    {
        // Only the string setter rejects null; SetUri passes its value straight to the helper.
        if (value == null)
            throw new ArgumentNullException(StringResolver.Decode(-75578310));

        XmlValueHelper.SetValue(GetElement(), value);
    }

    internal bool RemoveNode()
    {
        if (GetElement() != null)
        {
            GetNode().RemoveChild(GetElement());
            // Reports whether a removal happened; it returns false when GetElement finds nothing.
            return true;
        }

        return false;
    }

    protected internal void SetBool(bool value)
    {
        XmlValueHelper.SetValue(GetElement(), value);
    }

    protected internal bool GetBool()
    {
        return XmlValueHelper.ParseBool(Value());
    }

    protected internal void SetFloat(float value)
    {
        XmlValueHelper.SetValue(GetElement(), value);
    }

    protected internal float GetFloat()
    {
        return XmlValueHelper.ParseFloat(Value());
    }

    protected internal void SetInt(int value)
    {
        XmlValueHelper.SetValue(GetElement(), value);
    }

    protected internal int GetInt()
    {
        return XmlValueHelper.ParseInt(Value());
    }

    protected internal void SetUri(System.Uri value)
    {
        XmlValueHelper.SetValue(GetElement(), value);
    }

    protected internal System.Uri GetUri()
    {
        return XmlValueHelper.ParseUri(Value());
    }

    protected internal void SetDateTime(DateTime value)
    {
        XmlValueHelper.SetValue(GetElement(), value);
    }

    protected internal DateTime GetDateTime()
    {
        return XmlValueHelper.ParseDateTime(Value());
    }

    protected override void BuildContent()
    {
        System.Xml.XmlElement newElement = GetDefinition().arwz(GetNamespace(), GetName(), GetPrefix());
        GetNode().AppendChild(newElement);
    }
}
