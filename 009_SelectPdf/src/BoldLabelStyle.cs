/// <summary>
/// Font metrics of a bold label font, scaled by the font size.
/// </summary>
internal sealed class BoldLabelStyle : FontBase
{
    /// <summary>
    /// Gets the line height for the current font size.
    /// </summary>
    public override float LineHeight()
    {
        // Equals ascent minus descent, 0.801 - (-0.25) = 1.051, so lines get no extra leading; at
        // 10 points the height is 10.51.
        return ((1.051f * FontSize()));
    }

    /// <summary>
    /// Gets the character widths.
    /// </summary>
    public override int[] GetCharWidths()
    {
        // Unlike the vertical metrics, the widths are not multiplied by FontSize here.
        return LookupTables3.CharWidths;
    }

    /// <summary>
    /// Gets the default font name.
    /// </summary>
    public override string GetDefaultName()
    {
        return StringResolver.Decode(-75598596);
    }

    /// <summary>
    /// Gets the ascent for the current font size.
    /// </summary>
    protected internal override float Ascent()
    {
        // Positive above the baseline; a 12-point size gives 9.612.
        return ((0.801f * FontSize()));
    }

    /// <summary>
    /// Gets the descent for the current font size.
    /// </summary>
    protected internal override float Descent()
    {
        // Negative below the baseline; a 12-point size gives -3.
        return ((-0.25f * FontSize()));
    }

    /// <summary>
    /// Gets the spacing.
    /// </summary>
    protected internal override float Spacing()
    {
        return 0f;
    }

    /// <summary>
    /// Creates a bold system font with the current font size.
    /// </summary>
    public override System.Drawing.Font CreateFont()
    {
        // A new GDI+ font is built on every call; the caller owns it and should dispose it.
        return (new System.Drawing.Font(StringResolver.Decode(-75598699), (FontSize()), System.Drawing.FontStyle.Bold));
    }
}
