/*
 * Describes a fixed bold-italic heading font whose metrics scale linearly with FontSize. For size
 * 10, line height is 11.9, ascent is 9.62 and descent is -2.28, with no extra spacing. Character
 * widths come from a shared static table.
 */
using System.Drawing;

internal sealed class HeadingStyle : FontBase
{
	public override float LineHeight()
	{
		float num = 1.19f;
		float result = num * (float)FontSize();
		return result;
	}
	public override int[] GetCharWidths()
	{
		return LookupTables3.Lookup1;
	}
	public override string GetDefaultName()
	{
		return StringResolver.Decode(-75598055);
	}
	protected internal override float Ascent()
	{
		float num = 0.962f;
		float result = num * (float)FontSize();
		return result;
	}
	protected internal override float Descent()
	{
		float num = -0.228f;
		float result = num * (float)FontSize();
		return result;
	}
	protected internal override float Spacing()
	{
		return 0f;
	}
	public override Font __n25aaf22575e1fedbb82e114f()
	{
		string fontName = StringResolver.Decode(-75498699);
		float fontSize = (float)FontSize();
		Font result = new Font(fontName, fontSize, FontStyle.Bold | FontStyle.Italic);
		return result;
	}
}
