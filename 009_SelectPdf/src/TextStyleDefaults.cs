/// <summary>
/// Metrics for a bold font, all scaled by FontSize. Line height is 1.19, ascent 0.962 and descent
/// -0.228 of the size, with no extra spacing, and widths come from LookupTables3.Lookup1. For
/// FontSize 10, LineHeight is 11.9, Ascent 9.62 and Descent -2.28. Each GetFont call builds a new
/// bold System.Drawing.Font, which the caller owns and disposes.
/// </summary>
internal sealed class TextStyleDefaults : FontBase
{
    ///<inheritdoc/>
    public override float LineHeight
    {
        get
        {
            float ratio = 1.19f;
            return ratio * FontSize;
        }
    }

    ///<inheritdoc/>
    public override int[] GetCharWidths()
    {
        return LookupTables3.Lookup1;
    }

    ///<inheritdoc/>
    public override string GetDefaultName()
    {
        return StringResolver.Decode(-75598043);
    }

    ///<inheritdoc/>
    protected internal override float Ascent()
    {
        float ratio = 0.962f;
        return ratio * FontSize;
    }

    ///<inheritdoc/>
    protected internal override float Descent()
    {
        float ratio = -0.228f;
        return ratio * FontSize;
    }

    ///<inheritdoc/>
    protected internal override float Spacing()
    {
        return 0.0f;
    }

    ///<inheritdoc/>
    public override System.Drawing.Font GetFont()
    {
        return new System.Drawing.Font(StringResolver.Decode(-75498699), FontSize, System.Drawing.FontStyle.Bold);
    }
}
