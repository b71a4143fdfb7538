/// <summary>
/// Builds an entry summary by alternating three string-table pieces with the entry's lyj (via
/// ToString), lyk and lyl values.
/// </summary>
internal class SummaryFormatter : ILabelSource
{
	public virtual string FormatSummary(Entry entry)
	{
		return string.Concat(new string[]
		{
					           StringTable.qdu(-1703258363),
					           entry.lyj().ToString(),
					           StringTable.qdu(-1703221048),
					           entry.lyk(),
					           StringTable.qdu(-1703243317),
					           entry.lyl()
				           });
	}
}
