/*
 * Supplies fixed metrics for a regular Arial font, each scaled by the font size. At size 10, the
 * line height is 11.56, the ascent 9.31 and the descent -2.25.
 */
using System.Drawing;

internal sealed class TypographyScale : FontBase
{
	public override float LineHeight()
	{
		return 1.156f * FontSize();
	}

	public override int[] GetCharWidths()
	{
		return LookupTables3.Lookup0;
	}

	public override string GetDefaultName()
	{
		return "Arial";
	}

	protected internal override float Ascent()
	{
		return 0.931f * FontSize();
	}

	protected internal override float Descent()
	{
		return -0.225f * FontSize();
	}

	protected internal override float Spacing()
	{
		return 0f;
	}

	public override Font CreateFont()
	{
		return new Font("Arial", FontSize(), FontStyle.Regular);
	}
}
