/*
 * Holds a page's orientation, size and margins. The size starts at PageSizes.Default.
 */
using System.Drawing;

/// <summary>
/// Orientation, size and margins of a page.
/// </summary>
public sealed class PageLayout6
{
	private PageOrientation orientation;

	private SizeF size = PageSizes.Default;

	private Margins margins = new Margins();

	public PageLayout6()
	{
	}

	public PageOrientation Layout()
	{
		return orientation;
	}

	public void SetLayout(PageOrientation value)
	{
		orientation = value;
	}

	public SizeF Size()
	{
		return size;
	}

	/// <summary>
	/// Sets the page size; an empty size is ignored.
	/// </summary>
	public void SetSize(SizeF value)
	{
		if (value != SizeF.Empty)
		{
			size = value;
		}
	}

	public Margins Settings()
	{
		return margins;
	}

	public void SetSettings(Margins value)
	{
		margins = value;
	}
}
