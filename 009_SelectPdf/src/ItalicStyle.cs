/*
 * Supplies fixed italic font metrics that scale linearly with FontSize, along with a shared width
 * table and a System.Drawing italic Font.
 */
using System.Drawing;

internal sealed class ItalicStyle : FontBase
{
    // -------------------------------------------
    // CLASS GETTERS/SETTERS
    // -------------------------------------------

    public override float LineHeight
    {
        get
        {
            // For FontSize 12, line height is 12.66, ascent 9.66 and descent -3.
            return 1.0550001f * FontSize;
        }
    }

    public override int[] GetCharWidths()
    {
        return LookupTables3.atdl;
    }

    public override string GetDefaultName()
    {
        return StringResolver.Decode(-75598717);
    }

    protected internal override float Ascent()
    {
        return 0.805f * FontSize;
    }

    protected internal override float Descent()
    {
        return -0.25f * FontSize;
    }

    protected internal override float Spacing()
    {
        return 0.0f;
    }

    public override Font __n25aaf22575e1fedbb82e114f()
    {
        // A new Font is created on each call, so the caller owns it and must dispose it.
        return new Font(StringResolver.Decode(-75598699), FontSize, FontStyle.Italic);
    }
}
