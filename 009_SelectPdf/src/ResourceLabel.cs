/*
 * Produces label text from a target's index, preferring an assigned page element over the page.
 */
using System;

internal sealed class ResourceLabel : ChildIndexResolver
{
	private PdfPage4 fallbackValue;

	private PageElement primaryValue;

	public PageElement PrimaryValue()
	{
		return primaryValue;
	}

	public void PrimaryValue(PageElement value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75619295));
		}
		this.primaryValue = value;
	}

	public PdfPage4 FallbackValue()
	{
		return fallbackValue;
	}

	public void FallbackValue(PdfPage4 value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75619295));
		}
		this.fallbackValue = value;
	}

	protected internal override string GetText(PageCanvas canvas)
	{
		// Both setters reject null, so once an element is assigned the page is never consulted
		// again.
		if (primaryValue != null)
		{
			return FormatIndex(primaryValue);
		}
		return FormatIndex(fallbackValue);
	}
}
