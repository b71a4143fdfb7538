/// <summary>
/// Supplies fixed italic-font metrics scaled by FontSize, a preset width table, and a
/// System.Drawing italic font of the same size.
/// </summary>
internal sealed class ScaledFontBase:FontBase {
	public override float LineHeight {
		get { return 1.1f * FontSize; }
	}
	public override int[] GetCharWidths() { return LookupTables3.Lookup6; }

	public override string GetDefaultName() { return StringResolver.Decode(-75598753); }

	protected internal override float Ascent {
		get { return 0.883f * FontSize; }
	}
	/// <summary>
	/// Negative means below the baseline; ascent minus descent is 1.1 × FontSize, which matches
	/// LineHeight, e.g. 8.83 + 2.17 = 11 at size 10.
	/// </summary>
	protected internal override float Descent {
		get { return -0.217f * FontSize; }
	}
	protected internal override float Spacing {
		get { return 0; }
	}

	public override System.Drawing.Font __n25aaf22575e1fedbb82e114f() { return new System.Drawing.Font(StringResolver.Decode(-75519248), FontSize, System.Drawing.FontStyle.Italic); }
}
