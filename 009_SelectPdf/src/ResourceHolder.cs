/*
 * Holds three ReportBinding groups, each created on first request and registered at once in the
 * dictionary under its own key as an indirect reference. Provide returns that dictionary, so
 * groups never requested are absent from it.
 */
#pragma warning disable 1591

internal sealed class ResourceHolder : ISource
{
	private ReportBinding primary;

	private ReportBinding tertiary;

	private ReportBinding secondary;

	private PropertyBag3 dictionary = new PropertyBag3();

	public ResourceHolder()
	{
	}

	public ReportBinding GetPrimaryCollection()
	{
		if (primary == null)
		{
			primary = new ReportBinding();
			// Registered only once, because later calls find the field already set.
			dictionary.SetEntry(StringResolver.Decode(-75685673), (PdfObject2)new ValueReference((ISource)primary));
		}
		return primary;
	}

	public ReportBinding GetSecondaryCollection()
	{
		if (secondary == null)
		{
			secondary = new ReportBinding();
			dictionary.SetEntry(StringResolver.Decode(-75685821), (PdfObject2)new ValueReference((ISource)secondary));
		}
		return secondary;
	}

	public ReportBinding GetTertiaryCollection()
	{
		if (tertiary == null)
		{
			tertiary = new ReportBinding();
			dictionary.SetEntry(StringResolver.Decode(-75684883), (PdfObject2)new ValueReference((ISource)tertiary));
		}
		return tertiary;
	}

	PdfObject2 ISource.Provide()
	{
		return dictionary;
	}
}
