namespace SYTAREX.UI
{
    partial class DigitalSignature
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.cmdImportSignature = new SYTAREX.UI.Buttons.ToolButton();
            this.cmdCaptureSignature = new SYTAREX.UI.Buttons.ToolButton();
            this.SuspendLayout();
            // 
            // cmdImportSignature
            // 
            this.cmdImportSignature.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdImportSignature.BackgroundStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonBackground.Invisible;
            this.cmdImportSignature.ButtonStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonStyle.RowFull;
            this.cmdImportSignature.ButtonType = SYTAREX.UI.Buttons.ToolButton.ToolButtonType.Normal;
            this.cmdImportSignature.Checked = false;
            this.cmdImportSignature.CustomDraw = null;
            this.cmdImportSignature.DialogResult = System.Windows.Forms.DialogResult.None;
            this.cmdImportSignature.DropArrowBehaviour = SYTAREX.UI.Buttons.ToolButton.ToolButtonDropStyle.Always;
            this.cmdImportSignature.DropDownControl = null;
            this.cmdImportSignature.DropDownMenu = null;
            this.cmdImportSignature.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.cmdImportSignature.Image = SYTAREX.UI.Properties.Resources.ImportImage;
            this.cmdImportSignature.Location = new System.Drawing.Point(2, 26);
            this.cmdImportSignature.Margin = new System.Windows.Forms.Padding(2);
            this.cmdImportSignature.MaximumSize = new System.Drawing.Size(200, 22);
            this.cmdImportSignature.MinimumSize = new System.Drawing.Size(24, 22);
            this.cmdImportSignature.Name = "cmdImportSignature";
            this.cmdImportSignature.ShowArrow = false;
            this.cmdImportSignature.ShowDisabledBackground = true;
            this.cmdImportSignature.Size = new System.Drawing.Size(24, 22);
            this.cmdImportSignature.TabIndex = 0;
            this.cmdImportSignature.TextAlignment = SYTAREX.UI.Buttons.ToolButton.TextAlignments.Left;
            this.cmdImportSignature.Click += new System.EventHandler(this.cmdImportSignature_Click);
            // 
            // cmdCaptureSignature
            // 
            this.cmdCaptureSignature.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdCaptureSignature.BackgroundStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonBackground.Invisible;
            this.cmdCaptureSignature.ButtonStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonStyle.RowFull;
            this.cmdCaptureSignature.ButtonType = SYTAREX.UI.Buttons.ToolButton.ToolButtonType.Normal;
            this.cmdCaptureSignature.Checked = false;
            this.cmdCaptureSignature.CustomDraw = null;
            this.cmdCaptureSignature.DialogResult = System.Windows.Forms.DialogResult.None;
            this.cmdCaptureSignature.DropArrowBehaviour = SYTAREX.UI.Buttons.ToolButton.ToolButtonDropStyle.Always;
            this.cmdCaptureSignature.DropDownControl = null;
            this.cmdCaptureSignature.DropDownMenu = null;
            this.cmdCaptureSignature.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.cmdCaptureSignature.Image = SYTAREX.UI.Properties.Resources.Pencil;
            this.cmdCaptureSignature.Location = new System.Drawing.Point(2, 2);
            this.cmdCaptureSignature.Margin = new System.Windows.Forms.Padding(2);
            this.cmdCaptureSignature.MaximumSize = new System.Drawing.Size(200, 22);
            this.cmdCaptureSignature.MinimumSize = new System.Drawing.Size(24, 22);
            this.cmdCaptureSignature.Name = "cmdCaptureSignature";
            this.cmdCaptureSignature.ShowArrow = false;
            this.cmdCaptureSignature.ShowDisabledBackground = true;
            this.cmdCaptureSignature.Size = new System.Drawing.Size(24, 22);
            this.cmdCaptureSignature.TabIndex = 0;
            this.cmdCaptureSignature.TextAlignment = SYTAREX.UI.Buttons.ToolButton.TextAlignments.Left;
            this.cmdCaptureSignature.Click += new System.EventHandler(this.cmdCaptureSignature_Click);
            // 
            // DigitalSignature
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackColor = System.Drawing.Color.White;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Controls.Add(this.cmdImportSignature);
            this.Controls.Add(this.cmdCaptureSignature);
            this.MaximumSize = new System.Drawing.Size(3000, 50);
            this.MinimumSize = new System.Drawing.Size(300, 50);
            this.Name = "DigitalSignature";
            this.Size = new System.Drawing.Size(298, 48);
            this.Click += new System.EventHandler(this.DigitalSignature_Click);
            this.DoubleClick += new System.EventHandler(this.cmdCaptureSignature_Click);
            this.ResumeLayout(false);
        }

        #endregion

        private SYTAREX.UI.Buttons.ToolButton cmdCaptureSignature;
        private SYTAREX.UI.Buttons.ToolButton cmdImportSignature;
    }
}
