/*
 * Supplies fixed italic-font metrics scaled by FontSize: line height 1.156, ascent 0.931 and
 * descent −0.225 times the size, with zero extra spacing.
 */
using System.Drawing;

internal sealed class TextFontMetrics : FontBase
{
	#region FontBase Members

    public override float LineHeight()
    {
        // At size 10 this gives 11.56, slightly more than ascent minus descent (9.31 + 2.25 =
        // 11.56).
        return 1.156F * FontSize();
    }

    public override int[] GetCharWidths()
    {
        return LookupTables3.Lookup0;
    }

	public override string GetDefaultName()
	{
		return StringResolver.Decode(-75598642);
	}

    protected internal override float Ascent()
	{
		return 0.931F * FontSize();
	}

    protected internal override float Descent()
	{
		return - 0.225F * FontSize();
	}

    protected internal override float Spacing()
	{
		return 0.0F;
	}

    public override Font getFontWinForms()
    {
		return new Font(StringResolver.Decode(-75498699), this.FontSize(), FontStyle.Italic);
    }

    #endregion
}
