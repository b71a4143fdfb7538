/*
 * Adds a FontData mode, starting as FontData.Numeric, on top of CachedTextElement. The
 * constructors only pass their arguments to the base.
 */
using System.Drawing;

internal abstract class NumericModeBase : CachedTextElement
{
	public NumericModeBase()
	{
	}

	public NumericModeBase(MeasuredText a) : base(a)
	{
	}

	public NumericModeBase(MeasuredText a, CloneableNode c) : base(a, c)
	{
	}

	public NumericModeBase(MeasuredText a, RectangleF c) : base(a, c)
	{
	}

	public FontData GetMode()
	{
		return this.mode;
	}

	public void SetMode(FontData a)
	{
		this.mode = a;
	}

	private FontData mode = FontData.Numeric;
}
