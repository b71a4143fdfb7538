/*
 * Holds a settable array of CSS selector strings, stored and returned as the same array reference
 * without copying.
 */
namespace SelectPdf
{
	public class PdfBookmarkOptions
	{
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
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
