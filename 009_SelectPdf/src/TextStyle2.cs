/*
 * Supplies metrics for a bold font face whose sizes all scale with FontSize: at size 10 the line
 * height is 11.53, ascent 9.35 and descent -2.18, with no extra spacing and widths from a fixed
 * table.
 */
using System.Drawing;

internal sealed class TextStyle2 : FontBase
{
    public override float LineHeight()
    {
        return 1.153f * FontSize();
    }

    public override int[] GetCharWidths()
    {
        return LookupTables3.Lookup4;
    }

    public override string GetDefaultName()
    {
        return StringResolver.Decode(-75598770);
    }

    protected internal override float Ascent()
    {
        return 0.935f * FontSize();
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
        return new Font(StringResolver.Decode(-75519248), FontSize(), FontStyle.Bold);
    }
}
