/*
 * Holds a web page's title, keywords and description as plain strings.
 */
using System.Diagnostics;

namespace SelectPdf
{
	public class WebPageInformation
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string title;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string keywords;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string description;

		/// <summary>
		/// Getters return string.Empty in place of null, so readers never get null. Setters store
		/// whatever is given, so a null set reads back as empty.
		/// </summary>
		public string Title
		{
			get
			{
				if (this.title == null)
				{
					return string.Empty;
				}
				return this.title;
			}
			set
			{
				this.title = value;
			}
		}

		public string Keywords
		{
			get
			{
				if (this.keywords == null)
				{
					return string.Empty;
				}
				return this.keywords;
			}
			set
			{
				this.keywords = value;
			}
		}

		public string Description
		{
			get
			{
				if (this.description == null)
				{
					return string.Empty;
				}
				return this.description;
			}
			set
			{
				this.description = value;
			}
		}
	}
}
