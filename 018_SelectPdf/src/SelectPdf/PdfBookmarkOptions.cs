/*
 * Holds an array of CSS selectors for bookmarks, stored and returned as the same array without
 * copying.
 */
using System.Runtime.CompilerServices;
using Newtonsoft.Json;


namespace SelectPdf
{
	public class PdfBookmarkOptions
	{
		private string[] cssSelectors;

		public string[] CssSelectors
		{
			get
			{
				return cssSelectors;
			}
			set
			{
				cssSelectors = value;
			}
		}
	}
}
