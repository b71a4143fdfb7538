/*
 * Supplies metrics for a bold italic font as fixed ratios of FontSize, takes its character widths
 * from LookupTables3.atdo, and builds a matching GDI+ Font with bold and italic style.
 */
using System.Drawing;

internal sealed class TimesBoldItalicFont : FontBase
{
    /// <summary>
    /// At size 10 the line height is 11.39, the ascent 9.21 and the descent -2.18.
    /// </summary>
    public override float LineHeight()
    {
        float num = 1.1389999f;
        float num2 = num * this.FontSize();
        return num2;
    }

    public override int[] GetCharWidths()
    {
        return LookupTables3.atdo;
    }

    public override string GetDefaultName()
    {
        return StringResolver.Decode(-75598681);
    }

    protected internal override float Ascent()
    {
        float num = 0.921f;
        float num2 = num * this.FontSize();
        return num2;
    }

    protected internal override float Descent()
    {
        float num = -0.218f;
        float num2 = num * this.FontSize();
        return num2;
    }

    protected internal override float Spacing()
    {
        return 0f;
    }

    public override Font __n25aaf22575e1fedbb82e114f()
    {
        string family = StringResolver.Decode(-75519248);
        Font font = new Font(family, this.FontSize(), FontStyle.Bold | FontStyle.Italic);
        return font;
    }
}
