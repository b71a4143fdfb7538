/*
 * Pairs a PdfPage3 with a string key; the two-argument constructor goes through the setters, so it
 * runs the same null checks as later updates.
 */
using System;

internal sealed class CacheEntry2
{
    /// <summary>
    /// Stays null on a parameterless-built entry until SetPage is called.
    /// </summary>
    private PdfPage3 page;

    private string key = string.Empty;

    public CacheEntry2()
    {
    }

    public CacheEntry2(PdfPage3 page, string key)
    {
        SetPage(page);
        SetKey(key);
    }

    public PdfPage3 GetPage()
    {
        return page;
    }

    public void SetPage(PdfPage3 value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75580786));
        }
        page = value;
    }

    public string GetKey()
    {
        return key;
    }

    public void SetKey(string value)
    {
        if (key == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75578310));
        }
        key = value;
    }
}
