/*
 * Exposes the Dublin Core properties of an XMP metadata element through the base class's helpers.
 * GetField returns an array-valued field of a given kind (Bag or Seq), GetSection returns a single
 * text value, and GetTable returns a PdfValue. Every property and resource name is obtained from
 * StringResolver.Decode at call time. The string setters refuse null with ArgumentNullException
 * before touching the element. BuildContent adds one fixed section value after the base content is
 * built.
 */
using System;

/// <summary>
/// Specialized Elements class for the standard metadata schema "Dublin Core".
/// </summary>
public sealed class XmpSchemaBase : XmlResourceBase
{
    /// <summary>
    /// Gets the standard schema, that this class is representing.
    /// </summary>
    public override SchemaKind CreateRoot()
    {
        return SchemaKind.DublinCoreSchema;
    }

    protected override string GetResourceId()
    {
        return StringResolver.Decode(-75955874);
    }

    protected override string GetResourceName()
    {
        return StringResolver.Decode(-75929780);
    }

    public XmlValueField GetSubjects()
    {
        return this.GetField(StringResolver.Decode(-75955855), ArrayKind.Bag);
    }

    public string GetCreator()
    {
        string rh0 = this.GetSection(StringResolver.Decode(-75955961)).Value();
        return rh0;
    }
    public void SetCreator(string a)
    {
        // Only null is rejected; empty strings are written as they are, and the title and
        // description setters follow the same rule.
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75955946));
        }
        this.GetSection(StringResolver.Decode(-75955961)).SetValue(a);
    }

    public XmlValueField GetCreatorList()
    {
        XmlValueField rh0;
        // Chooses the array kind from what the element's current inner XML contains: Bag when the
        // decoded text is present, otherwise Seq. The field name is the same in both cases, so the
        // kind returned can change once the XML changes.
        if (this.GetElement().InnerXml.Contains(StringResolver.Decode(-75955935)))
        {
            rh0 = this.GetField(StringResolver.Decode(-75954393), ArrayKind.Bag);
        }
        else
        {
            rh0 = this.GetField(StringResolver.Decode(-75954393), ArrayKind.Seq);
        }
        return rh0;
    }

    public XmlValueField GetDates()
    {
        return this.GetField(StringResolver.Decode(-75591657), ArrayKind.Seq);
    }

    public PdfValue GetIdentifier()
    {
        return this.GetTable(StringResolver.Decode(-75634059));
    }

    public string GetTitle()
    {
        string rh0 = this.GetSection(StringResolver.Decode(-75955917)).Value();
        return rh0;
    }
    public void SetTitle(string a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75956111));
        }
        this.GetSection(StringResolver.Decode(-75955917)).SetValue(a);
    }

    public XmlValueField GetContributors()
    {
        return this.GetField(StringResolver.Decode(-75940160), ArrayKind.Bag);
    }

    public XmlValueField GetPublishers()
    {
        return this.GetField(StringResolver.Decode(-75940144), ArrayKind.Bag);
    }

    public PdfValue GetRights()
    {
        return this.GetTable(StringResolver.Decode(-75940125));
    }

    public string GetDescription()
    {
        string rh0 = this.GetSection(StringResolver.Decode(-75731018)).Value();
        return rh0;
    }
    public void SetDescription(string a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576508));
        }
        this.GetSection(StringResolver.Decode(-75731018)).SetValue(a);
    }

    public XmlValueField GetTypes()
    {
        return this.GetField(StringResolver.Decode(-75591779), ArrayKind.Bag);
    }

    public PdfValue GetSource()
    {
        return this.GetTable(StringResolver.Decode(-75592145));
    }

    public XmlValueField GetLanguages()
    {
        return this.GetField(StringResolver.Decode(-75525295), ArrayKind.Bag);
    }

    protected override void BuildContent()
    {
        // Runs the base build first so that the section written next is added to content that
        // already exists.
        base.BuildContent();
        this.GetSection(StringResolver.Decode(-75950637)).SetValue(StringResolver.Decode(-75592928));
    }
}
