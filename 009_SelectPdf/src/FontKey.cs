/*
 * Pairs a font family name with a FontStyle as a key, with value equality and a matching hash so
 * it can index dictionaries and sets.
 */
using System;
using System.Drawing;

internal sealed class FontKey
{
    private readonly string _fontFamilyName;

    private readonly FontStyle _fontStyle;

    public FontKey(string fontFamilyName, FontStyle fontStyle)
    {
        _fontFamilyName = fontFamilyName;
        _fontStyle = fontStyle;
    }

    public string GetName()
    {
        return _fontFamilyName;
    }

    public FontStyle GetStyle()
    {
        return _fontStyle;
    }

    public static bool operator ==(FontKey pdfFontStyle, FontKey pdfFontStyle1)
    {
        if ((object)pdfFontStyle == null)
        {
            // Two null keys are equal; a null key and a non-null key are not.
            return (object)pdfFontStyle1 == null;
        }

        return pdfFontStyle.Equals(pdfFontStyle1);
    }

    public static bool operator !=(FontKey pdfFontStyle, FontKey pdfFontStyle1)
    {
        return !(pdfFontStyle == pdfFontStyle1);
    }

    public override int GetHashCode()
    {
        // Computed as (391 + name hash) * 23 + style hash, where a null name adds 0. Equal keys
        // give equal hashes.
        return ((391 + (GetName() != null ? GetName().GetHashCode() : 0)) * 23) + GetStyle().GetHashCode();
    }
    
    public override bool Equals(object obj)
    {
        var pdfFontStyle = obj as FontKey;

        if (pdfFontStyle == null)
        {
            return false;
        }

        // String == is ordinal and case-sensitive, so "Name" and "name" make different keys.
        if (GetName() == pdfFontStyle.GetName() &&
            GetStyle() == pdfFontStyle.GetStyle())
        {
            return true;
        }

        return false;
    }

    public override string ToString()
    {
        return GetName();
    }
}
