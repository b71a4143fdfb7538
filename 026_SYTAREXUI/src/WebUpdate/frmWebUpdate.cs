/*
 * Shows whether a newer version exists, displays its release notes and downloads the installer to
 * DownloadFileName. A caller sets the public fields, calls SetNoUpdatesAvailable or
 * SetUpdateAvailable to lay the dialog out, then shows it. In the update layout the OK button runs
 * DoUpdate. DoUpdate either reuses a cached file of matching size or starts an asynchronous
 * WebClient download. Its progress and completion events are sent back to the form with Invoke. A
 * finished download closes the form with DialogResult.OK, and an error or cancellation closes it
 * with Cancel.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Net;
using SYTAREX.Services;

namespace SYTAREX.UI.WebUpdate
{
	public partial class frmWebUpdate : System.Windows.Forms.Form
	{
		/// <summary>
		/// Size of the optional next-version banner; both stay 0 when no banner loads, so the
		/// sizing helpers add nothing for it.
		/// </summary>
		private int splashHeight = 0;
		private int splashWidth = 0;
		/// <summary>
		/// Kept in a field while the asynchronous download started by DownloadUpdateURL runs.
		/// </summary>
		private WebClient objWeb;
		/// <summary>
		/// When true, an existing file at DownloadFileName whose length equals the server's
		/// Content-Length is used without downloading again.
		/// </summary>
		public bool UseCachedUpdateInstaller = false;

		public string DownloadURL = "";
		public string DownloadFileName = "";

		public string NextVersionSplash = "";
		public string NextVersionURL = "";

		public String ProductName = "";

		public frmWebUpdate()
		{
			InitializeComponent();	
		}

		public void SetNoUpdatesAvailable()
		{
			// The banner is loaded first so splashHeight and splashWidth are known before the
			// window is resized below.
			InitNewVersionSplash();

			lblStatus.Text = string.Format("Your {0} is up to date.", ProductName);
			lblUpdatePrompt.Text = "There are no updates available at this time.";
			cmdOK.Text = "OK";
			cmdCancel.Visible = false;
			cmdCopyURL.Visible = false;

			webChangeLog.Visible = false;

			// Example: a prompt bottom of 52, plus a 23-pixel button, plus 60 asks for a 135-pixel
			// client area, and any banner height is added on top.
			SetClientHeight(lblUpdatePrompt.Bottom + cmdOK.Height + 60);
			SetClientWidth(MaxVal(lblStatus.Right,lblUpdatePrompt.Right) + 20);
			cmdOK.Top = progress.Bottom + 20;
		}

		private void InitNewVersionSplash()
		{
			// The banner is shown only when both the image address and the click-through address
			// are present.
			if (string.IsNullOrEmpty(NextVersionSplash) || string.IsNullOrEmpty(NextVersionURL))
				return;

			// Any failure while downloading or loading the image is discarded, which leaves the
			// banner hidden and both sizes at 0.
			try
			{
				string tempPNG = Utility.FormatTempFileName("NewSplash", "png");

				using(WebClient wc = new WebClient())
				{
					wc.DownloadFile(NextVersionSplash, tempPNG);
				}

				Image image = Image.FromFile(tempPNG);
				this.picNewVersion.Image = image;
				this.splashHeight = image.Height;
				this.splashWidth = image.Width;
				this.picNewVersion.Visible = true;
				this.picNewVersion.Height = this.splashHeight;
			}
			catch
			{
				// ignore errors 
			}
		}

		private void SetClientHeight(int height)
		{
			// Keeps the border and caption overhead. With Height 374 and client height 335 the
			// overhead is 39, so asking for 100 with a 50-pixel banner gives Height 189.
			this.Height = this.Height - ClientSize.Height + height + splashHeight;
		}

		private void SetClientWidth(int Width)
		{
			this.Width = this.Width - ClientSize.Width + Width;

			// Widens again when the banner is wider than the resulting client area.
			if (this.splashWidth > ClientSize.Width)
				this.Width = this.Width - ClientSize.Width + this.splashWidth;
		}

		private int MaxVal(params int[] values) {
			if (values.Length == 0)
				return 0;
			int max = values[0];
			for (int i=0; i<values.Length; i++)
				if (values[i] > max) max = values[i];
			return max;
		}

		public void HideReleaseNotes()
		{
			webChangeLog.Height = 1;
			webChangeLog.Top = 150;
			this.Height = 150;
		}

		private void cmdOK_Click(object sender, System.EventArgs e)
		{
			// The change log is hidden only in the no-update layout or once DoUpdate has begun, so
			// there OK just confirms and closes; otherwise it starts the download.
			if (webChangeLog.Visible == false)
			{
				DialogResult = DialogResult.OK;
				Close();
			}
			else
				DoUpdate();
		}


		public void DoUpdate()
		{
			lblStatus.Text = string.Format("Downloading {0} update, please wait ...", ProductName);
			SetClientWidth(lblStatus.Right + 40);

			// Shrinks the dialog to the icon's height, leaving room only for the status text and
			// progress bar.
			SetClientHeight(AppIcon.Bottom);
			lblUpdatePrompt.Text = "";
			cmdCancel.Visible = false;
			cmdOK.Visible = false;
			cmdCopyURL.Visible = false;

			webChangeLog.Visible = false;
			
			progress.Visible = true;
			Utility.DoPaintEvents();
			
			// Exceptions thrown while starting the download are reported here; errors during the
			// asynchronous transfer arrive in DownloadUpdateURLComplete instead.
			try 
			{
				DownloadUpdateURL();
			} 
			catch (Exception err) 
			{
				MessageBox.Show("Error downloading Web Update\n\n" + err.Message, 
					"Web Update", MessageBoxButtons.OK, MessageBoxIcon.Error);
				Close();
			}			
		}

		private void cmdCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
			Close();
		}

		public void SetUpdateAvailable(string HTML, string message = "")
		{
			if (string.IsNullOrEmpty(message))
				message = string.Format("There is a new version of {0} available.", ProductName);

			InitNewVersionSplash(); 

			lblStatus.Text = message;
			 
			webChangeLog.DocumentText = HTML;
			
			// Client width is at least 470 pixels, or the status text's right edge plus 40 if that
			// is wider.
			SetClientWidth(MaxVal(lblStatus.Right + 40, 470));
			// Fixed outer height of 400 plus any banner height; the buttons are then placed 6
			// pixels below the change log.
			this.Height = 400 + splashHeight;
			cmdOK.Top = webChangeLog.Bottom + 6;
			cmdCancel.Top = webChangeLog.Bottom + 6;
			cmdCopyURL.Top = cmdOK.Top;
			// The copy button is offered only when there is an address to copy.
			cmdCopyURL.Visible = !string.IsNullOrEmpty(DownloadURL);
		}

		private void frmWebUpdate2_Load(object sender, System.EventArgs e)
		{

		}

		#region Download and Installing
		private delegate void DownloadCompleteDelegate();
		private delegate void ProgressChangedDelegate(int progressPercentage);

		/// <summary>
		/// Gets the file length with a HEAD request; any failure yields 0.
		/// </summary>
		private static long GetURLFileSize(Uri uriPath)
		{
			long size = 0;
			try
			{
				var req = WebRequest.Create(uriPath);
				req.Method = "HEAD";
				using (var resp = req.GetResponse())
				{
					size = ((object)resp.Headers.Get("Content-Length")).ToLong();
				}
			}
			catch (Exception)
			{
				// ignore all exceptions, which will result in a zero file size
			}
			return size;
		}

		private void DownloadUpdateURL()
		{
			// The cached file is accepted only when it exists and its byte length equals the
			// server-reported length; otherwise a fresh download overwrites it.
			if (UseCachedUpdateInstaller)
			{
				if (File.Exists(DownloadFileName))
				{
					FileInfo fi = new FileInfo(DownloadFileName);

					Uri updateUrl = new Uri(DownloadURL);

					var fileSize = GetURLFileSize(updateUrl);

					if (fi.Length == fileSize)
					{
						DownloadComplete();
						return;
					}
				}
			}

			try 
			{
				objWeb = new WebClient();
				objWeb.DownloadFileCompleted += new AsyncCompletedEventHandler(DownloadUpdateURLComplete);
				objWeb.DownloadProgressChanged += new DownloadProgressChangedEventHandler(DownloadUpdateURLProgress);

				Uri updateUrl = new Uri(DownloadURL);

				objWeb.DownloadFileAsync(updateUrl, DownloadFileName);
			} 
			catch (Exception err) 
			{
				MessageBox.Show("Error downloading Web Update\n\n" + err.Message, 
					"Web Update", MessageBoxButtons.OK, MessageBoxIcon.Error);
				Close();
				return;
			}
			// If the form is not yet visible it is shown modally here, owned by the first open
			// form; failures to show it are discarded.
			if (Visible == false)
				try { ShowDialog(Application.OpenForms[0]); } catch {}
		}

		/// <summary>
		/// Raised by WebClient; Invoke moves the update onto the form's thread, and any exception
		/// from it is discarded.
		/// </summary>
		private void DownloadUpdateURLProgress(object sender, DownloadProgressChangedEventArgs e)
		{
			try
			{
				Invoke(new ProgressChangedDelegate(ProgressChanged), new object[] { e.ProgressPercentage });
			}
			catch
			{
			}
		}

		private void ProgressChanged(int progressPercentage)
		{
			try
			{
				progress.Value = progressPercentage;
			}
			catch
			{
			}
		}

		private void DownloadUpdateURLComplete(object sender, AsyncCompletedEventArgs e)
		{
			// A failed or cancelled transfer closes with Cancel, so the caller, which acts only on
			// OK, does not launch the file.
			if (e.Error != null || e.Cancelled)
			{
				Invoke((MethodInvoker)delegate
				{
					MessageBox.Show("Error downloading Web Update\n\n" + (e.Error != null ? e.Error.Message : "The download was cancelled."),
						"Web Update", MessageBoxButtons.OK, MessageBoxIcon.Error);
					DialogResult = DialogResult.Cancel;
					Close();
				});
				return;
			}
			Invoke(new DownloadCompleteDelegate(DownloadComplete));
		}

		/// <summary>
		/// DialogResult.OK is the signal sytarexWebUpdate waits for before launching the downloaded
		/// file.
		/// </summary>
		private void DownloadComplete()
		{
			DialogResult = DialogResult.OK;
			Close();
		}

		#endregion

		private void picNewVersion_Click(object sender, EventArgs e)
		{
			Utility.OpenURL(NextVersionURL);
		}

		private void cmdCopyURL_Click(object sender, EventArgs e)
		{
			Clipboard.Clear();
			Clipboard.SetText(DownloadURL);
		}

	}
} 
