/*
 * Reads and writes font naming fields stored as child elements of a cached XML part. Each string
 * getter returns a named child's inner XML, and each setter replaces it. Every setter throws on
 * null before anything is written, so a child never receives a null name. The boolean pair keeps a
 * flag in one child as a bool value. GlyphSequence returns a typed child under the same tag that
 * GetAttributeValue reports.
 */
using System;

internal sealed class FontSetting : CachedXmlPart
{
    [System.Runtime.CompilerServices.SpecialName]
    protected override string GetAttributeName()
    {
        return "AlternateName";
    }

    [System.Runtime.CompilerServices.SpecialName]
    protected override string GetAttributeValue()
    {
        return "AF";
    }

    public string FamilyName()
    {
        return GetCachedChild("AN").GetInnerXml();
    }

    public void FamilyName(string @string)
    {
        if (@string == null)
            throw new Exception("Invalid name.");

        GetCachedChild("AN").SetInnerXml(@string);
    }

    public string StyleName()
    {
        return GetCachedChild("N").GetInnerXml();
    }

    public void StyleName(string @string)
    {
        if (@string == null)
            throw new Exception("Invalid name.");

        GetCachedChild("N").SetInnerXml(@string);
    }

    public string PostScriptName()
    {
        return GetCachedChild("E").GetInnerXml();
    }

    public void PostScriptName(string @string)
    {
        if (@string == null)
            throw new Exception("Invalid name.");

        GetCachedChild("E").SetInnerXml(@string);
    }

    public string FullName()
    {
        return GetCachedChild("S").GetInnerXml();
    }

    public void FullName(string @string)
    {
        if (@string == null)
            throw new Exception("Invalid name.");

        GetCachedChild("S").SetInnerXml(@string);
    }

    public string UniqueId()
    {
        return GetCachedChild("Sort").GetInnerXml();
    }

    public void UniqueId(string name)
    {
        if (name == null)
            throw new Exception("Invalid name.");

        GetCachedChild("Sort").SetInnerXml(name);
    }

    public bool IsEmbedded()
    {
        return GetCachedChild("E2EBidi").GetBoolValue();
    }

    /// <summary>
    /// Although it shares a name with the string setter, this overload writes the flag that
    /// IsEmbedded reads.
    /// </summary>
    public void FamilyName(bool flag)
    {
        GetCachedChild("E2EBidi").SetBoolValue(flag);
    }

    public string Copyright()
    {
        return GetCachedChild("CompatibleName").GetInnerXml();
    }

    public void Copyright(string name)
    {
        if (name == null)
            throw new Exception("Invalid name.");

        GetCachedChild("CompatibleName").SetInnerXml(name);
    }

    /// <summary>
    /// Unlike the other accessors, this returns the element itself, typed with CharacterSet.Seq, so
    /// callers edit it directly instead of through a string.
    /// </summary>
    public XmlValueElement GlyphSequence()
    {
        return GetCachedTypedChild("AF", CharacterSet.Seq);
    }

    protected override void OnAfterWrite()
    {
    }
}
