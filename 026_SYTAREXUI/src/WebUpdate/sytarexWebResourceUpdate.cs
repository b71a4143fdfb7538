/*
 * Checks a remote XML manifest for a newer integer version of one resource and offers it in a
 * frmWebResourceUpdate built on the owner control's thread. DoCheckForUpdate loads and validates
 * the manifest on the calling thread, runs OnControlThread on the owner through Invoke, then
 * blocks on the form's ResetEvent. OnControlThread gives the form a PerformUpdate action that
 * either unzips the download into the application folder or copies the single file there. A
 * persisted date lets AutoUpdateCheck check at most once per interval.
 */
using System;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Xml;
using System.Windows.Forms;
using SYTAREX.Extensions;
using SYTAREX.Services;
using SYTAREX.UI.Dialogs;
using SYTAREX.UI.Properties;
using static SYTAREX.Services.sytarexRegistry;
using static SYTAREX.Services.Utility;

namespace SYTAREX.UI.WebUpdate
{
	public class sytarexWebResourceUpdate
	{
		#region Protected Attributes
		
		// Product Name - used to display product in WebUpdate 
		public string ProductName = "";

		// Current ProductVersion - compared against web, if the web is greater, we prompt
		public string ProductVersion = "";
	 
		public string ResourceName = "";
		public int ResourceVersion;

		public string XMLUpdateURL = "";

		public string SetupParameters = "";

		public string UpdateDownloadAttribute = "URL";

		public string RelativeExtractPath = "";

		public UpdateCompareLevel VersionCompare = UpdateCompareLevel.Build;

		public string DisplayName = "";

		public Control owner;
		public Bitmap AppIcon = Resources.Download;

		public frmWebResourceUpdate frm;

		public bool AutoDownload;
		#endregion

		public sytarexWebResourceUpdate(Control Owner, string DisplayName, string ProductName, string ProductVersion, 
				string ResourceName, int ResourceVersion, string RelativeExtractPath, 
			string XMLUpdateURL,  string SetupParameters, UpdateCompareLevel VersionCompare,  bool autoDownload)
		{
			this.ProductName = ProductName;
			this.ProductVersion = ProductVersion;

			this.XMLUpdateURL = XMLUpdateURL;
			this.VersionCompare = VersionCompare;
			
			this.SetupParameters = SetupParameters;

			this.ResourceName = ResourceName;
			this.ResourceVersion = ResourceVersion;
			this.RelativeExtractPath = RelativeExtractPath;
			this.DisplayName = DisplayName;
			AutoDownload = autoDownload;
			owner = Owner;
		}

		public void AutoUpdateCheck(int IntervalDays)
		{
			DateTime lastAutoUpdate;

			try
			{
				// Find the last time we checked for an update
				lastAutoUpdate = DateTime.FromOADate(double.Parse(AppSetting.Load("LastAutoUpdate", "0")));
			}
			catch
			{
				lastAutoUpdate = DateTime.Today;
			}

			// if it has been more than the requested days, load the XML and see if there is a newer version
			if (DateTime.Today.Subtract(lastAutoUpdate).Days > IntervalDays || XMLUpdateURL.Contains(@"debug.xml"))
			{
				// Save the last time we checked for an update
				AppSetting.Save("LastAutoUpdate", DateTime.Today.ToOADate().ToString());

				// initiate update check 
				DoCheckForUpdate(true);
			}
		}


		public void CheckForUpdate(bool Silent = false)
		{	
			DoCheckForUpdate(Silent );
		}

		private void DoCheckForUpdate(bool Silent = false)
		{
			XmlDocument doc = new XmlDocument();

			// Load failures and the mismatch exceptions below propagate to the caller; the product
			// name match ignores case, the resource name match does not.
			doc.Load(XMLUpdateURL);
			if (string.Compare(this.ProductName,doc.FirstChild.GetAttribute("ProductName"),true) != 0)
				throw new Exception("The specified Product Name does not match the Product Name in the XMLUpdateURL.");

			if (doc.FirstChild.GetAttribute("ResourceName").Equals(this.ResourceName) == false)
				throw new Exception("The specified resource does not match the resource in the XMLUpdateURL.");

			// must load on the main thread
			owner.Invoke(new System.Action(() =>
			{
				OnControlThread(Silent, doc);
			}));

			// Control.Invoke has already run OnControlThread, so frm is set. The wait ends when
			// the form signals ResetEvent, which OnControlThread does itself when nothing newer
			// exists.
			frm?.ResetEvent.WaitOne();
		}

		private void OnControlThread(bool Silent, XmlDocument doc)
		{
			frm = new frmWebResourceUpdate();
			frm.Text = string.Format("{0} Web Update", ResourceName);
			frm.AppIcon.Image = AppIcon;
			frm.ProductName = DisplayName;

			frm.DownloadURL = doc.FirstChild.GetAttribute(UpdateDownloadAttribute);

			// Versions are plain integers here, so a manifest ResourceVersion of 5 against a local
			// 5 means no update.
			if (doc.FirstChild.GetAttributeInt("ResourceVersion") <= this.ResourceVersion)
			{
				if (Silent == false)
				{
					frm.SetNoUpdatesAvailable();
					frm.Show();
				}

				frm.ResetEvent.Set();
				return;
			}

			var specFile = new FileSpec(frm.DownloadURL);
			var specEXE = new FileSpec(sytarexRegistry.ExecutablePath);

			// Path.GetTempPath ends in a separator, so this is the temp folder followed by the
			// file name taken from the download address.
			frm.DownloadFileName = string.Format("{0}{1}", Path.GetTempPath(), specFile.FullName);
			frm.SetUpdateAvailable("", "");

			SplashScreen.HideSplash();

			// Stored on the form and not run here.
			frm.PerformUpdate = () =>
			{
				string exeFile = Path.Combine(specEXE.Path, this.RelativeExtractPath);

				if (frm.DownloadFileName.ToLower().EndsWith(".zip"))
				{
					ExtractAndMoveFiles(frm.DownloadFileName, exeFile);
				}
				else
				{
					// This is plain string concatenation, so the combined folder must end with a
					// directory separator for the file to land inside it.
					var destFile = exeFile + specFile.FullName;
					File.Copy(frm.DownloadFileName, destFile, true);
				}
			};

			frm.TopLevel = true;
			frm.Show();

			if (AutoDownload)
			{
				frm.AutoDownload();
			}

		}

		private void ExtractAndMoveFiles(string sourceFile, string destFolder)
		{
			string tempFolder = Path.GetTempPath();
			// A new GUID-named folder under temp keeps each extraction apart from earlier ones.
			string destFile = Path.Combine(tempFolder, Guid.NewGuid().ToString());

			ZipFile.ExtractToDirectory(frm.DownloadFileName, destFile);

			// first handle any directories
			foreach (string dirPath in Directory.GetDirectories(destFile, "*", SearchOption.AllDirectories))
			{
				// Maps a path by swapping the extraction prefix for the destination: temp\abc\sub
				// becomes dest\sub.
				string targetPath = dirPath.Replace(destFile.TrimEnd('\\'), destFolder.TrimEnd('\\'));
				if (Directory.Exists(targetPath) == false)
				{
					Directory.CreateDirectory(targetPath);
				}
			}

			foreach (string newPath in Directory.GetFiles(destFile, "*.*", SearchOption.AllDirectories))
			{
				File.Copy(newPath, newPath.Replace(destFile.TrimEnd('\\'), destFolder.TrimEnd('\\')), true);
			}

			// Failures to delete the temporary extraction folder are ignored.
			try
			{
				Directory.Delete(destFile, true);
			}
			catch
			{
			}
		}
	}
}
