/*
 * Exposes typed layout values that are stored as child elements of a cached XML part. Each getter
 * and setter pair passes the same resolved key to GetCachedChild, so a value written through a
 * setter is what the matching getter later reads. Numeric values go through GetFloatValue and
 * SetFloatValue. Text values go through inner XML, and their setters reject null before touching
 * the element. The attribute name and value overrides supply the fixed pair that CachedXmlPart
 * works with for this part.
 */
using System;

/// <summary>
/// Layout settings stored in cached XML elements.
/// </summary>
internal sealed class LayoutSettings : CachedXmlPart
{
    protected override string GetAttributeName()
    {
        // Returns a fixed string, so every instance reports the same attribute name to the base
        // class.
        return StringResolver.Decode(-75940035);
    }

    protected override string GetAttributeValue()
    {
        return StringResolver.Decode(-75940664);
    }

    public float GetScale()
    {
        // Each call resolves the key again and asks the base class for the cached child; no float
        // is held in this class.
        return GetCachedChild(StringResolver.Decode(-75940627)).GetFloatValue();
    }

    public void SetScale(float value)
    {
        GetCachedChild(StringResolver.Decode(-75940627)).SetFloatValue(value);
    }

    public float GetWidth()
    {
        return GetCachedChild(StringResolver.Decode(-75685317)).GetFloatValue();
    }

    public void SetWidth(float value)
    {
        GetCachedChild(StringResolver.Decode(-75685317)).SetFloatValue(value);
    }

    public float GetHeight()
    {
        return GetCachedChild(StringResolver.Decode(-75685348)).GetFloatValue();
    }

    public void SetHeight(float value)
    {
        GetCachedChild(StringResolver.Decode(-75685348)).SetFloatValue(value);
    }

    public float GetDepth()
    {
        return GetCachedChild(StringResolver.Decode(-75685083)).GetFloatValue();
    }

    public void SetDepth(float value)
    {
        GetCachedChild(StringResolver.Decode(-75685083)).SetFloatValue(value);
    }

    public float GetOffset()
    {
        return GetCachedChild(StringResolver.Decode(-75940610)).GetFloatValue();
    }

    public void SetOffset(float value)
    {
        GetCachedChild(StringResolver.Decode(-75940610)).SetFloatValue(value);
    }

    public float GetAngle()
    {
        return GetCachedChild(StringResolver.Decode(-75940619)).GetFloatValue();
    }

    public void SetAngle(float value)
    {
        GetCachedChild(StringResolver.Decode(-75940619)).SetFloatValue(value);
    }

    public float GetSpacing()
    {
        return GetCachedChild(StringResolver.Decode(-75940735)).GetFloatValue();
    }

    public void SetSpacing(float value)
    {
        GetCachedChild(StringResolver.Decode(-75940735)).SetFloatValue(value);
    }

    public float GetWeight()
    {
        return GetCachedChild(StringResolver.Decode(-75940705)).GetFloatValue();
    }

    public void SetWeight(float value)
    {
        GetCachedChild(StringResolver.Decode(-75940705)).SetFloatValue(value);
    }

    public float GetRatio()
    {
        return GetCachedChild(StringResolver.Decode(-75940693)).GetFloatValue();
    }

    public void SetRatio(float value)
    {
        GetCachedChild(StringResolver.Decode(-75940693)).SetFloatValue(value);
    }

    public float GetPadding()
    {
        return GetCachedChild(StringResolver.Decode(-75940699)).GetFloatValue();
    }

    public void SetPadding(float value)
    {
        GetCachedChild(StringResolver.Decode(-75940699)).SetFloatValue(value);
    }

    /// <summary>
    /// Text values are read as the child's inner XML rather than converted to a number.
    /// </summary>
    public string GetLabel()
    {
        return GetCachedChild(StringResolver.Decode(-75525295)).GetInnerXml();
    }

    public void SetLabel(string value)
    {
        // Null is refused with an exception before the child element is fetched, so a failed call
        // leaves the stored label unchanged.
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        GetCachedChild(StringResolver.Decode(-75525295)).SetInnerXml(value);
    }

    public string GetCaption()
    {
        return GetCachedChild(StringResolver.Decode(-75940688)).GetInnerXml();
    }

    public void SetCaption(string value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        GetCachedChild(StringResolver.Decode(-75940688)).SetInnerXml(value);
    }

    public string GetHint()
    {
        return GetCachedChild(StringResolver.Decode(-75940785)).GetInnerXml();
    }

    public void SetHint(string value)
    {
        // Follows the same null rule as SetLabel and SetCaption, with its own message.
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75902555));
        }
        GetCachedChild(StringResolver.Decode(-75940785)).SetInnerXml(value);
    }

    /// <summary>
    /// Nothing extra happens after a write for this part.
    /// </summary>
    protected override void OnAfterWrite()
    {
    }
}
