/*
 * Holds settings for one element as public fields with no logic. Only visibility, selected index
 * and title have defaults (true, -1 and a fixed text); every other field starts at its type's
 * default, so Indices and Records start as null.
 */
using Newtonsoft.Json.Linq;
using System.Collections.Generic;

internal sealed class ElementOptions
{
    public IList<int> Indices;

    public bool IsVisible = true;

    public int SelectedIndex = -1;

    public string Title = "NoJavaScriptSupport";

    public float Left;

    public float Top;

    public int Columns;

    public bool IsBold;

    public bool IsItalic;

    public bool IsUnderlined;

    public bool IsStrikeout;

    public double MinimumValue;

    public double MaximumValue;

    public double DefaultValue;

    public bool IsWrapped;

    public float Spacing;

    public float LineSpacing;

    public int Rows;

    public bool IsClipped;

    public bool IsAutoSize;

    public string Tag;

    public JArray Records;

    public ColorSpace ColorSpace;
}
