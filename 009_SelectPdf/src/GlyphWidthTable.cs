internal sealed partial class GlyphWidthTable : LabelledElement
{
	private FontResourceSet widths;
	public GlyphWidthTable(byte[] program)
	{
		ankc(program);
	}
	public FontResourceSet Table()
	{
		return widths;
	}
	private void SetWidths(FontResourceSet widths)
	{
		this.widths = widths;
	}
	/// <summary>
	/// Casts the builder's text value to a 16-bit code, truncating larger values. The table's
	/// mapping for that code becomes the builder's code.
	/// </summary>
	public override void ApplyVisibility(TextElement4 builder)
	{
		ushort code = (ushort)builder.GetText().anai();
		builder.SetCode(Table().anzd(code));
	}
	/// <summary>
	/// The table value is in thousandths, so 500 becomes a scale of 0.5.
	/// </summary>
	public override void ApplyLabel(TextElement4 builder)
	{
		double num = Table().GetGlyphIndex(builder);
		builder.SetScale(num / 1000.0);
	}
	public override void ApplyLabelScaled(TextElement4 builder, double scale)
	{
		Table().SetItalicShear(builder, scale);
	}
}
