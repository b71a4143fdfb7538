/*
 * Holds screenshot settings: a flag, a path and a category list, none of them checked. The list is
 * kept by reference.
 */
using System.Collections.Generic;

internal sealed class ScreenshotOptions2
{
	private bool screenshots;

	private string path;

	private List<string> categories;

	public bool Screenshots
	{
		get
		{
			return this.screenshots;
		}
		set
		{
			this.screenshots = value;
		}
	}

	public string Path
	{
		get
		{
			return this.path;
		}
		set
		{
			this.path = value;
		}
	}

	public List<string> Categories
	{
		get
		{
			return this.categories;
		}
		set
		{
			this.categories = value;
		}
	}
}
