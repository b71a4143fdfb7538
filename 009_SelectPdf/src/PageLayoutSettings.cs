/*
 * Holds a layout's title, whether it is enabled and which page area it covers, and fills them from
 * attributes of an XML node. Defaults are an empty title, disabled and PageArea.PageArea, and any
 * attribute that is missing leaves its value as it was.
 */
using System.Xml;

internal sealed class PageLayoutSettings
{
    private bool enabled;
    private string title = string.Empty;
    private PageArea area = PageArea.PageArea;

    public PageLayoutSettings()
    {
    }

    internal PageArea GetArea()
    {
        return area;
    }

    internal void SetArea(PageArea value)
    {
        area = value;
    }

    internal string GetTitle()
    {
        return title;
    }

    internal void SetTitle(string value)
    {
        title = value;
    }

    internal bool GetEnabled()
    {
        return enabled;
    }

    internal void SetEnabled(bool value)
    {
        enabled = value;
    }

    internal void LoadFromXml(XmlNode node)
    {
        if (node.Attributes[StringResolver.Decode(-75693947)] != null)
        {
            SetTitle(node.Attributes[StringResolver.Decode(-75693947)].Value);
        }
        if (node.Attributes[StringResolver.Decode(-75950267)] != null)
        {
            string areaValue = node.Attributes[StringResolver.Decode(-75950267)].Value;
            // Only two area values are recognised; anything else leaves the area as it was.
            if (areaValue == StringResolver.Decode(-75950230))
            {
                SetArea(PageArea.PageArea);
            }
            else if (areaValue == StringResolver.Decode(-75950235))
            {
                SetArea(PageArea.ContentArea);
            }
        }
        if (node.Attributes[StringResolver.Decode(-75950325)] != null)
        {
            string enabledValue = node.Attributes[StringResolver.Decode(-75950325)].Value;
            // Only the number 1 enables; other numbers leave the flag unchanged, and text that is
            // not an integer makes int.Parse throw.
            if (enabledValue != null && enabledValue != string.Empty && int.Parse(enabledValue) == 1)
            {
                SetEnabled(true);
            }
        }
    }
}
