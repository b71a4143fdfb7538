/*
 * Confirms a delete with a modal dialog. The static ShowDialog builds an instance, sets the button
 * captions, optional image, caption and message, sizes both buttons to fit their text, then shows
 * the dialog and returns its result. The button handlers set DialogResult to OK or Cancel and
 * close the form. Cancel is both AcceptButton and CancelButton, so Enter and Escape both decline.
 */
#region Using Directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

#endregion

namespace SYTAREX.UI.Dialogs
{
	public class DeleteMessageBox : System.Windows.Forms.Form
	{

		#region Constructors

		public DeleteMessageBox()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		#endregion

		#region Properties

		public string OKButtonText
		{
			get { return this.cmdOK.Text; }
			set { this.cmdOK.Text = value; }
		}

		public string CancelButtonText
		{
			get { return this.cmdCancel.Text; }
			set { this.cmdCancel.Text = value; }
		}

		public string Message
		{
			get { return this.lblMessage.Text; }
			set { this.lblMessage.Text = value; }
		}

		#endregion

		#region Static Methods

		public static DialogResult ShowDialog(
			string Message, string Caption,
			string OKText = "Delete", string CancelText = "Don't Delete",
			IWin32Window parent = null, Bitmap image = null)
		{
			// The using block disposes the form only after ShowDialog has returned its result.
			using(DeleteMessageBox mb = new DeleteMessageBox())
			{
				mb.cmdOK.Text = OKText;
				mb.cmdCancel.Text = CancelText;
				// Preset to Cancel, so any way of closing other than the OK button reports Cancel.
				mb.DialogResult = DialogResult.Cancel;
				if (image != null)
					mb.glyph.Image = image;
				// Needs the window handle, so the form's handle is created here, before the dialog
				// is shown.
				using (Graphics g = Graphics.FromHwnd(mb.Handle))
				{
					SizeF sz = g.MeasureString(OKText, mb.cmdOK.Font);
					// Each button gets 20 px of padding beyond its measured text; text measuring
					// 55.4 px gives a width of 75.
					mb.cmdOK.Width = (int)(sz.Width + 20);
					sz = g.MeasureString(CancelText, mb.cmdOK.Font);
					mb.cmdCancel.Width = (int)(sz.Width + 20);
					// Keeps Cancel 12 px from the right client edge: a client width of 426 and a
					// button width of 107 give Left 307.
					mb.cmdCancel.Left = mb.ClientRectangle.Width - mb.cmdCancel.Width - 12;
				}
				mb.Text = Caption;
				mb.lblMessage.Text = Message;
				if(parent == null)
					return mb.ShowDialog();
				else
					return mb.ShowDialog(parent);
			}
		}

		#endregion

		#region Event Handlers

		private void cmdOK_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void cmdCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		#endregion

		#region Methods

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.glyph = new System.Windows.Forms.PictureBox();
			this.lblMessage = new System.Windows.Forms.Label();
			this.cmdOK = new System.Windows.Forms.Button();
			this.cmdCancel = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.glyph)).BeginInit();
			this.SuspendLayout();
			// 
			// glyph
			// 
			this.glyph.Image = global::SYTAREX.UI.Properties.Resources.Warning;
			this.glyph.Location = new System.Drawing.Point(12, 12);
			this.glyph.Name = "glyph";
			this.glyph.Size = new System.Drawing.Size(48, 48);
			this.glyph.TabIndex = 0;
			this.glyph.TabStop = false;
			// 
			// lblMessage
			// 
			this.lblMessage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblMessage.Location = new System.Drawing.Point(66, 12);
			this.lblMessage.Name = "lblMessage";
			this.lblMessage.Size = new System.Drawing.Size(348, 101);
			this.lblMessage.TabIndex = 1;
			this.lblMessage.Text = "Are you sure you want to permenantly delete this record?";
			// 
			// cmdOK
			// 
			this.cmdOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.cmdOK.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(117)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
			this.cmdOK.Location = new System.Drawing.Point(12, 116);
			this.cmdOK.Name = "cmdOK";
			this.cmdOK.Size = new System.Drawing.Size(75, 23);
			this.cmdOK.TabIndex = 2;
			this.cmdOK.Text = "Delete";
			this.cmdOK.UseVisualStyleBackColor = true;
			this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
			// 
			// cmdCancel
			// 
			this.cmdCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cmdCancel.Location = new System.Drawing.Point(307, 116);
			this.cmdCancel.Name = "cmdCancel";
			this.cmdCancel.Size = new System.Drawing.Size(107, 23);
			this.cmdCancel.TabIndex = 2;
			this.cmdCancel.Text = "Don\'t Delete";
			this.cmdCancel.UseVisualStyleBackColor = true;
			this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
			// 
			// DeleteMessageBox
			// 
			this.AcceptButton = this.cmdCancel;
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.BackColor = System.Drawing.Color.WhiteSmoke;
			this.CancelButton = this.cmdCancel;
			this.ClientSize = new System.Drawing.Size(426, 151);
			this.ControlBox = false;
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.cmdOK);
			this.Controls.Add(this.lblMessage);
			this.Controls.Add(this.glyph);
			this.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DeleteMessageBox";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "DeleteMessageBox";
			((System.ComponentModel.ISupportInitialize)(this.glyph)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#region Designer Variables

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.PictureBox glyph;
		private System.Windows.Forms.Label lblMessage;
		private System.Windows.Forms.Button cmdOK;
		private System.Windows.Forms.Button cmdCancel;

		#endregion

	}

}
