/*
 * Checks a remote XML release manifest for a newer application version and, if the user accepts,
 * downloads and runs the installer and then ends the current process. The manifest's root element
 * holds ProductName, ProductVersion, the download address and optional banner data. Each child
 * element of the root describes one release, with a Version, an optional Date and one child node
 * per change. DoCheckForUpdate validates the manifest, compares versions at the VersionCompare
 * level and drives a modal frmWebUpdate; an OK result means the installer is ready at
 * DownloadFileName. AutoUpdateCheck uses a persisted date to limit automatic checks to one per
 * interval.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using System.Diagnostics;
using SYTAREX.Extensions;
using SYTAREX.Services;
using SYTAREX.UI.Dialogs;
using SYTAREX.UI.Properties;
using static SYTAREX.Services.sytarexRegistry.AppSetting;
using static SYTAREX.Services.Utility;

namespace SYTAREX.UI.WebUpdate
{
	public class sytarexWebUpdate
	{
		#region Protected Attributes
		// Application Icon
		public Bitmap AppIcon = Resources.Download;   
		
		// Product Name - used to display product in WebUpdate 
		public string ProductName = "";

		// Current ProductVersion - compared against web, if the web is greater, we prompt
		public string ProductVersion = "";

		public string XMLUpdateURL = "";

		public string SetupParameters = "";

		/// <summary>
		/// Name of the root attribute read as the download address.
		/// </summary>
		public string UpdateDownloadAttribute = "URL";

		public UpdateCompareLevel VersionCompare = UpdateCompareLevel.Build;
		#endregion

		public sytarexWebUpdate(string ProductName, string ProductVersion, string XMLUpdateURL, string SetupParameters, UpdateCompareLevel VersionCompare)
		{
			this.ProductName = ProductName;
			this.ProductVersion = ProductVersion;

			this.XMLUpdateURL = XMLUpdateURL;
			this.VersionCompare = VersionCompare;
			
			this.SetupParameters = SetupParameters;

		}

		// Constructor requires an assembly to introspect to determine product name
		// and product version

		public sytarexWebUpdate(Assembly mainAssembly, string XMLUpdateURL, string SetupParameters, UpdateCompareLevel VersionCompare)
		{
			ProductName = mainAssembly.GetProductName();
			ProductVersion = mainAssembly.GetProductVersion();

			this.XMLUpdateURL = XMLUpdateURL;
			this.VersionCompare = VersionCompare;
			
			this.SetupParameters = SetupParameters;
			
		}

		public void AutoUpdateCheck(Form parent, int IntervalDays)
		{
			DateTime lastAutoUpdate;

			try
			{
				// Find the last time we checked for an update
				lastAutoUpdate = DateTime.FromOADate(double.Parse(Load("LastAutoUpdate", "0")));
			}
			catch
			{
				lastAutoUpdate = DateTime.Today;
			}

			// if it has been more than the requested days, load the XML and see if there is a newer version
			if (DateTime.Today.Subtract(lastAutoUpdate).Days > IntervalDays || XMLUpdateURL.Contains(@"debug.xml"))
			{
				// Save the last time we checked for an update
				Save("LastAutoUpdate", DateTime.Today.ToOADate().ToString());

				// initiate update check 
				DoCheckForUpdate(parent, true);
			}
		}

		/// <summary>
		/// Returns the download address without comparing versions. A load failure shows a warning
		/// and returns an empty string, while a product name mismatch throws.
		/// </summary>
		public string GetDownloadURL()
		{
			XmlDocument doc = new XmlDocument();
			try
			{
				doc.Load(XMLUpdateURL);
			}
			catch (Exception e)
			{

                MessageBox.Show(string.Format("Unable to perform check for update:\n{0}",e.Message), "Check for Update",MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return "";
			}

			// Sanity checks!
			if (string.Compare(this.ProductName,doc.FirstChild.GetAttribute("ProductName"),true) != 0)
				throw new Exception("The specified Product Name does not match the Product Name in the XMLUpdateURL.");

			return doc.FirstChild.GetAttribute(UpdateDownloadAttribute);
		}


		public bool CheckForUpdate(Control parent, bool Silent = false)
		{	
			return DoCheckForUpdate(parent, Silent );
		}

		/// <summary>
		/// Returns false when the manifest cannot be read or no newer version exists; manifest
		/// mismatches throw instead of returning.
		/// </summary>
		private bool DoCheckForUpdate(Control parent, bool Silent = false)
		{
			XmlDocument doc = new XmlDocument();
			try
			{
				doc.Load(XMLUpdateURL);
			}
			catch (Exception e)
			{
				if (Silent == false)
					MessageBox.Show(string.Format("Unable to perform check for update:\n{0}",e.Message), "Check for Update",MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return false;
			
			}
			
			// Sanity checks!
			if (string.Compare(this.ProductName,doc.FirstChild.GetAttribute("ProductName"),true) != 0)
				throw new Exception("The specified Product Name does not match the Product Name in the XMLUpdateURL.");
			// The root ProductVersion must equal the Version of the first release element, so the
			// newest release has to be listed first.
			if (doc.FirstChild.GetAttribute("ProductVersion").Equals(doc.FirstChild.FirstChild.GetAttribute("Version")) == false)
				throw new Exception("The current Product Version does not match the Release Version.");

			// Proceed with check for update

			using (frmWebUpdate frm = new frmWebUpdate())
			{
				frm.Text = string.Format("{0} Web Update", ProductName);
				frm.AppIcon.Image = AppIcon;
				frm.ProductName = ProductName;
				
				frm.DownloadURL = doc.FirstChild.GetAttribute(UpdateDownloadAttribute);
				frm.NextVersionSplash = doc.FirstChild.GetAttribute("NextVersionSplash");
				frm.NextVersionURL = doc.FirstChild.GetAttribute("NextVersionURL");

				// An equal or older manifest version ends the check here, and the no-update dialog
				// is shown only when the call is not silent.
				if (VersionNumber(doc.FirstChild.GetAttribute("ProductVersion"),VersionCompare) <= VersionNumber(this.ProductVersion,VersionCompare))
				{
					if (Silent == false)
					{
						frm.SetNoUpdatesAvailable();
						frm.ShowDialog();
					}

					return false; // No newer version available, do not need to update
				}


				// Download the Update
				FileSpec specFile = new FileSpec(frm.DownloadURL);
				FileSpec specEXE = new FileSpec(sytarexRegistry.ExecutablePath);

				// The installer is saved in the temp folder under the file name taken from the
				// download address.
				frm.DownloadFileName = string.Format("{0}{1}",Path.GetTempPath(), specFile.FullName);

				frm.SetUpdateAvailable(BuildReleaseHTML(doc), "");

				SplashScreen.HideSplash();

				// OK comes only after the download finishes or a cached copy is accepted; Cancel
				// or a failed download leads to false.
				if (frm.ShowDialog() == DialogResult.OK)
				{
					// Launch the installer
					Process objProcess = new Process();
					objProcess.StartInfo.FileName = frm.DownloadFileName;
					// Arguments are passed only when SetupParameters is non-empty.
					if (SetupParameters.Length > 0)
						objProcess.StartInfo.Arguments = SetupParameters;
					objProcess.Start();

					// Kill this instance of our application
					Environment.Exit(-1);
					return true;
				}
			}
			return false;
		}

		private string BuildReleaseHTML(XmlDocument doc)
		{
			var HTML = new System.Text.StringBuilder("<html>");
			HTML.AppendLine(@"<style>");
			HTML.AppendLine(@"<!--");
			HTML.AppendLine(@"body { font-family: Arial; font-size: 10pt; }");
			HTML.AppendLine(@"h1   { font-family: Arial; font-size: 14pt; color: #000080; font-weight: bold; margin-left:0; margin-right:0; margin-top:28 }");
			HTML.AppendLine(@"h2   { font-family: Arial; font-size: 10pt; color: #000080; font-weight: bold; margin-top:0; margin-bottom:4}");
			HTML.AppendLine(@"h3   { font-family: Arial; font-size: 10pt; color: #000080; font-weight: bold; margin-top:12; margin-bottom:4}");
			HTML.AppendLine(@"p    { font-family: Arial; font-size: 8pt; margin-top: 6; margin-bottom: 2 }");
			HTML.AppendLine(@"li   { margin-top: 2; margin-bottom: 2 }");
			HTML.AppendLine(@"ul   { margin-top: 2; margin-bottom: 2 }");
			HTML.AppendLine(@"ol   { margin-top: 2; margin-bottom: 2 }");
			HTML.AppendLine(@"tr   { font-family: Arial; font-size: 10pt }");
			HTML.AppendLine(@"-->");
 
			HTML.AppendLine(@"</style>");
			HTML.AppendLine(@"<body style=""border: 1px solid #808080;"" ""borderStyle:'solid';"" ""borderWidth:0;"" bgcolor=""#FFFFFF"">");

			// A release element is included only if its version is newer than the current one.
			// With current 2.1 and releases 2.3, 2.2 and 2.1, two sections are written.
			foreach(XmlElement node in doc.FirstChild)
			{
				if (VersionNumber(node.GetAttribute("Version"),VersionCompare) > VersionNumber(this.ProductVersion,VersionCompare))
				{
					// The heading is "Version x", followed by " - date" when the Date attribute is
					// non-empty.
					string header = "Version " + node.GetAttribute("Version");
					
					string date = node.GetAttribute("Date");
					if (date.Length > 0)
						header += " - " + date;
					HTML.AppendLine("<p><h2>" + header + "</h2></p>");
					HTML.AppendLine("<ul>");
					// Each child node of a release becomes one list item built from its text
					// content.
					foreach(XmlNode feature in node.ChildNodes)
					{
						HTML.AppendLine("<li>" + feature.InnerText + "</li>");
					}
					HTML.AppendLine("</ul>");
				}
			}
			HTML.Append("</body></html>");
			return HTML.ToString();
		}

	}
}
