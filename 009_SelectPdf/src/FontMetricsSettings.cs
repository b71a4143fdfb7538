/*
 * Metrics for a fixed sans-serif font: line height, ascent and descent scale with the font size,
 * and character widths come from a lookup table.
 */
using System.Drawing;

internal sealed class FontMetricsSettings : FontBase
{
    /// <summary>
    /// At size 10 this gives a line height of 11.16, an ascent of 8.98 and a descent of -2.18;
    /// ascent minus descent equals the line height, which fits Spacing returning 0.
    /// </summary>
    public override float LineHeight()
    {
        return 1.1159999f * FontSize();
    }

    public override int[] GetCharWidths()
    {
        return LookupTables3.Lookup7;
    }

    public override string GetDefaultName()
    {
        return StringResolver.Decode(-75598750);
    }

    protected internal override float Ascent()
    {
        return 0.898f * FontSize();
    }

    protected internal override float Descent()
    {
        return -0.218f * FontSize();
    }

    protected internal override float Spacing()
    {
        return 0f;
    }

    public override Font CreateFont()
    {
        Font result = new Font(StringResolver.Decode(-75519248), FontSize(), FontStyle.Regular);
        return result;
    }
}
