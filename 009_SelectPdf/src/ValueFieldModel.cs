/*
 * Exposes a field's offset, scale, text value and Base64-encoded byte value as cached child nodes
 * of a CachedXmlPart, each located by its own key on every access. The byte accessors convert
 * between the stored inner XML text and an array through Base64. The Value and RawValue setters
 * read the current value first and throw before writing if that read yields null.
 */
using System;

internal sealed class ValueFieldModel : CachedXmlPart
{
    protected override string GetAttributeName()
    {
        return StringResolver.Decode(-75940035);
    }

    protected override string GetAttributeValue()
    {
        return StringResolver.Decode(-75942449);
    }

    public float Offset()
    {
        return GetCachedChild(StringResolver.Decode(-75624202)).GetFloatValue();
    }

    public void SetOffset(float value)
    {
        GetCachedChild(StringResolver.Decode(-75624202)).SetFloatValue(value);
    }

    public float Scale()
    {
        return GetCachedChild(StringResolver.Decode(-75592173)).GetFloatValue();
    }

    public void Offset(float value)
    {
        GetCachedChild(StringResolver.Decode(-75624202)).SetFloatValue(value);
    }

    public string Value()
    {
        return GetCachedChild(StringResolver.Decode(-75950637)).GetInnerXml();
    }

    public void Value(string value)
    {
        if (Value() == null)
            throw new Exception(StringResolver.Decode(-75901179));

        GetCachedChild(StringResolver.Decode(-75950637)).SetInnerXml(value);
    }

    public byte[] RawValue()
    {
        // A stored string that is not valid Base64 makes Convert.FromBase64String throw.
        return Convert.FromBase64String(GetCachedChild(StringResolver.Decode(-75633663)).GetInnerXml());
    }

    public void RawValue(byte[] value)
    {
        if (RawValue() == null)
            throw new Exception(StringResolver.Decode(-75901179));

        GetCachedChild(StringResolver.Decode(-75633663)).SetInnerXml(Convert.ToBase64String(value));
    }

    /// <summary>
    /// Overridden with an empty body, so nothing runs after this part is written.
    /// </summary>
    protected override void OnAfterWrite()
    {
    }
}
