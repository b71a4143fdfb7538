/*
 * Exposes ten float values and three string values of a cached XML element named dFont in
 * namespace dFontFamily, each stored in a child item found by a fixed key. The class holds no
 * fields of its own: every accessor calls GetItem with its key on each call, so reads and writes
 * always go through the base element. The key written in each body decides which item is touched,
 * for example GetOpacity and SetOpacity use dFontSize and GetTitle uses dText, so search by key
 * string rather than by accessor name.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Runtime.CompilerServices;

internal sealed class StyleProperties : CachedXmlElement
{
    /// <summary>
    /// Supplies dFont as the element name the CachedXmlElement base works with.
    /// </summary>
    [SpecialName]
    protected override string ElementName()
    {
        return "dFont";
    }

    [SpecialName]
    protected override string ElementNamespace()
    {
        return "dFontFamily";
    }

    public float GetOpacity()
    {
        return GetItem("dFontSize").GetFloat();
    }

    /// <summary>
    /// Any float is passed through, including negative, zero, NaN or infinity, since no range is
    /// checked here; the other float setters follow the same pattern.
    /// </summary>
    public void SetOpacity(float value)
    {
        GetItem("dFontSize").SetFloat(value);
    }

    public float GetRotation()
    {
        return GetItem("dLeftMargin").GetFloat();
    }

    public void SetRotation(float value)
    {
        GetItem("dLeftMargin").SetFloat(value);
    }

    public float GetScale()
    {
        return GetItem("dRightMargin").GetFloat();
    }

    public void SetScale(float value)
    {
        GetItem("dRightMargin").SetFloat(value);
    }

    public float GetOffsetX()
    {
        return GetItem("dTopMargin").GetFloat();
    }

    public void SetOffsetX(float value)
    {
        GetItem("dTopMargin").SetFloat(value);
    }

    public float GetOffsetY()
    {
        return GetItem("dImageMargin").GetFloat();
    }

    public void SetOffsetY(float value)
    {
        GetItem("dImageMargin").SetFloat(value);
    }

    public float GetWidth()
    {
        return GetItem("dMinHeight").GetFloat();
    }

    public void SetWidth(float value)
    {
        GetItem("dMinHeight").SetFloat(value);
    }

    public float GetHeight()
    {
        return GetItem("dPaddingTop").GetFloat();
    }

    public void SetHeight(float value)
    {
        GetItem("dPaddingTop").SetFloat(value);
    }

    public float GetDepth()
    {
        return GetItem("dPaddingBottom").GetFloat();
    }

    public void SetDepth(float value)
    {
        GetItem("dPaddingBottom").SetFloat(value);
    }

    public float GetWeight()
    {
        return GetItem("dPaddingLeft").GetFloat();
    }

    public void SetWeight(float value)
    {
        GetItem("dPaddingLeft").SetFloat(value);
    }

    public float GetMargin()
    {
        return GetItem("dPaddingRight").GetFloat();
    }

    public void SetMargin(float value)
    {
        GetItem("dPaddingRight").SetFloat(value);
    }

    public string GetLabel()
    {
        return GetItem("dParent").Value();
    }

    public void SetLabel(string value)
    {
        // Null is rejected before the item is looked up, so a failed call leaves dParent
        // unchanged; the exception names the key as its parameter, and the other string setters do
        // the same with their own keys.
        if (value == null)
        {
            throw new ArgumentNullException("dParent");
        }
        GetItem("dParent").SetValue(value);
    }

    public string GetCaption()
    {
        return GetItem("dLinkUrl").Value();
    }

    public void SetCaption(string value)
    {
        if (value == null)
        {
            throw new ArgumentNullException("dLinkUrl");
        }
        GetItem("dLinkUrl").SetValue(value);
    }

    public string GetTitle()
    {
        return GetItem("dText").Value();
    }

    public void SetTitle(string value)
    {
        if (value == null)
        {
            throw new ArgumentNullException("dText");
        }
        GetItem("dText").SetValue(value);
    }

    /// <summary>
    /// The body is empty, so a commit triggers no extra work in this class.
    /// </summary>
    protected override void OnCommitted()
    {
    }
}
