/*
 * Collects viewer display preferences: flags to hide the toolbar, menu bar or window controls, to
 * fit or centre the window and to show the document title, plus enums for full-screen exit mode,
 * text order, page layout and page mode.
 */
using System.Runtime.CompilerServices;
using Microsoft.Win32;
using System.Data.OleDb;
using System.Data.Odbc;
using System.Data.Sql;
using Microsoft.Win32.SafeHandles;
using Newtonsoft.Json;


namespace SelectPdf
{
	public class HtmlToPdfViewerPreferences
	{
		public bool HideToolbar {get; set;}

		public bool HideMenuBar {get; set;}

		public bool HideWindowUI {get; set;}

		public bool FitWindow {get; set;}

		public bool CenterWindow {get; set;}

		public bool DisplayDocTitle {get; set;}

		public PdfViewerFullScreenExitMode NonFullScreenPageMode {get; set;}

		public PdfViewerTextOrder TextOrder {get; set;}

		/// <summary>
		/// Only property here with an explicit default; the others start at false or at their
		/// enum's zero value.
		/// </summary>
		public PdfViewerPageLayout PageLayout {get; set;} = PdfViewerPageLayout.OneColumn;

		public PdfViewerPageMode PageMode {get; set;}
	}
}
