/*
 * Shows an unhandled exception in a modal dialog and optionally reports it. ShowException stores
 * the exception in the static LastException, tidies the extra details, fills the labels and text
 * box, and shows the form collapsed. From there the user can toggle the details, copy the
 * exception type, continue, exit the application, or send the error. Sending either opens an
 * Outlook mail or collects contact details and posts an ErrorReport to a web API. Continue can
 * also send silently when a registry flag is set. BuildHTML, CreateErrorReport and the copy and
 * email handlers all read LastException, so it must be set first, as ShowException does.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Management;
using System.Net;
using System.Text;
using System.Windows.Forms;
using SYTAREX.Services;
using SYTAREX.UI.HTML;
using Microsoft.Win32;
using PangeaWebApi;

#endregion

namespace SYTAREX.UI.Dialogs
{
	public class ErrorMessage : System.Windows.Forms.Form
	{
		#region Constructors

		public ErrorMessage()
		{
            this.InitializeComponent();
			this.HideDetails();
			this.Text = SYTAREX.Services.sytarexRegistry.ProductName + " Error";
		}

		#endregion

        
        /// <summary>
        /// Chooses the transport in cmdEMail_Click: Outlook opens a new mail, and any other value
        /// goes through ErrorUserInput and SendToSupport.
        /// </summary>
        public enum SendErrorBy
        {
            Outlook,
            SMTP
        }
        
        /// <summary>
        /// Defaults to SMTP, so cmdEMail_Click takes the web-report path.
        /// </summary>
        SendErrorBy SendErrorTransport = SendErrorBy.SMTP;

        /// <summary>
        /// ShowException replaces this with its SupportEMail argument, and it is used as the
        /// Outlook recipient.
        /// </summary>
        string _strSupportEMail = "support@errorreports.example";
        const string SUPPORT_EMAIL = "support@errorreports.example";


		/// <summary>
		/// Read from the app settings once per instance, falling back to the given URI, and used as
		/// the base address for the web API container.
		/// </summary>
		readonly string PangeaWebApiUri = sytarexRegistry.AppSetting.Load("PangeaWebApiUri", "https://telemetry.errorreports.example");


        #region Properties
        /// <summary>
        /// Static and shared by every instance, so a later ShowException overwrites what an open
        /// dialog reports.
        /// </summary>
        public static System.Exception LastException = null;

        /// <summary>
        /// Empty when no exception has been stored; otherwise the message, a newline and the stack
        /// trace.
        /// </summary>
        public static string LastExceptionText
        {
            get
            {
                if (LastException == null)
                    return string.Empty;
                return LastException.Message + "\n" + LastException.StackTrace;
            }
        }
        #endregion

        #region Static Methods

        const int WIDTH = 600;

		/// <summary>
		/// Assembles the report in this order: product header, a From table, the error type and
		/// message, the steps as an ordered list, the details text with its known headings
		/// highlighted, and finally the operating system properties read through WMI.
		/// </summary>
		public HTMLBuilder BuildHTML(string Steps = "", string UserName = "", string UserEMail = "", string UserPhone = "")
		{
			HTMLBuilder html = new HTMLBuilder();
			html.HTMLStart("Error Report");
			html.P(string.Empty, "<font size=\"3\" color=\"#000080\"><b>{0} {1}</b></font><br/>", sytarexRegistry.ProductName, sytarexRegistry.ProductVersion);
			html.P(string.Empty, "<br><font size=\"3\" color=\"#000080\"><b>From:</b></font>");
			html.Table();
			html.TableRow();
			html.TableCell("align=\"right\" ", "<font size=\"2\" color=\"#505050\">Name : </font>");
			html.TableCell(string.Empty, "<font size=\"2\" color=\"#505050\"><b>{0}</b></font>", UserName);
			html.TableRow_();
			html.TableRow();
			html.TableCell("align=\"right\" ", "<font size=\"2\" color=\"#505050\">eMail : </font>");
			html.TableCell(string.Empty, "<font size=\"2\" color=\"#505050\"><b>{0}</b></font>", UserEMail);
			html.TableRow_();
			html.TableRow();
			html.TableCell("align=\"right\" ", "<font size=\"2\" color=\"#505050\">Phone : </font>");
			html.TableCell(string.Empty, "<font size=\"2\" color=\"#505050\"><b>{0}</b></font>", UserPhone);
			html.TableRow_();
			html.Table_();
			html.P(string.Empty, "<br><font size=\"3\" color=\"#000080\"><b>Error:</b></font>");
			html.P(string.Empty, "<font color=\"#505050\"><b>{0}</b> - {1}</font>", LastException.GetType(), LastException.Message);
			html.P(string.Empty, "<br><font size=\"3\" color=\"#000080\"><b>Steps to reproduce:</b></font>");
            html.ListOrdered();
            // Splits on '\n' only, so "a\r\nb" gives the items "a\r" and "b", and an empty Steps
            // string gives one empty item.
            string[] stepLines = Steps.Split('\n');
			foreach (string s in stepLines)
				html.ListItem("<font color=\"#505050\">{0}</font>", s);
			html.ListOrdered_();
			// Newlines become <br> before the headings are wrapped, so the inserted markup is
			// never altered by that replacement.
			string txt = txtDetails.Text.Replace("\n", "<br>");
			txt = txt.Replace("Connection:", "<font size=\"3\" color=\"#000080\"><b>Connection:</b></font>");
			txt = txt.Replace("User Info:", "<font size=\"3\" color=\"#000080\"><b>User Info:</b></font>");
			txt = txt.Replace("Diagnostics Log:", "<font size=\"3\" color=\"#000080\"><b>Diagnostics Log:</b></font>");
			html.P(string.Empty, "<br><font size=\"3\" color=\"#000080\"><b>Error Details:</b></font>");
			html.P(string.Empty, "<font color=\"#505050\">{0}</font>", txt);
			// Any failure here is swallowed, and the report is returned with a partial Source Info
			// section or none at all.
			try
			{
				html.P("<font size=\"3\" color=\"#000080\"><b>Source Info:</b></font>");
				using (ManagementClass osClass = new ManagementClass("Win32_OperatingSystem"))
				{
				html.Table();
				// Only these five Win32_OperatingSystem properties are written, one table row
				// each.
				List<string> NamesToOutput = new List<string>(new string[] { "Caption", "Name", "OSArchitecture", "OSLanguage", "Version" });
				try
				{
					html.TableRow();
					html.TableCell("align=\"right\" ", "<font size=\"2\" color=\"#505050\">UserName : </font>");
					html.TableCell(string.Empty, "<font size=\"2\" color=\"#505050\"><b>{0}</b></font>", Environment.UserName);
					html.TableRow_();
					using (ManagementObjectCollection instances = osClass.GetInstances())
					foreach (ManagementObject obj in instances)
					{
						using (obj)
						foreach (PropertyData data in obj.Properties)
						{
							if (NamesToOutput.Contains(data.Name))
							{
								html.TableRow();
								html.TableCell("align=\"right\" ", "<font size=\"2\" color=\"#505050\">{0} : </font>", data.Name);
								html.TableCell(string.Empty, "<font size=\"2\" color=\"#505050\"><b>{0}</b></font>", data.Value);
								html.TableRow_();
							}
						}
					}
				}
				catch (Exception ex)
				{
					html.TableRow();
					html.TableCell("colspan=\"2\"", "Unable to output Instance Properties: {0} - {1}</font>", ex.GetType(), ex.Message);
					html.TableRow_();
				}
				html.Table_();
				}
			}
			catch
			{
			}
			return html;
		}

		public static void ShowException(Exception exception, string Details = "", string SupportEMail = SUPPORT_EMAIL)
		{
			LastException = exception;
			// Each Replace turns three CRLFs into two, and running it twice collapses runs of up
			// to four CRLFs to two; a run of five becomes three.
			Details = Details.Replace("\r\n\r\n\r\n", "\r\n\r\n");
			Details = Details.Replace("\r\n\r\n\r\n", "\r\n\r\n");
			using (ErrorMessage msg = new ErrorMessage())
			{
				msg.cmdCopyException.Visible = System.Diagnostics.Debugger.IsAttached;
				msg._strSupportEMail = SupportEMail;
				msg.lblMessage.Text = "An unhandled exception has occured.  " + sytarexRegistry.ProductName + " will attempt to continue. \n\n" + exception.Message;
				// The same three-CRLF separator is used here to set the extra details apart from
				// the exception text.
				if (Details.Length > 0)
					msg.txtDetails.Text = exception.ToString() + "\r\n\r\n\r\n" + Details;
				else
					msg.txtDetails.Text = exception.ToString();
				// Collapses the form to the button row after the text is filled in.
				msg.HideDetails();
				msg.ShowDialog();
			}
		}

		#endregion

		#region Event Handlers

		private PangeaWebApi.ErrorReport CreateErrorReport(string Steps, string UserName, string UserEMail, string UserPhone)
		{
			// All three timestamps are set to the current time, and the report gets a fresh UUID.
			var errorReport = PangeaWebApi.ErrorReport.CreateErrorReport(DateTimeOffset.Now, DateTimeOffset.Now, DateTimeOffset.Now, SYTAREX.Services.Utility.NewUUID());
			// Converts CRLF to LF and then LF to Environment.NewLine, so mixed line endings end up
			// uniform.
			errorReport.Steps = Steps.Replace("\r\n", "\n").Replace("\n", Environment.NewLine);
			errorReport.UserFullName = UserName;
			errorReport.UserEmail = UserEMail;
			errorReport.UserPhoneNumber = UserPhone;
			errorReport.ProductName = sytarexRegistry.ProductName;
			errorReport.Version = sytarexRegistry.ProductVersion;
			errorReport.Status = "Reported";
			errorReport.ErrorMessage = LastException.Message;
			if (!string.IsNullOrEmpty(OperationalContext.OpInfo))
				errorReport.ErrorMessage = errorReport.ErrorMessage + "\r\nOpInfo: " + OperationalContext.OpInfo;
			errorReport.CallStack = LastException.ToString();
			return errorReport;
		}

		private void cmdCopyException_Click(object sender, System.EventArgs e)
		{
			Clipboard.Clear();
			// Copies only the full type name, not the message or stack trace.
			Clipboard.SetText(LastException.GetType().FullName);
		}

		/// <summary>
		/// Toggles according to whether the details box is currently visible.
		/// </summary>
		private void cmdDetails_Click(object sender, System.EventArgs e)
		{
			if(this.txtDetails.Visible)
				this.HideDetails();
			else
				this.ShowDetails();
		}
		/// <summary>
		/// Sends the error to support.
		/// </summary>
		private void cmdEMail_Click(object sender, System.EventArgs e)
		{
            if (SendErrorTransport == SendErrorBy.Outlook)
                OutlookHelper.NewEMail(_strSupportEMail, sytarexRegistry.ProductName + " Support", "Please provide a list of steps that the support team could use to reproduce this error:\n\n\n" + LastException.Message + "\n\n" + this.txtDetails.Text);
            else
            {
                using (ErrorUserInput input = new ErrorUserInput())
                {
					// Only OK sends the report, but the dialog closes either way.
					if(input.ShowDialog() == DialogResult.OK)
					{
                        HideDetails();
                        lblMessage.Text = "Sending error details to support...\r\n\r\nThank you for helping us to improve our software!";
                        lblMessage2.Visible = false;
                        // Shrinks the client area to img.Top + img.Bottom (12 + 60 = 72) and adds
                        // the frame height taken from the difference between Height and
                        // ClientSize.
                        Height = img.Top + img.Bottom + (Height - ClientSize.Height);
                        try
                        {
                            SendToSupport(input.txtSteps.Text, input.txtName.Text, input.txtEMail.Text, input.txtPhone.Text);
                        }
                        catch (WebException)
                        {
                            MessageBox.Show("Unable to send email to support");
                        }
					}
					Close();
				}
			}
		}

		private void cmdOK_Click(object sender, System.EventArgs e)
		{
			// If the ErrorAutoSend registry entry is true, send the error report anyway
			if(SafeDataCaster.ToBool(Registry.GetValue(rootKey, "ErrorAutoSend", false), false))
			{
				try
				{
					SendToSupport(string.Empty,
						Registry.GetValue(rootKey, "ErrorUserName", string.Empty) as string,
						Registry.GetValue(rootKey, "ErrorUserEMail", string.Empty) as string,
						Registry.GetValue(rootKey, "ErrorUserPhone", string.Empty) as string);
				}
				catch
				{
					MessageBox.Show("Unable to send email to support");
				}
			}
			// Closes whether the automatic send succeeded or not.
			Close();
		}

		private void ErrorMessage_Load(object sender, EventArgs e)
        {
			cmdExitApplication.Text = "Exit " + sytarexRegistry.ProductName;
        }
		/// <summary>
		/// The registry key that holds the auto-send flag and the stored contact details.
		/// </summary>
		const string rootKey = @"HKEY_CURRENT_USER\Software\Error\";

		private void ExitButtonClick(object sender, EventArgs e)
        {
            // Ends the whole application's message loops, not just this dialog.
            System.Windows.Forms.Application.Exit();
        }

		private void HideDetails()
		{
			this.txtDetails.Visible = false;
			this.cmdCopyException.Visible = false;
			// Sets the client height to txtDetails.Top + 6 (198 + 6 = 204), which ends just below
			// the button row at 169 + 23 = 192 and hides the details box.
			this.Size = new Size(WIDTH, this.txtDetails.Top + (this.Height - this.ClientRectangle.Height) + 6);
		}

		/// <summary>
		/// Updates the UI and disables the buttons first, then builds the report and posts it with
		/// AddToErrorReports and SaveChanges, ignoring any exception from the post.
		/// </summary>
		void SendToSupport(string Steps = "", string UserName = "", string UserEMail = "", string UserPhone = "")
		{
			this.lblMessage.Text = "Sending error details to support...\r\n\r\nThank you for helping us to improve our software!";
			this.lblMessage2.Visible = false;
			this.Height = this.img.Top + this.img.Bottom + (this.Height - this.ClientSize.Height);
			this.cmdOK.Enabled = false;
			this.cmdEMail.Enabled = false;
			this.cmdDetails.Enabled = false;
			// Forces a synchronous repaint so the sending message shows before the blocking
			// network call.
			this.Invalidate();
			this.Update();
			HTMLBuilder doc = this.BuildHTML(Steps, UserName, UserEMail, UserPhone);

			PangeaWebApi.Container container = new PangeaWebApi.Container(new Uri(PangeaWebApiUri));
			var errorReport = this.CreateErrorReport(Steps, UserName, UserEMail, UserPhone);
			try
			{
				container.AddToErrorReports(errorReport);
				container.SaveChanges();
			}
			catch (Exception)
			{
			}
		}

		private void ShowDetails()
		{
			this.txtDetails.Visible = true;
			this.cmdCopyException.Visible = true;
			// A fixed height of 512 brings the details box and the copy button into view.
			this.Size = new Size(WIDTH, 512);
		}

		#endregion

		#region Methods

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ErrorMessage));
			this.lblMessage = new System.Windows.Forms.Label();
			this.txtDetails = new System.Windows.Forms.TextBox();
			this.cmdOK = new System.Windows.Forms.Button();
			this.lblMessage2 = new System.Windows.Forms.Label();
			this.cmdCopyException = new System.Windows.Forms.Button();
			this.cmdEMail = new System.Windows.Forms.Button();
			this.cmdDetails = new System.Windows.Forms.Button();
			this.img = new System.Windows.Forms.PictureBox();
			this.cmdExitApplication = new System.Windows.Forms.Button();
			this.tips = new SYTAREX.UI.Popups.SuperTooltip(this.components);
			((System.ComponentModel.ISupportInitialize)(this.img)).BeginInit();
			this.SuspendLayout();
			// 
			// lblMessage
			// 
			this.lblMessage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblMessage.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblMessage.Location = new System.Drawing.Point(66, 12);
			this.lblMessage.Name = "lblMessage";
			this.lblMessage.Size = new System.Drawing.Size(485, 72);
			this.lblMessage.TabIndex = 1;
			this.lblMessage.Text = "The teardown is complete with a few more interesting bits of information. First, the battery is very easy to remove (and thus, replace) after removing the two screws.";
			this.tips.SetToolTipImage(this.lblMessage, null);
			// 
			// txtDetails
			// 
			this.txtDetails.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.txtDetails.BackColor = System.Drawing.Color.White;
			this.txtDetails.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDetails.Location = new System.Drawing.Point(12, 198);
			this.txtDetails.Multiline = true;
			this.txtDetails.Name = "txtDetails";
			this.txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.txtDetails.Size = new System.Drawing.Size(588, 275);
			this.txtDetails.TabIndex = 4;
			this.tips.SetToolTipImage(this.txtDetails, null);
			this.txtDetails.Visible = false;
			// 
			// cmdOK
			// 
			this.cmdOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.cmdOK.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cmdOK.Location = new System.Drawing.Point(505, 169);
			this.cmdOK.Name = "cmdOK";
			this.cmdOK.Size = new System.Drawing.Size(95, 23);
			this.cmdOK.TabIndex = 5;
			this.cmdOK.Text = "Continue";
			this.tips.SetToolTipImage(this.cmdOK, null);
			this.cmdOK.UseVisualStyleBackColor = true;
			this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
			// 
			// lblMessage2
			// 
			this.lblMessage2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblMessage2.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblMessage2.Location = new System.Drawing.Point(66, 79);
			this.lblMessage2.Name = "lblMessage2";
			this.lblMessage2.Size = new System.Drawing.Size(534, 82);
			this.lblMessage2.TabIndex = 1;
			this.lblMessage2.Text = resources.GetString("lblMessage2.Text");
			this.tips.SetToolTipImage(this.lblMessage2, null);
			// 
			// cmdCopyException
			// 
			this.cmdCopyException.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.cmdCopyException.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cmdCopyException.Image = global::SYTAREX.UI.Properties.Resources.EditCopy;
			this.cmdCopyException.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.cmdCopyException.Location = new System.Drawing.Point(556, 449);
			this.cmdCopyException.Name = "cmdCopyException";
			this.cmdCopyException.Size = new System.Drawing.Size(25, 23);
			this.cmdCopyException.TabIndex = 0;
			this.cmdCopyException.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.tips.SetToolTip(this.cmdCopyException, "Copy Exception\nCopy the exception type information into the clipboard.");
			this.tips.SetToolTipImage(this.cmdCopyException, null);
			this.cmdCopyException.UseVisualStyleBackColor = true;
			this.cmdCopyException.Click += new System.EventHandler(this.cmdCopyException_Click);
			// 
			// cmdEMail
			// 
			this.cmdEMail.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cmdEMail.Image = global::SYTAREX.UI.Properties.Resources.eMail;
			this.cmdEMail.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.cmdEMail.Location = new System.Drawing.Point(12, 169);
			this.cmdEMail.Name = "cmdEMail";
			this.cmdEMail.Size = new System.Drawing.Size(180, 23);
			this.cmdEMail.TabIndex = 0;
			this.cmdEMail.Text = "Send Error to Support ";
			this.cmdEMail.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.tips.SetToolTipImage(this.cmdEMail, null);
			this.cmdEMail.UseVisualStyleBackColor = true;
			this.cmdEMail.Click += new System.EventHandler(this.cmdEMail_Click);
			// 
			// cmdDetails
			// 
			this.cmdDetails.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cmdDetails.Image = global::SYTAREX.UI.Properties.Resources.ArrowDown;
			this.cmdDetails.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.cmdDetails.Location = new System.Drawing.Point(198, 169);
			this.cmdDetails.Name = "cmdDetails";
			this.cmdDetails.Size = new System.Drawing.Size(72, 23);
			this.cmdDetails.TabIndex = 1;
			this.cmdDetails.Text = "Details ";
			this.cmdDetails.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.tips.SetToolTipImage(this.cmdDetails, null);
			this.cmdDetails.UseVisualStyleBackColor = true;
			this.cmdDetails.Click += new System.EventHandler(this.cmdDetails_Click);
			// 
			// img
			// 
			this.img.Image = ((System.Drawing.Image)(resources.GetObject("img.Image")));
			this.img.Location = new System.Drawing.Point(12, 12);
			this.img.Name = "img";
			this.img.Size = new System.Drawing.Size(48, 48);
			this.img.TabIndex = 0;
			this.img.TabStop = false;
			this.tips.SetToolTipImage(this.img, null);
			// 
			// cmdExitApplication
			// 
			this.cmdExitApplication.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.cmdExitApplication.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cmdExitApplication.Location = new System.Drawing.Point(370, 169);
			this.cmdExitApplication.Name = "cmdExitApplication";
			this.cmdExitApplication.Size = new System.Drawing.Size(129, 23);
			this.cmdExitApplication.TabIndex = 7;
			this.cmdExitApplication.Text = "Exit Application";
			this.tips.SetToolTipImage(this.cmdExitApplication, null);
			this.cmdExitApplication.UseVisualStyleBackColor = true;
			this.cmdExitApplication.Click += new System.EventHandler(this.ExitButtonClick);
			// 
			// tips
			// 
			this.tips.InitialDelay = 1000;
			this.tips.ShowDelay = 10000;
			// 
			// ErrorMessage
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.BackColor = System.Drawing.Color.WhiteSmoke;
			this.ClientSize = new System.Drawing.Size(612, 485);
			this.ControlBox = false;
			this.Controls.Add(this.cmdCopyException);
			this.Controls.Add(this.cmdExitApplication);
			this.Controls.Add(this.cmdOK);
			this.Controls.Add(this.txtDetails);
			this.Controls.Add(this.cmdEMail);
			this.Controls.Add(this.cmdDetails);
			this.Controls.Add(this.lblMessage2);
			this.Controls.Add(this.lblMessage);
			this.Controls.Add(this.img);
			this.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "ErrorMessage";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Error";
			this.tips.SetToolTipImage(this, null);
			this.Load += new System.EventHandler(this.ErrorMessage_Load);
			((System.ComponentModel.ISupportInitialize)(this.img)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		#region Designer Variables

		/// <summary>
		/// Owns the tooltip component created in InitializeComponent, which Dispose releases.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.PictureBox img;
		private System.Windows.Forms.Label lblMessage;
		private System.Windows.Forms.Button cmdDetails;
		private System.Windows.Forms.TextBox txtDetails;
		private System.Windows.Forms.Button cmdEMail;
		private System.Windows.Forms.Button cmdOK;
		private System.Windows.Forms.Label lblMessage2;
		private System.Windows.Forms.Button cmdCopyException;
		private SYTAREX.UI.Popups.SuperTooltip tips;
		private System.Windows.Forms.Button cmdExitApplication;

		#endregion
	}
}
