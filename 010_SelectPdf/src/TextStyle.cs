/// <summary>
/// Plain holder of text style flags plus a size and spacing value. Each setter stores its argument
/// unchanged and returns the same instance, so calls can be chained, and each getter returns
/// exactly what was last set. No range checks are made; unset flags read as false and unset size or
/// spacing as 0.
/// </summary>
internal sealed class TextStyle : ContentNode2
{
	protected internal bool Bold;

	protected internal bool Italic;

	protected internal bool Underlined;

	protected internal bool Strikethrough;

	protected internal bool Hidden;

	protected internal float Size;

	protected internal float Spacing;

	public bool IsBold()
	{
		return Bold;
	}

	public TextStyle SetBold(bool mirror)
	{
		Bold = mirror;
		return this;
	}

	public bool IsItalic()
	{
		return Italic;
	}

	public TextStyle SetItalic(bool mirror)
	{
		Italic = mirror;
		return this;
	}

	public bool IsUnderlined()
	{
		return Underlined;
	}

	public TextStyle SetUnderlined(bool mirror)
	{
		Underlined = mirror;
		return this;
	}

	public TextStyle SetStrikethrough(bool overprint)
	{
		Strikethrough = overprint;
		return this;
	}

	public bool IsStrikethrough()
	{
		return Strikethrough;
	}

	public TextStyle SetHidden(bool overprint)
	{
		Hidden = overprint;
		return this;
	}

	public bool IsHidden()
	{
		return Hidden;
	}

	public TextStyle SetSize(float overprintTintValue)
	{
		Size = overprintTintValue;
		return this;
	}

	public float GetSize()
	{
		return Size;
	}

	public TextStyle SetSpacing(float overprintTintValue)
	{
		Spacing = overprintTintValue;
		return this;
	}

	public float GetSpacing()
	{
		return Spacing;
	}
}
