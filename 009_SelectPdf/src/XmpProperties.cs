/*
 * Exposes the XMP basic schema as typed accessors over an XML node bound to the schema's namespace
 * URI and the xmp prefix. Single values are read and written through GetPlainNode with a qualified
 * name, while array-valued properties come from GetTypedNode as Bag or Alt nodes. String and URI
 * setters reject null with a generic exception before touching the node; the date setters need no
 * check because DateTime is a value type. RegionInfo is a plain record kept alongside it.
 */
using System;
using System.Collections.Generic;

internal sealed class XmpBasicProperties : XmlNodeBase2
{
    public override NodeDefinition GetDefinition()
    {
        return NodeDefinition.XmpBasicSchema;
    }

    protected override string NodeValue()
    {
        return "http://ns.adobe.com/xap/1.0/";
    }

    protected override string NodeName()
    {
        return "xmp";
    }

    public XmlValueElement GetCreators()
    {
        // Bag-typed accessors return the array node itself, so callers add or read entries through
        // it rather than through a setter here.
        return this.GetTypedNode(StringResolver.Decode(-75956122), CharacterSet.Bag);
    }

    public XmlValueElement GetSubjects()
    {
        return this.GetTypedNode(StringResolver.Decode(-75956111), CharacterSet.Bag);
    }

    public string GetTitle()
    {
        return this.GetPlainNode("xmp:Title").GetInnerXml();
    }

    public void SetTitle(string value)
    {
        if (value == null)
        {
            // The check runs before the node is fetched, so a rejected call leaves the document as
            // it was.
            throw new Exception("NullValueNotAllowed");
        }
        this.GetPlainNode("xmp:Title").SetInnerXml(value);
    }

    public string GetDescription()
    {
        return this.GetPlainNode("xmp:Description").GetInnerXml();
    }

    public void SetDescription(string value)
    {
        if (value == null)
        {
            throw new Exception("NullValueNotAllowed");
        }
        this.GetPlainNode("xmp:Description").SetInnerXml(value);
    }

    public Uri GetIdentifierUri()
    {
        // The identifier is read and written as a Uri, not as inner XML like the text properties.
        return this.GetPlainNode("xmp:Identifier").GetUriValue();
    }

    public void SetIdentifierUri(Uri value)
    {
        if (value == null)
        {
            throw new Exception("NullValueNotAllowed");
        }
        this.GetPlainNode("xmp:Identifier").SetUriValue(value);
    }

    public string GetAuthor()
    {
        return this.GetPlainNode(StringResolver.Decode(-75956161)).GetInnerXml();
    }

    public void SetAuthor(string value)
    {
        if (value == null)
        {
            throw new Exception("NullValueNotAllowed");
        }
        this.GetPlainNode(StringResolver.Decode(-75956161)).SetInnerXml(value);
    }

    public System.DateTime GetCreatedDate()
    {
        return this.GetPlainNode("xmp:CreateDate").GetDateTimeValue();
    }

    public void SetCreatedDate(System.DateTime value)
    {
        this.GetPlainNode("xmp:CreateDate").SetDateTimeValue(value);
    }

    public System.DateTime GetModifiedDate()
    {
        return this.GetPlainNode("xmp:ModifyDate").GetDateTimeValue();
    }

    public void SetModifiedDate(System.DateTime value)
    {
        this.GetPlainNode("xmp:ModifyDate").SetDateTimeValue(value);
    }

    public System.DateTime GetMetadataDate()
    {
        return this.GetPlainNode("xmp:MetadataDate").GetDateTimeValue();
    }

    public void SetMetadataDate(System.DateTime value)
    {
        this.GetPlainNode("xmp:MetadataDate").SetDateTimeValue(value);
    }

    public XmlValueElement GetLocalizedTitles()
    {
        // Unlike the bag accessors, this one asks for an Alt-typed node.
        return this.GetTypedNode(StringResolver.Decode(-75955722), CharacterSet.Alt);
    }

    public XmlValueElement GetKeywords()
    {
        return this.GetTypedNode(StringResolver.Decode(-75955833), CharacterSet.Bag);
    }
}

/// <summary>
/// Every string field stays null until a caller assigns it.
/// </summary>
internal sealed class RegionInfo
{
    public string Label;
    public string Summary;
    public string Category;
    public string Tags;
    public string Comment;
    /// <summary>
    /// Regions starts as an empty list, so entries can be added without a null check; each entry
    /// pairs an integer with a rectangle.
    /// </summary>
    public List<KeyValuePair<int, System.Drawing.RectangleF>> Regions = new List<KeyValuePair<int, System.Drawing.RectangleF>>();
}
