namespace SYTAREX.UI.Popups
{
    /// <summary>
    /// The form VerboseMessageBox fills in: icon, message and OK / No / Cancel buttons. The height
    /// follows the message.
    /// </summary>
    public class frmMessageBox : Form
    {
        internal PictureBox imgIcon = new PictureBox { Location = new Point(12, 12), Size = new Size(32, 32) };
        internal Label lblMessage = new Label { Location = new Point(56, 12), AutoSize = false };
        internal Button cmdOK = new Button { DialogResult = DialogResult.OK, Size = new Size(75, 25), Anchor = AnchorStyles.Bottom };
        internal Button cmdNo = new Button { DialogResult = DialogResult.No, Size = new Size(75, 25), Anchor = AnchorStyles.Bottom };
        internal Button cmdCancel = new Button { DialogResult = DialogResult.Cancel, Text = "Cancel", Size = new Size(75, 25), Anchor = AnchorStyles.Bottom, Visible = false };

        public frmMessageBox()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(420, 120);
            Controls.AddRange(new Control[] { imgIcon, lblMessage, cmdOK, cmdNo, cmdCancel });
            AcceptButton = cmdOK;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            using (var g = CreateGraphics())
                lblMessage.Height = (int)Math.Ceiling(g.MeasureString(lblMessage.Text, lblMessage.Font, lblMessage.Width).Height) + 4;
            int buttonsTop = Math.Max(lblMessage.Bottom, imgIcon.Visible ? imgIcon.Bottom : 0) + 12;
            ClientSize = new Size(ClientSize.Width, buttonsTop + cmdOK.Height + 12);
            cmdOK.Top = cmdNo.Top = cmdCancel.Top = buttonsTop;
            if (cmdNo.Visible)
                cmdNo.Left = cmdOK.Left - cmdNo.Width - 6 - (cmdCancel.Visible ? cmdCancel.Width + 6 : 0);
        }
    }
}
