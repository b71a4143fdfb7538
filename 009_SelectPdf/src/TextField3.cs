/*
 * Keeps a text field's scale, offset and caption in cached XML child elements, reading and writing
 * each one through GetCachedChild so every accessor goes straight to its stored node. The element
 * is marked with a Source attribute whose value is FilePDFSource, and the caption setter throws
 * when given null.
 */
using System;

internal sealed class TextField3 : CachedXmlPart
{
    public float GetScale()
    {
        return this.GetCachedChild("AutofitAtDesign").GetFloatValue();
    }

    public void SetScale(float value)
    {
        this.GetCachedChild("AutofitAtDesign").SetFloatValue(value);
    }

    public float GetOffset()
    {
        return this.GetCachedChild("TextMarginBottom").GetFloatValue();
    }

    public void SetOffset(float value)
    {
        this.GetCachedChild("TextMarginBottom").SetFloatValue(value);
    }

    public string GetCaption()
    {
        return this.GetCachedChild("LayoutSource").GetInnerXml();
    }

    public void SetCaption(string value)
    {
        if (value == null)
        {
            throw new Exception("Value cannot be null");
        }
        this.GetCachedChild("LayoutSource").SetInnerXml(value);
    }

    protected override string GetAttributeName()
    {
        return "Source";
    }

    protected override string GetAttributeValue()
    {
        return "FilePDFSource";
    }

    protected override void OnAfterWrite()
    {
    }
}
