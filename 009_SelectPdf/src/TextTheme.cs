/*
 * Supplies bold italic font metrics that scale linearly with FontSize, with character widths taken
 * from a shared lookup table.
 */
using System.Drawing;

/// <summary>
/// Metrics of a bold italic font.
/// </summary>
internal sealed class TextTheme : FontBase
{
	[System.Runtime.CompilerServices.SpecialName]
	public override float LineHeight()
	{
		// At size 12 the line height is 12.612, the ascent 9.612 and the descent -3; the descent
		// is negative because it lies below the baseline.
		float num = 1.051f;
		return num * FontSize();
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override int[] GetCharWidths()
	{
		return LookupTables3.atdl;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override string GetDefaultName()
	{
		return StringResolver.Decode(-75598634);
	}

	[System.Runtime.CompilerServices.SpecialName]
	protected internal override float Ascent()
	{
		float num = 0.801f;
		return num * FontSize();
	}

	[System.Runtime.CompilerServices.SpecialName]
	protected internal override float Descent()
	{
		float num = -0.25f;
		return num * FontSize();
	}

	[System.Runtime.CompilerServices.SpecialName]
	protected internal override float Spacing()
	{
		return 0f;
	}

	public override Font __n25aaf22575e1fedbb82e114f()
	{
		return new Font(StringResolver.Decode(-75598699), FontSize(), FontStyle.Bold | FontStyle.Italic);
	}
}
