namespace SYTAREX.UI.WebUpdate
{
	partial class frmWebUpdate
	{
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label lblStatus;
		public System.Windows.Forms.WebBrowser webChangeLog;
		private System.Windows.Forms.Button cmdCancel;
		private System.Windows.Forms.Button cmdOK;
		public System.Windows.Forms.PictureBox AppIcon;
		private System.Windows.Forms.Label lblUpdatePrompt;
		private System.Windows.Forms.ProgressBar progress;
		private System.Windows.Forms.PictureBox picNewVersion;
		private System.Windows.Forms.Button cmdCopyURL;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.AppIcon = new System.Windows.Forms.PictureBox();
			this.lblStatus = new System.Windows.Forms.Label();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.cmdOK = new System.Windows.Forms.Button();
			this.lblUpdatePrompt = new System.Windows.Forms.Label();
			this.progress = new System.Windows.Forms.ProgressBar();
			this.picNewVersion = new System.Windows.Forms.PictureBox();
			this.cmdCopyURL = new System.Windows.Forms.Button();
			this.webChangeLog = new System.Windows.Forms.WebBrowser();
			((System.ComponentModel.ISupportInitialize)(this.AppIcon)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.picNewVersion)).BeginInit();
			this.SuspendLayout();
			// 
			// AppIcon
			// 
			this.AppIcon.Image = global::SYTAREX.UI.Properties.Resources.Download;
			this.AppIcon.Location = new System.Drawing.Point(14, 14);
			this.AppIcon.Name = "AppIcon";
			this.AppIcon.Size = new System.Drawing.Size(58, 73);
			this.AppIcon.TabIndex = 1;
			this.AppIcon.TabStop = false;
			// 
			// lblStatus
			// 
			this.lblStatus.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.lblStatus.AutoSize = true;
			this.lblStatus.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblStatus.Location = new System.Drawing.Point(78, 14);
			this.lblStatus.Name = "lblStatus";
			this.lblStatus.Size = new System.Drawing.Size(43, 14);
			this.lblStatus.TabIndex = 2;
			this.lblStatus.Text = "label1";
			// 
			// cmdCancel
			// 
			this.cmdCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.cmdCancel.AutoSize = true;
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cmdCancel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cmdCancel.Location = new System.Drawing.Point(78, 300);
			this.cmdCancel.Name = "cmdCancel";
			this.cmdCancel.Size = new System.Drawing.Size(105, 23);
			this.cmdCancel.TabIndex = 8;
			this.cmdCancel.Text = "Don't Download";
			this.cmdCancel.UseVisualStyleBackColor = true;
			this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
			// 
			// cmdOK
			// 
			this.cmdOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.cmdOK.AutoSize = true;
			this.cmdOK.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cmdOK.Location = new System.Drawing.Point(496, 300);
			this.cmdOK.Name = "cmdOK";
			this.cmdOK.Size = new System.Drawing.Size(116, 23);
			this.cmdOK.TabIndex = 7;
			this.cmdOK.Text = "Download Update";
			this.cmdOK.UseVisualStyleBackColor = true;
			this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
			// 
			// lblUpdatePrompt
			// 
			this.lblUpdatePrompt.AutoSize = true;
			this.lblUpdatePrompt.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblUpdatePrompt.Location = new System.Drawing.Point(78, 38);
			this.lblUpdatePrompt.Name = "lblUpdatePrompt";
			this.lblUpdatePrompt.Size = new System.Drawing.Size(289, 14);
			this.lblUpdatePrompt.TabIndex = 9;
			this.lblUpdatePrompt.Text = "Would you like to download and install the update?";
			// 
			// progress
			// 
			this.progress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.progress.Location = new System.Drawing.Point(81, 39);
			this.progress.MarqueeAnimationSpeed = 10;
			this.progress.Name = "progress";
			this.progress.Size = new System.Drawing.Size(521, 13);
			this.progress.TabIndex = 10;
			this.progress.Visible = false;
			// 
			// picNewVersion
			// 
			this.picNewVersion.Cursor = System.Windows.Forms.Cursors.Hand;
			this.picNewVersion.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.picNewVersion.Location = new System.Drawing.Point(0, 285);
			this.picNewVersion.Name = "picNewVersion";
			this.picNewVersion.Size = new System.Drawing.Size(624, 50);
			this.picNewVersion.TabIndex = 11;
			this.picNewVersion.TabStop = false;
			this.picNewVersion.Visible = false;
			this.picNewVersion.Click += new System.EventHandler(this.picNewVersion_Click);
			// 
			// cmdCopyURL
			// 
			this.cmdCopyURL.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.cmdCopyURL.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cmdCopyURL.Location = new System.Drawing.Point(196, 300);
			this.cmdCopyURL.Name = "cmdCopyURL";
			this.cmdCopyURL.Size = new System.Drawing.Size(132, 23);
			this.cmdCopyURL.TabIndex = 12;
			this.cmdCopyURL.Text = "Copy Setup URL";
			this.cmdCopyURL.UseVisualStyleBackColor = true;
			this.cmdCopyURL.Click += new System.EventHandler(this.cmdCopyURL_Click);
			// 
			// webChangeLog
			// 
			this.webChangeLog.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.webChangeLog.Location = new System.Drawing.Point(78, 58);
			this.webChangeLog.MinimumSize = new System.Drawing.Size(20, 20);
			this.webChangeLog.Name = "webChangeLog";
			this.webChangeLog.Size = new System.Drawing.Size(534, 265);
			this.webChangeLog.TabIndex = 6;
			// 
			// frmWebUpdate
			// 
			this.AcceptButton = this.cmdOK;
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.BackColor = System.Drawing.Color.WhiteSmoke;
			this.CancelButton = this.cmdCancel;
			this.ClientSize = new System.Drawing.Size(624, 335);
			this.ControlBox = false;
			this.Controls.Add(this.cmdCopyURL);
			this.Controls.Add(this.progress);
			this.Controls.Add(this.lblUpdatePrompt);
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.cmdOK);
			this.Controls.Add(this.webChangeLog);
			this.Controls.Add(this.lblStatus);
			this.Controls.Add(this.AppIcon);
			this.Controls.Add(this.picNewVersion);
			this.Font = new System.Drawing.Font("Arial Unicode MS", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "frmWebUpdate";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Update";
			this.Load += new System.EventHandler(this.frmWebUpdate2_Load);
			((System.ComponentModel.ISupportInitialize)(this.AppIcon)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.picNewVersion)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
