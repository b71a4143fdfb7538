/*
 * Exposes one schema-backed block of metadata values through typed accessors, each pairing a
 * decoded key with the base class's GetSection or GetField. Text, URI and date values go through
 * sections by key, while four accessors return array fields, three of kind Bag and one of kind
 * Alt. A getter and its setter use the same key, so both must change together.
 */
using System;

public sealed class UserSettings : XmlResourceBase
{
    /// <summary>
    /// Identifies the block by a fixed resource id and name and always reports
    /// SchemaKind.BasicSchema as its root kind.
    /// </summary>
    public override SchemaKind CreateRoot() { return SchemaKind.BasicSchema; }
    protected override string GetResourceId() { return StringResolver.Decode(-75956043); }
    protected override string GetResourceName() { return StringResolver.Decode(-75956120); }

    public XmlValueField GetPrimaryBag()
    {
        return GetField(StringResolver.Decode(-75956122), ArrayKind.Bag);
    }

    public XmlValueField GetSecondaryBag()
    {
        return GetField(StringResolver.Decode(-75956111), ArrayKind.Bag);
    }

    public string GetText()
    {
        return GetSection(StringResolver.Decode(-75956218)).Value();
    }
    public void SetText(string value)
    {
        // String and URI setters reject null with an ArgumentNullException named by the same
        // decoded key, before touching the section.
        if (value == null) throw new System.ArgumentNullException(StringResolver.Decode(-75956218));
        GetSection(StringResolver.Decode(-75956218)).SetValue(value);
    }

    public string GetLabel()
    {
        return GetSection(StringResolver.Decode(-75956206)).Value();
    }
    public void SetLabel(string value)
    {
        if (value == null) throw new System.ArgumentNullException(StringResolver.Decode(-75956206));
        GetSection(StringResolver.Decode(-75956206)).SetValue(value);
    }

    public System.Uri GetUri()
    {
        return GetSection(StringResolver.Decode(-75956179)).GetUri();
    }
    public void SetUri(System.Uri value)
    {
        if (value == (System.Uri)null) throw new System.ArgumentNullException(StringResolver.Decode(-75956179));
        GetSection(StringResolver.Decode(-75956179)).SetUri(value);
    }

    public string GetOwner()
    {
        return GetSection(StringResolver.Decode(-75956161)).Value();
    }
    public void SetOwner(string value)
    {
        if (value == null) throw new System.ArgumentNullException(StringResolver.Decode(-75956161));
        GetSection(StringResolver.Decode(-75956161)).SetValue(value);
    }

    public System.DateTime GetCreated()
    {
        return GetSection(StringResolver.Decode(-75955763)).GetDateTime();
    }
    /// <summary>
    /// DateTime is a value type, so the date setters have no null check and pass any value through.
    /// </summary>
    public void SetCreated(System.DateTime value)
    {
        GetSection(StringResolver.Decode(-75955763)).SetDateTime(value);
    }
    public System.DateTime GetUpdated()
    {
        return GetSection(StringResolver.Decode(-75955758)).GetDateTime();
    }
    public void SetUpdated(System.DateTime value)
    {
        GetSection(StringResolver.Decode(-75955758)).SetDateTime(value);
    }
    public System.DateTime GetExpires()
    {
        return GetSection(StringResolver.Decode(-75955743)).GetDateTime();
    }
    public void SetExpires(System.DateTime value)
    {
        GetSection(StringResolver.Decode(-75955743)).SetDateTime(value);
    }

    /// <summary>
    /// Unlike the other array accessors, this one asks for ArrayKind.Alt.
    /// </summary>
    public XmlValueField GetAltBag()
    {
        return GetField(StringResolver.Decode(-75955722), ArrayKind.Alt);
    }
    public XmlValueField GetTertiaryBag()
    {
        return GetField(StringResolver.Decode(-75955833), ArrayKind.Bag);
    }
}
