/// <summary>
/// Defines a font style in which every size is a fixed factor times the base value from
/// __nc545482dc239698c69da1b60, while the family name, the bold font and the tab stops come from
/// shared resources and tables.
/// </summary>
internal sealed class TextStyle : FontStyleBase
{
	protected internal override float GetSmallFontSize()
	{
		// For example, a base of 10 gives a small size of 8.01, a large size of 10.51 and -2.5
		// from __n3e90e82adaf3caa1021834c2.
		float factor = 0.801f;
		float num = factor * this.__nc545482dc239698c69da1b60();
		return num;
	}

	protected internal override float __n3e90e82adaf3caa1021834c2()
	{
		float factor = -0.25f;
		float num = factor * this.__nc545482dc239698c69da1b60();
		return num;
	}

	protected internal override float GetNoSpacing()
	{
		return 0f;
	}

	public override System.Drawing.Font CreateBoldFont()
	{
		string fontName = ResourceStrings.msu(-1997761246);
		System.Drawing.Font result = new System.Drawing.Font(fontName, this.__nc545482dc239698c69da1b60(), System.Drawing.FontStyle.Bold);
		return result;
	}

	public override float GetLargeFontSize()
	{
		float factor = 1.051f;
		float num = factor * this.__nc545482dc239698c69da1b60();
		return num;
	}

	public override int[] GetTabStops()
	{
		return LookupTables.OffsetTable;
	}

	public override string GetFontFamilyName()
	{
		return ResourceStrings.msu(-1997761185);
	}
}
